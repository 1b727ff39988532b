/*
 * Captures the running assembly's file version as a four-part version string. If the assembly file
 * cannot be found on disk, it falls back to a resource text.
 */
namespace App
{
    public class VersionInfo
    {
        public readonly string Version;

        public VersionInfo()
        {
            string filePath = System.Reflection.Assembly.GetExecutingAssembly().Location;
            // Location can be empty, for example for assemblies loaded from memory, and then
            // File.Exists returns false.
            if (System.IO.File.Exists(filePath))
            {
                System.Diagnostics.FileVersionInfo versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(filePath);
                Version = new System.Version(
                    versionInfo.FileMajorPart,
                    versionInfo.FileMinorPart,
                    versionInfo.FileBuildPart,
                    versionInfo.FilePrivatePart).ToString();
            }
            else
            {
                Version = Resources.CommonResources.Unknown;
            }
        }
    }
}
