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

        /// <summary>
        /// Deletes the temporary files (GetECTTempFileName's tmp*.tmp in the temp folder) created
        /// since the given time, i.e. those the calling program made; a file still in use stays.
        /// </summary>
        public static void DeleteTemporaryFilesSinceDate(DateTime since)
        {
            foreach (string file in Directory.GetFiles(Path.GetTempPath(), "tmp*.tmp"))
            {
                try
                {
                    if (File.GetCreationTime(file) >= since) File.Delete(file);
                }
                catch (Exception) { }
            }
        }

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
