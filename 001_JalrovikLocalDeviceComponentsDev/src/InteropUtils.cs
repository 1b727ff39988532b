/*
 * Gathers the Win32 P/Invoke signatures, constants, flag enums and the PRINTER_INFO_2 layout used
 * to enumerate printers through winspool.drv and to do raw handle I/O through kernel32.dll. It
 * holds no state: every member is a static extern, a constant or a type. Callers open a handle
 * with CreateFile, move bytes with ReadFile or WriteFile, and for overlapped handles collect the
 * result with GetOverlappedResult. The enums carry the exact Win32 bit values, so they can be
 * OR-ed together and passed straight to the native calls.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor
{
    public class InteropUtils
    {
        /// <summary>
        /// EnumPrinters fills pPrinterEnum with an array of structures of the given Level, where 2
        /// matches PRINTER_INFO_2. It reports the needed size in pcbNeeded and the entry count in
        /// pcReturned. If cbBuf is too small it returns false and the last error is
        /// ERROR_INSUFFICIENT_BUFFER, so one call with an empty buffer learns pcbNeeded and a
        /// second call with a buffer of that size gets the data.
        /// </summary>
        [DllImport("winspool.drv", EntryPoint = "EnumPrinters", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern bool EnumPrinters([MarshalAs(UnmanagedType.I4)] PrinterEnumFlags Flags, [MarshalAs(UnmanagedType.LPTStr)] string Name, UInt32 Level, IntPtr pPrinterEnum, UInt32 cbBuf, ref UInt32 pcbNeeded, ref UInt32 pcReturned);

        /// <summary>
        /// CharSet.Auto binds to CreateFileW on Unicode Windows, which is what opens paths such as
        /// \\.\mailslot\... On failure the call returns an invalid SafeFileHandle instead of
        /// throwing, so callers must test IsInvalid. SetLastError = true keeps the error code for
        /// Marshal.GetLastWin32Error and for a parameterless Win32Exception.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "CreateFile", SetLastError = true, CharSet = CharSet.Auto)]
        public static extern SafeFileHandle CreateFile(String lpFileName, EFileAccess dwDesiredAccess, EFileShare dwShareMode, IntPtr lpSecurityAttributes, ECreationDisposition dwCreationDisposition, EFileAttributes dwFlagsAndAttributes, IntPtr hTemplateFile);

        /// <summary>
        /// Overlapped form. The handle must have been opened with EFileAttributes.Overlapped, and a
        /// false return with last error ERROR_IO_PENDING means the write is queued, not failed.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern bool WriteFile(SafeFileHandle hFile, byte[] lpBuffer, UInt32 nNumberOfBytesToWrite, out UInt32 lpNumberOfBytesWritten, ref NativeOverlapped lpOverlapped);
        /// <summary>
        /// Synchronous form. Passing IntPtr.Zero for lpOverlapped blocks until the bytes are
        /// written, which is how MailslotAdaptor.WriteSlot calls it.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern bool WriteFile(SafeFileHandle hFile, byte[] lpBuffer, UInt32 nNumberOfBytesToWrite, out UInt32 lpNumberOfBytesWritten, IntPtr lpOverlapped);

        /// <summary>
        /// With bWait true this blocks until the overlapped operation finishes; with false it
        /// returns false at once while the operation is still running.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "GetOverlappedResult", SetLastError = true)]
        public static extern bool GetOverlappedResult(SafeFileHandle hFile, [In] ref System.Threading.NativeOverlapped lpOverlapped, out UInt32 lpNumberOfBytesTransferred, bool bWait);

        [DllImport("kernel32.dll", EntryPoint = "GetOverlappedResult", SetLastError = true)]
        public static extern bool GetOverlappedResult(SafeFileHandle hFile, [In] ref System.Threading.Overlapped lpOverlapped, out UInt32 lpNumberOfBytesTransferred, bool bWait);

        [DllImport("kernel32.dll", EntryPoint = "GetLastError", CharSet = CharSet.Auto, CallingConvention = CallingConvention.StdCall, SetLastError = true)]
        public static extern int GetLastError();

        [DllImport("kernel32.dll", EntryPoint = "SetLastError", SetLastError = true)]
        public static extern void SetLastError(UInt32 dwErrCode);

        /// <summary>
        /// These mirror the WriteFile pair: the NativeOverlapped form is for overlapped handles,
        /// the IntPtr form with IntPtr.Zero reads synchronously. lpNumberOfBytesRead tells how much
        /// of lpBuffer was filled.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern bool ReadFile(SafeFileHandle hFile, [Out] byte[] lpBuffer, UInt32 nNumberOfBytesToRead, out UInt32 lpNumberOfBytesRead, [In] ref System.Threading.NativeOverlapped lpOverlapped);
        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern bool ReadFile(SafeFileHandle hFile, [Out] byte[] lpBuffer, UInt32 nNumberOfBytesToRead, out UInt32 lpNumberOfBytesRead, [In] IntPtr lpOverlapped);

        /// <summary>
        /// Last-error value that marks an overlapped ReadFile or WriteFile as still in progress
        /// rather than failed.
        /// </summary>
        public const int ERROR_IO_PENDING = 997;
        /// <summary>
        /// Last-error value from EnumPrinters when cbBuf is smaller than pcbNeeded.
        /// </summary>
        public const Int32 ERROR_INSUFFICIENT_BUFFER = 122;

        #region Declarations

        /// <summary>
        /// Managed mirror of the Win32 PRINTER_INFO_2 structure. Field order and types must match
        /// it exactly, because marshalling copies fields by position. CharSet.Auto with LPTStr
        /// makes each string field a wide-character pointer read from the buffer EnumPrinters
        /// filled.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        public struct PRINTER_INFO_2
        {
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pServerName;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pPrinterName;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pShareName;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pPortName;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pDriverName;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pComment;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pLocation;
            /// <summary>
            /// Kept as a raw pointer into the EnumPrinters buffer, so it is only valid while that
            /// buffer is still allocated.
            /// </summary>
            public IntPtr pDevMode;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pSepFile;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pPrintProcessor;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pDatatype;
            [MarshalAs(UnmanagedType.LPTStr)]
            public String pParameters;
            /// <summary>
            /// Also a raw pointer into that buffer, with the same lifetime limit.
            /// </summary>
            public IntPtr pSecurityDescriptor;
            public UInt32 Attributes;
            public UInt32 Priority;
            public UInt32 DefaultPriority;
            public UInt32 StartTime;
            public UInt32 UntilTime;
            public UInt32 Status;
            public UInt32 cJobs;
            public UInt32 AveragePPM;
        }

        /// <summary>
        /// Bit values for the EnumPrinters Flags argument, combined with OR. For example,
        /// PRINTER_ENUM_LOCAL | PRINTER_ENUM_CONNECTIONS gives 0x6, which lists both local and
        /// connected printers.
        /// </summary>
        [FlagsAttribute]
        public enum PrinterEnumFlags
        {
            PRINTER_ENUM_DEFAULT = 0x00000001,
            PRINTER_ENUM_LOCAL = 0x00000002,
            PRINTER_ENUM_CONNECTIONS = 0x00000004,
            /// <summary>
            /// Shares bit 0x4 with PRINTER_ENUM_CONNECTIONS, so the two names are interchangeable
            /// and Enum.ToString on that value may show either.
            /// </summary>
            PRINTER_ENUM_FAVORITE = 0x00000004,
            PRINTER_ENUM_NAME = 0x00000008,
            PRINTER_ENUM_REMOTE = 0x00000010,
            PRINTER_ENUM_SHARED = 0x00000020,
            PRINTER_ENUM_NETWORK = 0x00000040,
            PRINTER_ENUM_EXPAND = 0x00004000,
            PRINTER_ENUM_CONTAINER = 0x00008000,
            /// <summary>
            /// Covers bits 16 to 23, exactly the eight ICON values below, so flags &amp;
            /// PRINTER_ENUM_ICONMASK isolates the icon bits.
            /// </summary>
            PRINTER_ENUM_ICONMASK = 0x00ff0000,
            PRINTER_ENUM_ICON1 = 0x00010000,
            PRINTER_ENUM_ICON2 = 0x00020000,
            PRINTER_ENUM_ICON3 = 0x00040000,
            PRINTER_ENUM_ICON4 = 0x00080000,
            PRINTER_ENUM_ICON5 = 0x00100000,
            PRINTER_ENUM_ICON6 = 0x00200000,
            PRINTER_ENUM_ICON7 = 0x00400000,
            PRINTER_ENUM_ICON8 = 0x00800000,
            PRINTER_ENUM_HIDE = 0x01000000
        }

        /// <summary>
        /// Decodes PRINTER_INFO_2.Status, which is a bit set. Several conditions, such as PAPER_OUT
        /// and ERROR, can be set together, so test each with (Status &amp; (uint)flag) != 0.
        /// </summary>
        [FlagsAttribute]
        public enum PrinterStatusFlags
        {
            PRINTER_STATUS_PAUSED = 0x00000001,
            PRINTER_STATUS_ERROR = 0x00000002,
            PRINTER_STATUS_PENDING_DELETION = 0x00000004,
            PRINTER_STATUS_PAPER_JAM = 0x00000008,
            PRINTER_STATUS_PAPER_OUT = 0x00000010,
            PRINTER_STATUS_MANUAL_FEED = 0x00000020,
            PRINTER_STATUS_PAPER_PROBLEM = 0x00000040,
            PRINTER_STATUS_OFFLINE = 0x00000080,
            PRINTER_STATUS_IO_ACTIVE = 0x00000100,
            PRINTER_STATUS_BUSY = 0x00000200,
            PRINTER_STATUS_PRINTING = 0x00000400,
            PRINTER_STATUS_OUTPUT_BIN_FULL = 0x00000800,
            PRINTER_STATUS_NOT_AVAILABLE = 0x00001000,
            PRINTER_STATUS_WAITING = 0x00002000,
            PRINTER_STATUS_PROCESSING = 0x00004000,
            PRINTER_STATUS_INITIALIZING = 0x00008000,
            PRINTER_STATUS_WARMING_UP = 0x00010000,
            PRINTER_STATUS_TONER_LOW = 0x00020000,
            PRINTER_STATUS_NO_TONER = 0x00040000,
            PRINTER_STATUS_PAGE_PUNT = 0x00080000,
            PRINTER_STATUS_USER_INTERVENTION = 0x00100000,
            PRINTER_STATUS_OUT_OF_MEMORY = 0x00200000,
            PRINTER_STATUS_DOOR_OPEN = 0x00400000,
            PRINTER_STATUS_SERVER_UNKNOWN = 0x00800000,
            PRINTER_STATUS_POWER_SAVE = 0x01000000,
            PRINTER_STATUS_SERVER_OFFLINE = 0x02000000,
            PRINTER_STATUS_DRIVER_UPDATE_NEEDED = 0x04000000
        }

        /// <summary>
        /// Backed by uint because GenericRead, 0x80000000, does not fit in a signed int. The values
        /// are the Win32 generic access rights.
        /// </summary>
        [Flags]
        public enum EFileAccess : uint
        {
            GenericRead = 0x80000000,
            GenericWrite = 0x40000000,
            GenericExecute = 0x20000000,
            GenericAll = 0x10000000,
        }

        /// <summary>
        /// Share-mode bits that say what access other openers may have while this handle is open;
        /// None denies them all.
        /// </summary>
        [Flags]
        public enum EFileShare : uint
        {
            None = 0,
            Read = 1,
            Write = 2,
            Delete = 4,
        }

        /// <summary>
        /// Plain sequential values, not flags, so exactly one is passed. OpenExisting fails if the
        /// target does not already exist.
        /// </summary>
        public enum ECreationDisposition : uint
        {
            New = 1,
            CreateAlways = 2,
            OpenExisting = 3,
            OpenAlways = 4,
            TruncateExisting = 5,
        }

        /// <summary>
        /// Holds file attributes in the low bits and FILE_FLAG values in the high bits, because
        /// CreateFile takes both in its single dwFlagsAndAttributes argument. The uint backing is
        /// needed for Write_Through, 0x80000000.
        /// </summary>
        [Flags]
        public enum EFileAttributes : uint
        {
            Readonly = 0x00000001,
            Hidden = 0x00000002,
            System = 0x00000004,
            Directory = 0x00000010,
            Archive = 0x00000020,
            Device = 0x00000040,
            Normal = 0x00000080,
            Temporary = 0x00000100,
            SparseFile = 0x00000200,
            ReparsePoint = 0x00000400,
            Compressed = 0x00000800,
            Offline = 0x00001000,
            NotContentIndexed = 0x00002000,
            Encrypted = 0x00004000,
            Write_Through = 0x80000000,
            /// <summary>
            /// Must be given to CreateFile before the NativeOverlapped overloads of ReadFile and
            /// WriteFile can be used on that handle.
            /// </summary>
            Overlapped = 0x40000000,
            NoBuffering = 0x20000000,
            RandomAccess = 0x10000000,
            SequentialScan = 0x08000000,
            DeleteOnClose = 0x04000000,
            BackupSemantics = 0x02000000,
            PosixSemantics = 0x01000000,
            OpenReparsePoint = 0x00200000,
            OpenNoRecall = 0x00100000,
            FirstPipeInstance = 0x00080000
        }

        #endregion // Declarations
    }
}
