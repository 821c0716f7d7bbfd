using System;
using System.Runtime.InteropServices;

namespace WarehouseProExportToDatecsScales.SDK
{
    /// <summary>
    /// The Aclas scales' native SDK (AclasSDK.dll, extracted from the resource AclasSDK): finds a
    /// scale by its address, then runs tasks on it that download a file of one data type or delete
    /// records; each task reports its progress to the callback.
    /// </summary>
    public class AclasSDK
    {
        public const string AclasSDKLibraryName = "AclasSDK.dll";

        /// <summary>
        /// A scale that AclasSDK_GetDevicesInfo found: the address, port and protocol its tasks use.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct TASSDKDeviceInfo
        {
            public uint ProtocolType;
            public uint Addr;
            public uint Port;
        }

        /// <summary>
        /// A task's progress: code 0 when it is done, 1 for each record (Index of Total), any other
        /// code when it failed.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        public delegate void TASSDKOnProgressEvent(uint nErrorCode, uint Index, uint Total, IntPtr lpUserData);

        /// <summary>Loads the SDK; adjunct settings may be null.</summary>
        [DllImport(AclasSDKLibraryName, CallingConvention = CallingConvention.Cdecl)]
        public static extern bool AclasSDK_Initialize([MarshalAs(UnmanagedType.AsAny)] object adjunct);

        [DllImport(AclasSDKLibraryName, CallingConvention = CallingConvention.Cdecl)]
        public static extern void AclasSDK_Finalize();

        /// <summary>True when the scale at addr (a host-order 32-bit address) answers; fills its info.</summary>
        [DllImport(AclasSDKLibraryName, CallingConvention = CallingConvention.Cdecl)]
        public static extern bool AclasSDK_GetDevicesInfo(uint addr, uint port, uint protocolType, ref TASSDKDeviceInfo deviceInfo);

        /// <summary>
        /// Starts a task on a scale: procType 0 downloads the file of dataType to it, 3 deletes its
        /// records of dataType ("*" for all). Returns the task's ID for AclasSDK_WaitForTask.
        /// </summary>
        [DllImport(AclasSDKLibraryName, CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Ansi)]
        public static extern int AclasSDK_ExecTaskA(uint addr, uint port, uint protocolType, int procType, int dataType, string fileName,
            TASSDKOnProgressEvent onProgress, [MarshalAs(UnmanagedType.AsAny)] object userData);

        [DllImport(AclasSDKLibraryName, CallingConvention = CallingConvention.Cdecl)]
        public static extern void AclasSDK_WaitForTask(int taskId);
    }
}
