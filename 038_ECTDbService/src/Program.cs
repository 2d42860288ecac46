/*
 * Sets up file logging first, so that startup of the service itself can be logged, then hands
 * control to the Windows service control manager with a single ServiceCode instance.
 */
using Serilog;
using System;
using System.ServiceProcess;

namespace ECTDbService
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main()
        {
            var logFilePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ELVENO Technology", "ECTDbService", "log.txt");
            // A new file starts each day or at 10,000,000 bytes, and only 7 files are kept; shared
            // lets other processes write the same file.
            Log.Logger = new LoggerConfiguration()
              .MinimumLevel.Debug()
              .WriteTo.File(logFilePath,
                  outputTemplate: "{Timestamp:yyyy-MM-dd HH:mm:ss.fff zzz} [{Level:u3}] {Message:lj}{NewLine}{Exception}",
                  fileSizeLimitBytes: 10000000,
                  shared: true,
                  rollingInterval: RollingInterval.Day,
                  rollOnFileSizeLimit: true,
                  retainedFileCountLimit: 7)
              .CreateLogger();
              
            Log.Information("logger initialized");

            ServiceBase[] ServicesToRun;
            ServicesToRun = new ServiceBase[]
            {
                new ServiceCode()
            }; 
             
            // Blocks until the service control manager stops the service.
            ServiceBase.Run(ServicesToRun);
        }
    }
}
