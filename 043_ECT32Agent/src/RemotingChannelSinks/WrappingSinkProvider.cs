/*
 * Sits in a server remoting channel's sink provider chain and wraps each sink the next provider
 * builds in a ChannelSinkWrapper.
 */
using System.Runtime.CompilerServices;

namespace RemotingChannelSinks
{
	internal class WrappingSinkProvider : System.Runtime.Remoting.Channels.IServerChannelSinkProvider
	{
		private System.Runtime.Remoting.Channels.IServerChannelSinkProvider nextProvider;
		public WrappingSinkProvider()
		{
		}
		
		public System.Runtime.Remoting.Channels.IServerChannelSink CreateSink(System.Runtime.Remoting.Channels.IChannelReceiver e)
		{
			// Creation is delegated to the next provider, so Next must be set before the channel
			// builds sinks; a null Next throws here.
			return new ChannelSinkWrapper(nextProvider.CreateSink(e));
		}
		
		public System.Runtime.Remoting.Channels.IServerChannelSinkProvider Next
		{
			get
			{
				return nextProvider;
			}
			
			set
			{
				nextProvider = value;
			}
			
		}
		
		/// <summary>
		/// Adds nothing to the channel data.
		/// </summary>
		public void GetChannelData(System.Runtime.Remoting.Channels.IChannelDataStore e)
		{
		}
	}
}
