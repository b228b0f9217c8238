// Stand-in for the licence vendor's .NET wrapper (namespace SentinelRMSInit): standalone
// initialisation of a feature. It records each feature and version it initialises in its own
// persistence file (SentinelRMS-standin/init.txt under the user's local application data) and
// refuses empty input (code 1) and a feature and version already recorded (code 8).
// It grants no licence.
using System;
using System.IO;
using System.Linq;

namespace SentinelRMSInit
{
    public partial class RMSDKInit
    {
        public const int ERR_INVALID_INPUT = 0x1, ERR_INIT_INFO_EXISTS = 0x8, ERR_INIT_FILE_WRITE_FAIL = 0x1000;

        static string PersistenceFile
        {
            get
            {
                return Path.Combine(Path.Combine(Environment.GetFolderPath(
                    Environment.SpecialFolder.LocalApplicationData), "SentinelRMS-standin"), "init.txt");
            }
        }

        public uint sntlInitStandaloneSystem(string random, string feature, string version)
        {
            if (string.IsNullOrEmpty(feature) || string.IsNullOrEmpty(version))
                throw new RMSException.RMSLicenseInitializationException(ERR_INVALID_INPUT);
            string entry = feature + "\t" + version;
            try
            {
                string file = PersistenceFile;
                if (File.Exists(file) && File.ReadAllLines(file).Contains(entry))
                    throw new RMSException.RMSLicenseInitializationException(ERR_INIT_INFO_EXISTS);
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                File.AppendAllText(file, entry + "\n");
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
            {
                throw new RMSException.RMSLicenseInitializationException(ERR_INIT_FILE_WRITE_FAIL);
            }
            return 0;
        }
    }

    public partial class RMSException
    {
        public class RMSLicenseInitializationException : Exception
        {
            readonly int code;
            public RMSLicenseInitializationException(int code) : base(Text(code)) { this.code = code; }
            public int getErrorCode() { return code; }
            public string getErrorMessage() { return Message; }

            static string Text(int code)
            {
                switch (code)
                {
                    case RMSDKInit.ERR_INVALID_INPUT: return "Invalid input: feature and version must be given.";
                    case RMSDKInit.ERR_INIT_INFO_EXISTS: return "This feature and version are already initialised.";
                    case RMSDKInit.ERR_INIT_FILE_WRITE_FAIL: return "Cannot write the persistence file.";
                    default: return "Initialisation error " + code + ".";
                }
            }
        }
    }
}
