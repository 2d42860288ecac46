using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace TorriRix
{
    /// <summary>A module (DLL or executable) loaded in a process.</summary>
    public class Module
    {
        public Module(string moduleName, string modulePath)
        {
            ModuleName = moduleName;
            ModulePath = modulePath;
        }

        public string ModuleName { get; set; }
        public string ModulePath { get; set; }
    }

    public static class DllModules
    {
        /// <summary>Lists the modules loaded in the process: file name and folder of each.</summary>
        public static List<Module> CollectModules(Process process)
        {
            var collectedModules = new List<Module>();
            foreach (ProcessModule pm in process.Modules)
            {
                if (string.IsNullOrEmpty(pm.FileName)) continue;
                collectedModules.Add(new Module(Path.GetFileName(pm.FileName), Path.GetDirectoryName(pm.FileName)));
            }
            return collectedModules;
        }
    }
}
