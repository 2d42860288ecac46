/*
 * Runs the database service under mono-service in a separate process and checks it over remoting.
 * Nothing answers before the start, two writes to one file leave the second value readable, and
 * nothing answers after SIGTERM. Connect returns null while no service is reachable, which both
 * end checks rely on.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Microsoft.Win32;
using RemoteDeviceManagementInterface;
using RemoteDeviceManagementStartStop;
using Xunit;

public class ServiceTests
{
    /// <summary>
    /// InitRemoting fills db through its ref argument and leaves it null when no service answers.
    /// </summary>
    static IRemoteDeviceManagementInterface Connect()
    {
        IRemoteDeviceManagementInterface db = null;
        new RemoteDeviceManagementStartStopClass().InitRemoting(ref db);
        return db;
    }

    /// <summary>
    /// Reads the file as database type 1, requires the call and its signature check to succeed, and
    /// returns the Value of the first Channels row.
    /// </summary>
    static double Read(IRemoteDeviceManagementInterface db, string file)
    {
        DataSet ds = null; DateTime date = DateTime.MinValue; string sig = "";
        bool locked = false, sigExists = false, sigOk = false, enc = false, prot = false;
        Assert.True(db.Remotable_Read_DATABASE_MACRO(file, 1, ref ds, ref date, ref locked, ref sigExists, ref sigOk, ref sig, ref enc, ref prot, false, ""));
        Assert.True(sigOk);
        return (double)ds.Tables["Channels"].Rows[0]["Value"];
    }

    // The service started under mono-service, as README's start command does, in a second process.
    [Fact]
    public void ServiceServesTheDatabaseManagerUntilItIsStopped()
    {
        string dir = Path.GetDirectoryName(typeof(ServiceTests).Assembly.Location);
        // Walks up from the assembly's folder to the first one holding install/Templates. TrimEnd
        // keeps a trailing slash from making GetDirectoryName return the same folder.
        while (!Directory.Exists(Path.Combine(dir, "install", "Templates")))
            dir = Path.GetDirectoryName(dir.TrimEnd('/'));
        string install = Path.Combine(dir, "install");
        // Set before the service is started, so the value is in place when its process comes up.
        Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", install);
        string work = Path.Combine(Path.GetTempPath(), "sv" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(work);
        string file = Path.Combine(work, "DEVICE1.XML");

        Assert.Null(Connect());
        // --no-daemon keeps mono-service in the foreground, so service.Id is the process the kill
        // below signals. The lock file goes in this run's own folder, and -d runs the service from
        // install/Bin.
        var service = Process.Start(new ProcessStartInfo("mono-service", "--no-daemon -l:\"" + Path.Combine(work, "service.lock") + "\" -d:\"" + Path.Combine(install, "Bin") + "\" ECTDbService.exe") { UseShellExecute = false });
        try
        {
            IRemoteDeviceManagementInterface db = null;
            // Up to 100 tries 200 ms apart, about 20 seconds, while the service comes up.
            for (int i = 0; i < 100 && (db = Connect()) == null; i++)
                Thread.Sleep(200);
            Assert.NotNull(db);

            var ds = new DataSet("Device");
            ds.Tables.Add("Channels").Columns.Add("Value", typeof(double));
            ds.Tables["Channels"].Rows.Add(1000.0);
            bool locked = false, enc = false, prot = false;
            Assert.True(db.Remotable_Write_DATABASE_MACRO(file, 1, ds, "", false, true, false, "", ref locked, ref enc, ref prot));
            ds.Tables["Channels"].Rows[0]["Value"] = 2500.0;
            Assert.True(db.Remotable_Write_DATABASE_MACRO(file, 1, ds, "", false, true, false, "", ref locked, ref enc, ref prot));
            // The dictionary is emptied between the writes and the read, so the 2500 read back
            // does not come from what the writes left in it.
            db.ClearDatasetDictionary();
            Assert.Equal(2500.0, Read(db, file));
        }
        finally
        {
            // SIGTERM makes mono-service run the service's OnStop.
            Process.Start("kill", "-TERM " + service.Id).WaitForExit();
            // Allows up to 10 seconds for the process to end after the signal.
            Assert.True(service.WaitForExit(10000));
        }
        Assert.Null(Connect());
    }
}
