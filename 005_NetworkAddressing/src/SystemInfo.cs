/*
 * Reports the executing assembly's file version and builds a hardware description from a WMI query
 * whose text comes from the string table. Only the first object the query returns is used. Any
 * failure is logged and replaced by a fixed fallback string. If the query returns no objects, the
 * result stays empty.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Management;

namespace NetworkAddressing
{
    public class SystemInfo
    {
        private static readonly Logger logger = new Logger(ResourceStrings.ReadString(35172), ResourceStrings.ReadString(34738));

        public static string GetFileVersion() { return FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion; }

        public static string GetHardwareId()
        {
            var platformType = string.Empty;
            using (ManagementObjectSearcher managementObj = new ManagementObjectSearcher(ResourceStrings.ReadString(34755)))
            {
                try
                {
                    foreach (ManagementObject moProcessors in managementObj.Get())
                    {
                        // One property forms the base text. A formatted suffix built from two
                        // other properties is appended only when the second property differs from
                        // a fixed table string.
                        platformType = moProcessors[ResourceStrings.ReadString(34957)].ToString().Trim() + (moProcessors[ResourceStrings.ReadString(34972)].ToString() != ResourceStrings.ReadString(35019) ? 
                            string.Format(ResourceStrings.ReadString(35022), moProcessors[ResourceStrings.ReadString(34972)], moProcessors[ResourceStrings.ReadString(35043)]) : "");
                        platformType += string.Format(ResourceStrings.ReadString(35090), moProcessors[ResourceStrings.ReadString(35099)]);
                        // Stops after the first returned object, so later results are ignored.
                        break;
                    }
                }
                catch (Exception ex)
                {
                    // Any exception, such as a missing property whose ToString fails, is logged
                    // with its message at error level and its stack trace at debug level.
                    logger.LogError(ResourceStrings.ReadString(35114), new object[] { ex.Message });
                    logger.LogDebug(ex.StackTrace);
                    platformType = ResourceStrings.ReadString(35165);
                }
            }

            return platformType;
        }
    }
}
