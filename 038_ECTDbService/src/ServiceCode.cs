using System;
 
using System.Runtime.Remoting.Messaging;
 
using System.ServiceProcess;
using System.Threading.Tasks;

 
using System.Reflection;

using RemoteDeviceManagementStartStop;
using RemoteDeviceManagementInterface;

namespace ECTDbService
{
    public partial class ServiceCode : ServiceBase
    {

        enum SAFELYEND
        {
            NONE = 0,
            PERFORMING = 0x01,
            DONE = 0x02
        };


        RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass RemoteDatabaseManagementStartStopObj;

        RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface MyRemoteDeviceManagementInterface;
        private int SafelyEndStatus;

        public ServiceCode()
        { 

            InitializeComponent();
            // add the 0x100 flag to the commands accepted by the service
            FieldInfo info = typeof(ServiceBase).GetField("acceptedCommands", BindingFlags.NonPublic | BindingFlags.Instance);
            if (info != null)
            {
                int value = (int)info.GetValue(this);
                info.SetValue(this, value | 0x100);
            } 
        }



        protected override void OnStart(string[] args)
        {              
            Serilog.Log.Information("service is starting ..");
            try
            {
                Task.Run(() => ServiceMain());

            }
            catch (Exception err)
            { 
                Serilog.Log.Information("error: " + err.ToString());
                throw;           
            } 
             
            Serilog.Log.Information("service started");
            base.OnStart(args);            
        }

        // process additional start commands
        protected override void OnCustomCommand(int command)
        {
            const int ECT_SERVICE_START_COMMAND = 0x0F;

            if (command == ECT_SERVICE_START_COMMAND)
            {
                const int nMaxWait = 4000;

                // the OnStop operations below have the possibility of taking
                // longer than the default service control timeout (30 seconds)
                // if they do, the service control manager will displace a 
                // message asking for another 30 seconds of halting of service processing 
                // so we have to call the RequestAdditionalTime method to ask for 
                // a larger amount of time. If that time expires, the SCM will ask
                // for more (if when does, we ask for more again in the while loop below)


                TryRequestAdditionalTime(nMaxWait);

                // create a task to run the OnStop processsing
                Task t = Task.Factory.StartNew(() => EndServiceTask());
                
                // process the OnStop asynchronously until either the OnStop
                // task is Done or the the service is uninstalled - BUT we still need
                // the SCM to think we are processing the OnStop (button disabled
                // on the manager for that service) until we are finally finished
                // and stopped, so the SCM will display another 30 second notice,
                // but this time asking it asking to stop the service
                // so... we start a loop: the actual RequestAdditionalTime caller
                // occurs within the loop (so loop will repeat and call it again
                // should the task not finish within the time specified)
                while (!t.Wait(nMaxWait))
                {
                    if (SafelyEndStatus == (int)SAFELYEND.DONE)
                    {
                        // this could happen anywhere in the loop
                        break;
                    }
                    TryRequestAdditionalTime(nMaxWait);
                }

                return;


            }
            base.OnCustomCommand(command);
        }

        private void TryRequestAdditionalTime(int milliseconds)
        {
            try
            {
                RequestAdditionalTime(milliseconds);
            }
            catch (InvalidOperationException)
            {
                // only valid while the service is in a pending state
            }
        }

        protected override void OnStop()
        {
            EndSafely();
            Serilog.Log.Information("service stopped");
            base.OnStop();
        }

        private void EndSafely()
        {
            
            if (SafelyEndStatus == (int)SAFELYEND.NONE)
            {
                SafelyEndStatus = (int)SAFELYEND.PERFORMING;

                if (RemoteDatabaseManagementStartStopObj != null)
                {
                    // shutdown the server from handling any additional client requests
                    RemoteDatabaseManagementStartStopObj.EndRemoting();


                    // called to make sure any primed removable drives are
                    // safely removed before the service is stopped
                    RemoteDatabaseManagementStartStopObj.Dispose();
                }
                SafelyEndStatus = (int)SAFELYEND.DONE;
            }            
            
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        private void ServiceMain()
        {
            // mount an ipc mechansim for passing command and control over the remote channels into the service
            try
            {
                // registers the remoted interface            
                ECTDbCode.ECTDbRemotableDbManagerInit();

                // general startup (for access to 'EF' and 'Options')
                RemoteDatabaseManagementStartStopObj = new RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass();                

                // some needed interface initialization methods are here
                RemoteDatabaseManagementStartStopObj.InitRemoting(ref MyRemoteDeviceManagementInterface);

                Serilog.Log.Information("remote db management initialized"); 
      
            }           
            catch (Exception err)
            {
                Serilog.Log.Error(err.ToString());
                ExitCode = 1;
                Stop();
            }
        }

        private void EndServiceTask()
        {            
            EndSafely();
        }
    }
}
