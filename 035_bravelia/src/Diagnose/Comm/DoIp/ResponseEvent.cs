/*
 * Lets one thread wait for the reply to a request while another thread delivers it. Restart stores
 * the request, clears the previous response and resets the event. OnReceived records a state and a
 * frame, and wakes the waiter only for Ok or Nack. Any other state is stored without ending the
 * wait.
 */
using System;
using System.Net.Sockets;
using System.Threading;
using bravelia.ASAP2;
using bravelia.Helpers;

#pragma warning disable 1591 

namespace bravelia.Diagnose.Comm.DoIp
{
    #region "DoIp"

    public abstract partial class DoIPBase
    {
        public sealed class ResponseEvent : IDisposable
        {
            /// <summary>
            /// Manual reset: once set, the event stays signalled until Restart resets it, so a late
            /// WaitOne returns at once.
            /// </summary>
            public readonly ManualResetEvent Ev;
            private BaseFrame mRequest;
            private BaseFrame mResponse;
            public ResponseState State;

            #region "Properties"

            public BaseFrame Request
            {
                get { return mRequest; }
                private set { mRequest = value; }
            }

            public BaseFrame Response
            {
                get { return mResponse; }
                private set { mResponse = value; }
            }

            #endregion

            #region "Other"

            public ResponseEvent()
            {
                Ev = new ManualResetEvent(false);
            }

            public void Restart(BaseFrame request)
            {
                Request = request;
                Response = null;
                Ev.Reset();
            }

            public void OnReceived(ResponseState state, BaseFrame frame)
            {
                State = state;
                Response = frame;
                if (state == ResponseState.Nack || state == ResponseState.Ok)
                    Ev.Set();
            }

            public void Dispose()
            {
                Ev.Dispose();
            }

            #endregion
        }
    }

    #endregion
}

#pragma warning restore 1591
