using System.Collections;
using System.Collections.Generic;

using System.Linq;
using System.Runtime.Remoting.Channels;

namespace ECTDbService
{
    class IpInjectorSinkProvider : IServerChannelSinkProvider
    {
        private IServerChannelSinkProvider _nextProvider = null;


        public IpInjectorSinkProvider()
        {
        }

        public IpInjectorSinkProvider(IDictionary properties,
          ICollection ByValproviderdata)
        {

        }

        public IServerChannelSink CreateSink(IChannelReceiver channel)
        {
            IServerChannelSink next = null;
            next = _nextProvider.CreateSink(channel);
            return new IpInjectorSink(next);
        }

        public IServerChannelSinkProvider Next
        {
            get { return (_nextProvider); }
            set { _nextProvider = value; }
        }

        // Called only when returning a ChannelData object from
        // a formatter (such as sink provider) that sits above the
        // transport sink provider in the provider chain.
        public void GetChannelData(IChannelDataStore channelData)
        {
        }
    }
}
