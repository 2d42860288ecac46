/*
 * Sets up a .NET Remoting server over a local IPC channel, then checks it by connecting back to it
 * as a client. Binary formatter providers are built, the IP injector provider is chained after the
 * server formatter, and the channel and a singleton service type are registered under the URI that
 * InitServer later requests. InitServer runs only when every registration step has finished
 * without throwing. Errors in either step are logged and swallowed, so the caller never sees an
 * exception and cannot tell whether setup worked.
 */
using System;
using System.Collections;
using System.Linq;
using RemoteDeviceManagementTypeLib;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Serialization.Formatters;


namespace ECTDbService
{
    static class ECTDbCode
    {
        
        public static void ECTDbRemotableDbManagerInit()
        {
            bool lbolInitOkay = false;
            try
            {
                BinaryServerFormatterSinkProvider oServerFromatterProvider = new BinaryServerFormatterSinkProvider();
                BinaryClientFormatterSinkProvider oClientFormatterProvider = new BinaryClientFormatterSinkProvider();
                IpInjectorSinkProvider oClientIpInjectorProvider = new IpInjectorSinkProvider();
                Hashtable p = new Hashtable();

                // Low restricts the binary formatter to the basic set of types it will deserialize
                // from incoming calls.
                oServerFromatterProvider.TypeFilterLevel = TypeFilterLevel.Low;
                p["portName"] = "TELLARODbServiceIPCPort";
                p["name"] = "TELLAROServiceBasedDatabaseServer";
                p["authorizedGroup"] = "Everyone";
                // Places the IP injector sink right after the server formatter in the inbound sink
                // chain.
                oServerFromatterProvider.Next = oClientIpInjectorProvider;
                IpcChannel IPCChannel = new IpcChannel(p, oClientFormatterProvider, oServerFromatterProvider);
                ChannelServices.RegisterChannel(IPCChannel, false);
                // Singleton mode means one shared instance serves every client call made on this
                // URI.
                RemotingConfiguration.RegisterWellKnownServiceType(typeof(RemoteDeviceManagementTypeLibClass), "TELLAROServiceBasedDatabaseServer", WellKnownObjectMode.Singleton);
                lbolInitOkay = true;

                // log information
                Serilog.Log.Information("registered channels:");
                foreach (IChannel oChannel in ChannelServices.RegisteredChannels)
                {
                    Serilog.Log.Information(string.Format("channel name='{0}'; priority='{1}'", oChannel.ChannelName, oChannel.ChannelPriority));
                }
            }
            catch (Exception err)
            {
                
                Serilog.Log.Information("error:" + err.Message);
                 
            }

            // Self-check only after registration, since connecting to an unregistered endpoint
            // would just fail.
            if (lbolInitOkay)
            {
                InitServer();
            }


        }

        private static void InitServer()
        {
            try
            {                
                // Obtain the server object from the remoting facility. Once the client calls this GetObject, a connection to the server (single call)
                // or server object will be made
                RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface MyRemoteDeviceManagementInterface = (RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)Activator.GetObject(typeof(RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface), "ipc://TELLARODbServiceIPCPort/TELLAROServiceBasedDatabaseServer");

                
                // Activator.GetObject builds a proxy without contacting the server, so the Version
                // call below is the first real round trip, and a failure there lands in the catch.
                if (MyRemoteDeviceManagementInterface == null)
                {
                    Serilog.Log.Information("unable to find the just started server");

                }
                else
                {
                    long serverVersion = MyRemoteDeviceManagementInterface.Version();
                    Serilog.Log.Information("server version:" + Convert.ToString(serverVersion));


                }

            }
            catch (System.Exception err)
            {
                Serilog.Log.Information("error:" + err.Message); 
  
            }


        }


        /// <summary>
        /// OneWay means callers do not wait for a reply or see exceptions; the body does nothing.
        /// </summary>
        [OneWay]
        public static void ReceiveLibCall(string message)
        { 
        
        
        }
    }
}
