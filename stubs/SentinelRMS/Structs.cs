// Stand-in for the licence vendor's .NET wrapper (namespace SentinelRMSCore.Structs): the
// structures the project passes to the core calls, with the fields it reads.
namespace SentinelRMSCore.Structs
{
    public partial struct VLSFeatureInfo
    {
        public int structSz;
        public int is_standalone, lic_type, isCommuter, num_licenses, death_day, is_node_locked;
        public string vendor_info, cl_lock_info, server_locking_info;
    }

    public partial struct VLSVMInfo
    {
        public int structSz;
        public int isVirtualMachine;
    }

    // This machine's identity for each locking criterion ("" where it has none).
    public partial struct VLSmachineID
    {
        public string ethernet, cpu_info, uuid;
    }
}
