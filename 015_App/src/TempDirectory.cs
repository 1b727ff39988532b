/*
 * Creates a uniquely named directory under the user's temp path when constructed, and deletes it
 * with all its contents on Dispose. ToString returns the full path, which the downloader uses as
 * its target folder.
 */
using System;
using System.IO;
using DalmeBex.Common;

namespace App
{
    public class TempDirectory : IDisposable
    {
        private readonly string path;
        public TempDirectory(string prefix)
        {
            string tempRoot = Path.GetTempPath();
            string namePrefix = !StringUtil.IsNullOrEmpty(prefix)
                ? (prefix + StringTable.ReadString(58)) : string.Empty;

            // The name is prefix, separator and a new GUID, or the GUID alone when the prefix is
            // empty.
            this.path = Path.Combine(tempRoot, namePrefix + Guid.NewGuid());

            Directory.CreateDirectory(path);
            if (!Directory.Exists(path))
            {
                throw new Exception(string.Format(StringTable.ReadString(2135),
                    path));
            }
        }

        public override string ToString()
        {
            return path;
        }

        public void Dispose()
        {
            // Any error during deletion is swallowed, so Dispose does not throw when cleanup
            // fails.
            try
            {
                if (!StringUtil.IsNullOrEmpty(path))
                {
                    if (Directory.Exists(path))
                    {
                        Directory.Delete(path, true);
                    }
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
