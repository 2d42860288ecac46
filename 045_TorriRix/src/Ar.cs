using System.Diagnostics;
using System.IO;

namespace TorriRix
{
    /// <summary>Unpacks object archives (.a libraries) with the archiver program.</summary>
    public static class Ar
    {
        /// <summary>
        /// Runs "arExe x archive" in the destination folder, which receives the archive's members;
        /// true when the archiver ran and ended without error.
        /// </summary>
        public static bool ExtractFile(string arExe, string archive, string destinationFolder)
        {
            try
            {
                var info = new ProcessStartInfo(arExe, "x \"" + Path.GetFullPath(archive) + "\"")
                {
                    WorkingDirectory = destinationFolder,
                    UseShellExecute = false,
                    CreateNoWindow = true
                };
                using (Process process = Process.Start(info))
                {
                    process.WaitForExit();
                    return process.ExitCode == 0;
                }
            }
            catch (System.Exception)
            {
                return false;
            }
        }
    }
}
