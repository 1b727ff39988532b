/*
 * Process and Windows service utilities. They check whether a named process runs, bring its main
 * windows forward through user32, and query, start or stop services with ServiceController. Start
 * and stop share one polling loop. Failures go through a shared logger and become default return
 * values rather than exceptions.
 */
using System;
using System.Linq;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using System.Security.Principal;
using System.Threading;
using System.Management;

namespace NetworkAddressing
{
    public class WindowHelper
    {
        /// <summary>
        /// Platform invoke declaration; the window handle is passed as an int.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SetForegroundWindow")]
        public static extern int SetForegroundWindow(int hWnd);

        private static readonly Logger logger = new Logger(ResourceStrings.ReadString(34663), ResourceStrings.ReadString(34738));

        public static bool IsProcessRunning(string p_app_name)
        {
            // Null or empty names return false without enumerating processes.
            return (!String.IsNullOrEmpty(p_app_name) && (Process.GetProcessesByName(p_app_name).Length != 0));
        }

        public static void ActivateProcessWindow(string p_app_name)
        {
            Process[] procAry = Process.GetProcessesByName(p_app_name);
            if (procAry.Length == 0) return;

            // Every matching process that has a main window is sent to the foreground. Processes
            // whose handle is zero, usually those without a visible main window, are skipped.
            foreach (Process proc in procAry)
            {
                IntPtr mainWndIntPtr = proc.MainWindowHandle;
                if ((int)mainWndIntPtr != 0x0)
                {
                    SetForegroundWindow((int)mainWndIntPtr);
                }
            }
        }

        public class PrinterNames
        {
            public const string ServiceDisplayName = "Printer DCA";
            public const string ActivationKey = "PrinterDCA.Activate";
        }

        public class ServiceHelper
        {
            private enum ServiceAction
            {
                Start,
                Stop
            }

            public static ServiceControllerStatus GetServiceStatus(string serviceName)
            {
                // Stopped is returned when no service matches or enumeration throws, so a missing
                // service reads the same as a stopped one. Names are compared trimmed and
                // case-insensitively.
                ServiceControllerStatus s = ServiceControllerStatus.Stopped;
                try
                {
                    var srv = ServiceController.GetServices().FirstOrDefault(srv_x => string.Equals(srv_x.ServiceName.Trim(), serviceName.Trim(), StringComparison.OrdinalIgnoreCase));
                    if (srv != null) s = srv.Status;
                }
                catch (Exception ex)
                {
                    WindowHelper.logger.LogError(ResourceStrings.ReadString(36333), new object[] { ex.Message });
                    WindowHelper.logger.LogDebug(ex.StackTrace);
                }

                return s;
            }

            /// <summary>
            /// Timeout is in milliseconds. Zero waits indefinitely, as traced in
            /// ChangeServiceState.
            /// </summary>
            public static bool StartService(string serviceName, int timeout = 10000)
            {
                return ChangeServiceState(ServiceAction.Start, serviceName, timeout);
            }

            public static bool StopService(string serviceName, int timeout = 10000)
            {
                return ChangeServiceState(ServiceAction.Stop, serviceName, timeout);
            }

            private static bool ChangeServiceState(ServiceAction action, string serviceName, int timeout)
            {
                bool succeeded = false;
                int msCounter = 0;
                try
                {
                    WindowHelper.logger.LogInfo(string.Concat(ResourceStrings.ReadString(36378), action, ResourceStrings.ReadString(36395), serviceName), new object[] { true });

                    // A failing constructor or status read is caught by the outer handler and
                    // yields false.
                    ServiceController sc = new ServiceController(serviceName);
                    var scs = (action == ServiceAction.Start) ? ServiceControllerStatus.Running : ServiceControllerStatus.Stopped;

                    // Start or Stop is reissued on every pass until the status reaches the target.
                    // Errors from a repeated call are logged and polling continues. A negative
                    // timeout skips the loop entirely.
                    while (sc.Status != scs && msCounter <= timeout)
                    {
                        try
                        {
                            if (action == ServiceAction.Start) sc.Start();
                            else sc.Stop();
                        }
                        catch (Exception ex)
                        {
                            WindowHelper.logger.LogError(ResourceStrings.ReadString(36422), new object[] { ex.Message });
                            WindowHelper.logger.LogDebug(ex.StackTrace);
                        }

                        Thread.Sleep(100);
                        // Refresh is needed so that Status reflects the service's current state
                        // after the sleep.
                        sc.Refresh();
                        // With timeout 0 the counter never advances, so the loop runs until the
                        // target state is reached.
                        if (timeout == 0) continue;
                        msCounter += 100;
                        // With timeout 10000, the counter reaches 10000 on pass 100 and 10100 on
                        // pass 101, which throws after about 10.1 seconds. The outer catch turns
                        // that into false.
                        if (msCounter > timeout) throw new Exception(ResourceStrings.ReadString(36475) + action.ToString() + ResourceStrings.ReadString(36528) + serviceName);
                    }

                    // Also reached when the service is already in the target state, in which case
                    // no command is sent.
                    succeeded = true;
                }
                catch (Exception ex)
                {
                    succeeded = false;
                    WindowHelper.logger.LogError(ResourceStrings.ReadString(36557), new object[] { ex.Message });
                    WindowHelper.logger.LogDebug(ex.StackTrace);
                }

                return succeeded;
            }
        }
    }
}
