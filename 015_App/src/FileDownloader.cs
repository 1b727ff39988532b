/*
 * Downloads the file at a URL into a temporary directory and returns its local path, or logs the
 * failure and returns null. The file name is taken from the last segment of the URL's path, and
 * the caller's proxy is set on the WebClient. The user agent string is built from the current
 * version number.
 */
using System;
using System.IO;
using System.Net;
using DalmeBex.Common;
using DalmeBex.Common.Logging;

namespace App
{
    public class FileDownloader
    {
        private static readonly IReporter Log =
            new IReporter(StringTable.ReadString(2497),
                StringTable.ReadString(2568));
        public static string DownloadToDirectory(string url, IWebProxy proxy, TempDirectory targetDirectory)
        {
            Uri uri;
            try
            {
                if (StringUtil.IsNullOrEmpty(url))
                {
                    throw new ArgumentException(string.Format(StringTable.ReadString(2214), url), StringTable.ReadString(2291));
                }

                uri = new Uri(url);
                string fileName = Path.GetFileName(uri.LocalPath);
                string filePath = Path.Combine(targetDirectory.ToString(), fileName);
                using (WebClient client = new WebClient())
                {
                    client.Proxy = proxy;
                    client.DownloadFile(uri, filePath);
                }

                // This failure is caught below like any other and becomes a null return.
                if (!File.Exists(filePath))
                {
                    throw new Exception(string.Format(StringTable.ReadString(2322), filePath));
                }

                return filePath;
            }
            catch (Exception ex)
            {
                // Invalid, empty or failing URLs are logged with the exception instead of being
                // rethrown, so callers must check for null.
                Log.Error(string.Format(StringTable.ReadString(2395), url, ex));
            }

            return null;
        }

        public static string GetUserAgent()
        {
            return string.Format(StringTable.ReadString(2460), new VersionInfo().Version);
        }
    }
}
