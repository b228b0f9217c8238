// Stand-in for the licence vendor's .NET wrapper (namespace SentinelRMSCore): the core calls that
// the project makes, written from its callers. No licence can be had through it:
//   LSRequest, the licence check-out, ALWAYS refuses with LS_NOLICENSESAVAILABLE and never hands
//   out a handle. Nothing (no setting, date, file, environment or test) changes that; no licence
//   is ever held, so the feature queries and the release answer that no licence is available.
// The locking-code lookups are real: they read this machine's ethernet address, CPU description
// and machine id. There is never a USB key (VLS_LOCK_PORTABLE_SERV).
using System;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;
using SentinelRMSCore.Structs;

namespace SentinelRMSCore
{
    public partial class RMSDKCore
    {
        public const int LS_SUCCESS = 0;
        public const int LS_NOLICENSESAVAILABLE = unchecked((int)3355447302u);
        public const int LS_NORESOURCES = unchecked((int)3355447303u);
        public const int VLS_LOCK_ETHERNET = 0x10, VLS_LOCK_PORTABLE_SERV = 0x80,
                         VLS_LOCK_CPU_INFO = 0x1000, VLS_LOCK_UUID = 0x2000;

        int errorHandling = 1;

        // The licence check-out: always refused, never a handle.
        public int LSRequest(string licenseSystem, string publisher, string feature, string version,
                             ref uint unitsReqd, string logComment, ref int handle)
        {
            handle = 0;
            return LS_NOLICENSESAVAILABLE;
        }

        // No handle is ever issued, so there is nothing to release.
        public int LSRelease(int handle, uint units, string logComment) { return LS_NOLICENSESAVAILABLE; }

        public int VLScleanup() { return LS_SUCCESS; }

        public int VLSerrorHandle(int flag) { errorHandling = flag; return LS_SUCCESS; }

        public int VLSgetFeatureInfo(string featureName, string version, int index, ref VLSFeatureInfo info)
        { return LS_NOLICENSESAVAILABLE; }

        public int VLSgetFeatureTimeLeftFromHandle(int handle, ref int secondsLeft)
        { secondsLeft = 0; return LS_NOLICENSESAVAILABLE; }

        public int VLSgetTrialPeriodLeft(string featureName, string version, ref int secondsLeft)
        { secondsLeft = 0; return LS_NOLICENSESAVAILABLE; }

        public int VLSisVirtualMachine(ref VLSVMInfo info)
        {
            info.isVirtualMachine = ReadFile("/proc/cpuinfo").Split('\n')
                .Any(l => l.StartsWith("flags") && l.Split(' ').Contains("hypervisor")) ? 1 : 0;
            return LS_SUCCESS;
        }

        // Fills in this machine's identity for the criteria asked for that it has; lockUsed gets
        // those criteria. Fails when the machine has none of them (always so for a USB key).
        public int VLSgetMachineID(int lockSelector, ref VLSmachineID machineID, ref int lockUsed)
        {
            machineID.ethernet = NetworkInterface.GetAllNetworkInterfaces()
                .Where(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                .Select(n => n.GetPhysicalAddress().ToString())
                .Where(a => a.Length > 0 && a.Trim('0').Length > 0).OrderBy(a => a).FirstOrDefault() ?? "";
            machineID.cpu_info = string.Join("|", ReadFile("/proc/cpuinfo").Split('\n')
                .Where(l => l.StartsWith("vendor_id") || l.StartsWith("model name") || l.StartsWith("cpu family"))
                .Distinct().ToArray());
            machineID.uuid = (ReadFile("/etc/machine-id") + ReadFile("/var/lib/dbus/machine-id")).Trim();
            lockUsed = 0;
            if ((lockSelector & VLS_LOCK_ETHERNET) != 0 && machineID.ethernet != "") lockUsed |= VLS_LOCK_ETHERNET;
            if ((lockSelector & VLS_LOCK_CPU_INFO) != 0 && machineID.cpu_info != "") lockUsed |= VLS_LOCK_CPU_INFO;
            if ((lockSelector & VLS_LOCK_UUID) != 0 && machineID.uuid != "") lockUsed |= VLS_LOCK_UUID;
            return lockUsed == 0 ? LS_NORESOURCES : LS_SUCCESS;
        }

        // The locking code: a digest of the machine identity under the given criteria.
        public int VLSmachineIDToLockCode(ref VLSmachineID machineID, int lockSelector, ref string lockCode)
        {
            var sb = new StringBuilder(lockSelector.ToString("X"));
            if ((lockSelector & VLS_LOCK_ETHERNET) != 0) sb.Append("|" + machineID.ethernet);
            if ((lockSelector & VLS_LOCK_CPU_INFO) != 0) sb.Append("|" + machineID.cpu_info);
            if ((lockSelector & VLS_LOCK_UUID) != 0) sb.Append("|" + machineID.uuid);
            if (sb.ToString().Split('|').Skip(1).Any(s => s == "")) return LS_NORESOURCES;
            using (var sha = SHA1.Create())
                lockCode = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(sb.ToString())), 0, 8).Replace("-", "");
            return LS_SUCCESS;
        }

        static string ReadFile(string path)
        {
            try { return File.ReadAllText(path); } catch (Exception) { return ""; }
        }
    }

    public partial class RMSException
    {
        public class RMSLicenseCoreException : Exception
        {
            readonly int code;
            public RMSLicenseCoreException(int code, string message) : base(message) { this.code = code; }
            public int getErrorCode() { return code; }
        }
    }
}
