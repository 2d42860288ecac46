using System;
using System.Collections.Generic;
using System.IO;

namespace TorriRix
{
    /// <summary>Temporary files of the suite and a folder's write check.</summary>
    public static class FileSystem
    {
        private static readonly List<string> made = new List<string>();

        /// <summary>A new empty temporary file (its full path).</summary>
        public static string GetECTTempFileName()
        {
            string name = Path.GetTempFileName();
            lock (made) made.Add(name);
            return name;
        }

        /// <summary>Deletes the temporary files this process made that were created at or after the date.</summary>
        public static void DeleteTemporaryFilesSinceDate(DateTime since)
        {
            lock (made)
            {
                foreach (string name in made.ToArray())
                {
                    try
                    {
                        if (File.Exists(name) && File.GetCreationTime(name) >= since) File.Delete(name);
                        if (!File.Exists(name)) made.Remove(name);
                    }
                    catch (Exception) { }
                }
            }
        }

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
