/*
 * Collects process-wide helpers for a desktop UI: three static string settings, file version
 * lookup, a readable operating system description, the OS bitness, and a plain-text logger. The
 * three settings are held in static fields, so any code that sets one changes the value for every
 * later reader in the process. The OS helpers read System.Environment on each call and cache
 * nothing. LogMessage writes to a file under the application base folder unless given a path, and
 * it hides any write failure from the caller.
 */
using System.Diagnostics;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DRARODOR.UI.Globals
{
    public class Globals
    {
        /// <summary>
        /// Each setting starts as an empty string and is stored exactly as assigned, with no check
        /// for null or for a valid path.
        /// </summary>
        private static string m_databaseInfo = "";
        private static string m_serverPath = "";
        private static string m_userPath = "";

        public static string DatabaseInfo
        {
            get { return m_databaseInfo; }
            set { m_databaseInfo = value; }
        }

        public static string ServerPath
        {
            get { return m_serverPath; }
            set { m_serverPath = value; }
        }

        public static string UserPath
        {
            get { return m_userPath; }
            set { m_userPath = value; }
        }

        public static System.Version GetFileVersionInfo(string filename)
        {
            return System.Version.Parse(FileVersionInfo.GetVersionInfo(filename).FileVersion);
        }

        public static string GetOsVersionInfo()
        {
            // This default is returned for any platform or major/minor pair that no case below
            // matches.
            string functionReturnValue = "Unbekannt";

            System.PlatformID platformId = System.Environment.OSVersion.Platform;

            switch (platformId)
            {
                // On the Win32Windows platform only major version 4 is mapped, with minor 0, 10 or
                // 90 picking the name.
                case System.PlatformID.Win32Windows:
                    {
                        switch (System.Environment.OSVersion.Version.Major)
                        {
                            case 4:
                                {
                                    switch (System.Environment.OSVersion.Version.Minor)
                                    {
                                        case 0:
                                            {
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows 95", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }

                                        case 10:
                                            {
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows 98", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }

                                        case 90:
                                            {
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows ME", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }
                                    }

                                    break;
                                }
                        }

                        break;
                    }

                case System.PlatformID.Win32NT:
                    {
                        switch (System.Environment.OSVersion.Version.Major)
                        {
                            // Major 5 is matched but assigns nothing, so these versions also
                            // return the default.
                            case 5:
                                {
                                    break;
                                }

                            case 6:
                                {
                                    switch (System.Environment.OSVersion.Version.Minor)
                                    {
                                        case 0:
                                            {
                                                // Every named case uses the same pattern. For
                                                // example, version 6.1 build 7601 with service pack
                                                // text "Service Pack 1" gives "Windows 7 (Version
                                                // 6.1) (Build 7601) (Service Pack 1)". An empty
                                                // ServicePack leaves empty brackets at the end.
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows Vista", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }

                                        case 1:
                                            {
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows 7", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }

                                        case 2:
                                            {
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows 8", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }

                                        case 3:
                                            {
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows 8.1", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }
                                    }

                                    break;
                                }

                            // Under major 10 only minor 0 is recognised, so any other minor value
                            // falls through to the default.
                            case 10:
                                {
                                    switch (System.Environment.OSVersion.Version.Minor)
                                    {
                                        case 0:
                                            {
                                                functionReturnValue = string.Format("{0} (Version {1}.{2}) (Build {3}) ({4})", "Windows 10", System.Environment.OSVersion.Version.Major, System.Environment.OSVersion.Version.Minor, System.Environment.OSVersion.Version.Build, System.Environment.OSVersion.ServicePack);
                                                break;
                                            }
                                    }

                                    break;
                                }
                        }

                        break;
                    }
            }

            return functionReturnValue;
        }

        public static string GetOsArchitectureInfo()
        {
            string functionReturnValue = "Unbekannt";
            // Both branches overwrite the initial value, so the result depends only on this flag.
            // A 32-bit process on a 64-bit OS still gets "64 bit".
            if (System.Environment.Is64BitOperatingSystem)
            {
                functionReturnValue = "64 bit";
            }
            else
            {
                functionReturnValue = "32 bit";
            }

            return functionReturnValue;
        }

        /// <summary>
        /// An empty LogFileName selects the default log file. delprevfile is honoured only on that
        /// default path, so an explicit path is always appended to and never cleared.
        /// </summary>
        public static void LogMessage(string Message, string LogFileName = "", bool delprevfile = false)
        {
            if (LogFileName.Length == 0)
            {
                // The folder under BaseDirectory is not created here. If it is missing, AppendText
                // fails and the catch below hides the failure.
                LogFileName = System.AppDomain.CurrentDomain.BaseDirectory + @"\DRARODORLog\Kundenstammmaske.log";
                // The delete runs before the try block, so an IO error while deleting, such as a
                // locked file, still reaches the caller.
                if (delprevfile == true && System.IO.File.Exists(LogFileName))
                {
                    System.IO.File.Delete(LogFileName);
                }
            }

            try
            {
                // AppendText creates the file if it is missing. The using block closes the writer
                // after each message, so entries are on disk once the call returns.
                using (var logFile = System.IO.File.AppendText(LogFileName))
                {
                    // Each entry is a timestamp line followed by the message. The added "\r\n"
                    // plus WriteLine's own line end leave a blank line between entries.
                    logFile.WriteLine(DateAndTime.Now);
                    logFile.WriteLine(Message + "\r\n");
                }
            }
            catch (System.Exception ex)
            {
                // Recording the exception in the Visual Basic error state and then clearing it
                // means the caller never learns that a write failed.
                ProjectData.SetProjectError(ex);
                // protect against exception
                ProjectData.ClearProjectError();
            }
        }
    }
}
