// Stand-in for the Sentinel RMS licence SDK's core object (SentinelRMSCore.RMSDKCore): it always
// refuses. There is no licence and no License Manager here, so every licence request and feature
// query reports that no licence is found; no handle is ever issued.
using System;
using System.IO;
using System.Runtime.InteropServices;
using SentinelRMSCore.RMSException;
using SentinelRMSCore.Structs;

namespace SentinelRMSCore
{
    public class RMSDKCore
    {
        // Status codes come back as the SDK's unsigned LS_STATUS_CODE bit pattern held in an int.
        const int LS_SUCCESS = 0;
        const int LS_BADHANDLE = unchecked((int)0xC8001001);             // no such handle was issued
        const int LS_NOAUTHORIZATIONAVAILABLE = unchecked((int)0xC8001005); // no licence for the feature on the host
        const int VLS_CALLING_ERROR = 11;                                  // bad arguments; thrown, not returned
        const string VLS_STANDALONE = "no-net";

        string contactServer = "";

        // "no-net" selects standalone mode, a name a License Manager host, "" the broadcast.
        public int VLSsetContactServer(string serverName)
        {
            contactServer = serverName ?? "";
            return LS_SUCCESS;
        }

        public int LSRequest(string publisherName, string productName, string version, uint unitsReqd,
                             string logComment, ref int lshandle)
        {
            lshandle = 0;
            CheckFeature(productName, version);
            if (string.IsNullOrEmpty(publisherName) || publisherName.Length > 32)
                throw new RMSLicenseCoreException(VLS_CALLING_ERROR, "LSRequest: publisher name missing or longer than 32 characters");
            // Neither a local licence file ("no-net") nor a License Manager (named or broadcast) holds
            // a licence for the feature.
            return LS_NOAUTHORIZATIONAVAILABLE;
        }

        public int LSRelease(int lshandle, uint unitsConsumed, string logComment)
        {
            return LS_BADHANDLE;
        }

        // Frees what the library holds for this process: here only the contact server.
        public int VLScleanup()
        {
            contactServer = "";
            return LS_SUCCESS;
        }

        public int VLSgetFeatureInfo(string name, string version, int index, ref VLSFeatureInfo featureInfo)
        {
            CheckFeature(name, version);
            CheckSize("VLSgetFeatureInfo", featureInfo.structSz, Marshal.SizeOf(typeof(VLSFeatureInfo)));
            return LS_NOAUTHORIZATIONAVAILABLE;
        }

        public int VLSgetTrialPeriodLeft(string name, string version, ref int trialPeriodLeft)
        {
            CheckFeature(name, version);
            return LS_NOAUTHORIZATIONAVAILABLE;
        }

        public int VLSgetFeatureTimeLeftFromHandle(int lshandle, ref int timeLeft)
        {
            return LS_BADHANDLE;
        }

        // A machine query, not a licence one: a virtual machine shows the hypervisor CPU flag.
        public int VLSisVirtualMachine(ref VLSVMInfo vmInfo)
        {
            CheckSize("VLSisVirtualMachine", vmInfo.structSz, Marshal.SizeOf(typeof(VLSVMInfo)));
            vmInfo.isVirtualMachine = 0;
            if (File.Exists("/proc/cpuinfo"))
                foreach (string line in File.ReadLines("/proc/cpuinfo"))
                    if (line.StartsWith("flags") && (" " + line + " ").Contains(" hypervisor "))
                        vmInfo.isVirtualMachine = 1;
            return LS_SUCCESS;
        }

        static void CheckFeature(string name, string version)
        {
            if (string.IsNullOrEmpty(name) || name.Length > 24)
                throw new RMSLicenseCoreException(VLS_CALLING_ERROR, "feature name missing or longer than 24 characters");
            if (version == null || version.Length > 11)
                throw new RMSLicenseCoreException(VLS_CALLING_ERROR, "feature version missing or longer than 11 characters");
        }

        static void CheckSize(string api, int given, int size)
        {
            if (given != size)
                throw new RMSLicenseCoreException(VLS_CALLING_ERROR, api + ": structSz is " + given + ", expected " + size);
        }
    }
}
