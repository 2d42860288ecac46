using System;
using System.IO;

namespace TorriRix
{
    /// <summary>Temporary files of the suite and a folder's write check.</summary>
    public static class FileSystem
    {
        /// <summary>A new empty temporary file (its full path).</summary>
        public static string GetECTTempFileName() => Path.GetTempFileName();

        public static string GetBRISATIXTempFileName() => GetECTTempFileName();

        /// <summary>True when a file can be created in the folder.</summary>
        public static bool HasWritePermissionOnDir(string path)
        {
            try
            {
                string probe = Path.Combine(path, Path.GetRandomFileName());
                using (File.Create(probe, 1, FileOptions.DeleteOnClose)) { }
                return true;
            }
            catch (Exception) { return false; }
        }
    }
}
