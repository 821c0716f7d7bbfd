/*
 * Declares the P/Invoke entry into the native elsdk.dll that talks to the scale, plus its result
 * and command codes. elsdk_write takes the scale's IP, a command type and an optional file path,
 * and reports the outcome as an elsdk_cmd_ret.
 */
using System.Runtime.InteropServices;

namespace WarehouseProExportToDatecsScales.SDK
{
    public class ElSDK
    {
        public const string ElSDKLibraryName = "elsdk.dll";
        public const string ElSDKLogName = "ehe.log";

        public const int ASSDK_Err_Success = 0;
        public const int ASSDK_Err_Progress = 1;
        public const int ASSDK_Err_Terminate = 2;

        public const int ASSDK_ProtocolType_None = 0;

        public const int ASSDK_ProcType_Down = 0;
        public const int ASSDK_ProcType_Del = 3;

        public const int ASSDK_DataType_PLU = 0;

        /// <summary>
        /// The implicit values run from 0 to 3, and errors are negative. The values are compared
        /// with native results, so they must not be renumbered.
        /// </summary>
        public enum elsdk_cmd_ret : int
        {
            ELS_ERR_OK,
            ELS_ERR_SUCCESS,
            ELS_ERR_START_TRANSFERING_EX,
            ELS_ERR_START_TRANSFERING_PLU,
            ELS_ERR_NET = -1,
            ELS_ERR_SEND_DATA = -2,
            ELS_ERR_FILE_PATH = -3,
            ELS_ERR_FILE_DATA = -4,
        }

        /// <summary>
        /// These are numbered 0 to 10 in declaration order and passed as int, so reordering them
        /// changes the command sent.
        /// </summary>
        public enum elsdk_cmd_type_t : int
        {
            ELS_CMD_PING,
            ELS_CMD_SYNC_TIME,
            ELS_CMD_PLU,
            ELS_CMD_FONT,
            ELS_CMD_HOTKEY,
            ELS_CMD_AD,
            ELS_CMD_LABEL,
            ELS_CMD_APP,
            ELS_CMD_EXMSG,
            ELS_CMD_PLU_UNICODE,
            ELS_CMD_PLU_CLEAN,
        }

        /// <summary>
        /// No CharSet is given, so the strings are marshalled as ANSI.
        /// </summary>
        [DllImport(ElSDKLibraryName, CallingConvention = CallingConvention.Cdecl)]
        public static extern elsdk_cmd_ret elsdk_write(string ip, elsdk_cmd_type_t type, string file_path);
    }
}
