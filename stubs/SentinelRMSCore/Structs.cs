// Stand-in for the Sentinel RMS licence SDK's structures (SentinelRMSCore.Structs): the stand-in always
// refuses, so nothing ever fills these; they hold only the fields the add-in reads.
using System.Runtime.InteropServices;

namespace SentinelRMSCore.Structs
{
    [StructLayout(LayoutKind.Sequential)]
    public struct VLSFeatureInfo
    {
        public int structSz;          // set by the caller to Marshal.SizeOf of the struct
        public int is_standalone;     // 1 = standalone licence
        public int lic_type;          // 1 = trial
        public int isCommuter;        // 2 = commuter
        public int num_licenses;
        public string vendor_info;
        public int death_day;         // -1 = no expiration
        public int is_node_locked;    // 1 = locked, 2 = not locked
        public string cl_lock_info;   // "criterion-code" of a standalone licence
        public string server_locking_info; // "criterion-code$..." of a network licence
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct VLSVMInfo
    {
        public int structSz;
        public int isVirtualMachine;  // 1 = running in a virtual machine
    }
}
