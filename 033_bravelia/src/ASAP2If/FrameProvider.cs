using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using bravelia.Comm;

namespace bravelia.ASAP2If
{
    /// <summary>
    /// abstract base class, which provides frames to the ASAP2 client his events.
    /// </summary>
    public abstract class FrameProvider<T, V> : IDisposable
        where T : Frame
        where V : EventArgs
    {
        private static          int                               mNextID = 0;            // next available instance ID
        protected internal      readonly   AutoResetEvent         mNotifyEvent;             // notify event for the clients
        /// <summary>
        /// Set only after both tasks have been started, and cleared only after both have finished.
        /// </summary>
        protected internal      volatile   bool                   mIsActivated;           // true - if provider is active
        protected internal      readonly   ManualResetEvent       mCancelEvent;    // event handle to try to cancel the communication
        protected internal      readonly   MediaType              mType;                   
        private                 Task                              mNotifyTask;            // thread, which notifies the clients
        private                 Task                              mRxTask;
        protected internal      readonly   List<T>                mNotifyFramesList;      // notification frame queue
        protected internal      readonly   Dictionary<uint, List<EventHandler<V>>> mNotifyHandlerDict;     // event handler dict
        protected internal      long                              mLastBusloadQuery;      // timestamp of last bus load query 
        protected internal      long                              mBitsTransferred;       // stored bits during the last busload measured period
        protected internal      long                              mMsgTransferred;        // stored number of messages during the last busload measured period
        protected               readonly   AutoResetEvent         mRxEvent;        // event is raised when a frame is received 
        private                 readonly   int                    mInstanceID;

        protected internal FrameProvider(MediaType type)
        {
            mNotifyEvent = new AutoResetEvent(false);
            mCancelEvent = new ManualResetEvent(false);
            mNotifyFramesList = new List<T>();
            mNotifyHandlerDict = new Dictionary<uint, List<EventHandler<V>>>();
            // -1 means no bus load query has been made yet.
            mLastBusloadQuery = -1;
            mRxEvent = new AutoResetEvent(false);
            mType = type;
            // The first instance gets 1. The counter is static per closed generic type, so
            // providers with a different T or V count separately and can hold the same ID.
            mInstanceID = ++mNextID;
        }

        /// <summary>
        /// returns unique bus identifier of this instance
        /// </summary>
        public int UniqueBusID => mInstanceID;

        /// <summary>
        /// returns number of registered clients (event handlers) 
        /// </summary>
        public int ClientCount
        {
            // Counts distinct handlers: a handler registered for several IDs, or registered more
            // than once, counts once.
            get
            {
                var handlerList = new HashSet<EventHandler<V>>();
                // Both locks are always taken in this order, as in every nested lock here; keep
                // that order to avoid a deadlock.
                lock (mNotifyFramesList)
                {
                    lock (mNotifyHandlerDict)
                    {
                        var handlerListDict = mNotifyHandlerDict.Values;
                        foreach (var l in handlerListDict)
                        {
                            foreach (var h in l)
                            {
                                handlerList.Add(h);
                            }
                        }
                    }
                }                
                return handlerList.Count;
            }
        }

        /// <summary>
        /// starts the threads for communication
        /// </summary>
        protected void Start()
        {
            // Calling Start while already active does nothing.
            if (mIsActivated) return;
            lock (this)
            {
                mLastBusloadQuery = -1;
                mBitsTransferred = mMsgTransferred = 0;
                lock (mNotifyFramesList)
                {
                    // clear old stored frames
                    mNotifyFramesList.Clear();
                }
                // Must come before the tasks start, otherwise they would see the cancel set by the
                // previous Stop and exit at once.
                mCancelEvent.Reset();
                // Stop waits for both tasks, so NotifyThread and ReceiveThread must return once
                // mCancelEvent is set.
                mNotifyTask = Task.Factory.StartNew(() => NotifyThread());
                mRxTask = Task.Factory.StartNew(() => ReceiveThread());                
                mIsActivated = true;
            }
        }

        /// <summary>
        /// stops the threads, which communicate with the bus 
        /// </summary>
        protected void Stop()
        {
            if (!mIsActivated) return;
            // The cancel event must be set before waiting, or the waits below never return. If a
            // task faulted, Wait throws AggregateException and the rest of Stop does not run.
            mCancelEvent.Set();
            mNotifyTask?.Wait();
            mNotifyTask?.Dispose();
            mNotifyTask = null;
            mRxTask?.Wait();
            mRxTask?.Dispose();
            mRxTask = null;
            mIsActivated = false;
            lock (mNotifyFramesList)
            {
                // Frames still queued at stop are dropped, not delivered.
                mNotifyFramesList.Clear();
            }
        }

        /// <summary>
        /// call this function to get notified about all available frame events
        /// </summary>
        /// <param name="handler">the callback function which gets called</param>
        public void RegisterClient(EventHandler<V> handler)
        {
            // UInt32.MaxValue is the dictionary key for handlers registered without a frame ID.
            RegisterClient(UInt32.MaxValue, handler);
        }

        /// <summary>
        /// call this function to get notified about specific frame events
        /// </summary>
        /// <param name="Id">specify the frame identifier</param>
        /// <param name="handler">the callback function which gets called</param>
        public void RegisterClient(uint Id, EventHandler<V> handler)
        {
            lock (mNotifyFramesList)
            {
                lock (mNotifyHandlerDict)
                {
                    // add notification handler to list
                    if (!mNotifyHandlerDict.TryGetValue(Id, out var l))
                    {
                        mNotifyHandlerDict[Id] = l = new List<EventHandler<V>>();
                    }
                    // No duplicate check: the same handler registered twice for one ID is stored
                    // twice, and UnregisterClient removes all copies.
                    l.Add(handler);
                }
            }
        }

        /// <summary>
        /// call this function to get notified about a range of frame events
        /// </summary>
        /// <param name="Ids">specify a list of frame identifiers</param>
        /// <param name="handler">the callback function which gets called</param>
        public void RegisterClient(IEnumerable<uint> Ids, EventHandler<V> handler)
        {
            // An empty sequence registers nothing.
            foreach (var id in Ids)
                RegisterClient(id, handler);
        }

        /// <summary>
        /// unregister your callback to not get notified anymore
        /// </summary>
        /// <param name="handler">the callback function to be removed</param>
        public void UnregisterClient(EventHandler<V> handler)
        {
            lock (mNotifyFramesList)
            {
                lock (mNotifyHandlerDict)
                {
                    // Removes the handler under every key, including the UInt32.MaxValue key used
                    // for all frames.
                    foreach (var kvp in mNotifyHandlerDict.ToList())    // use temporary copy to avoid exception because "Collection was modified; enumeration operation may not execute"
                    {
                        var handlerList = kvp.Value;
                        for (int k = handlerList.Count - 1; k >= 0; k--)
                        {
                            if (handlerList[k] == handler)
                                handlerList.RemoveAt(k);
                        }
                        if (handlerList.Count == 0)
                        {
                            // remove dictionary entry, if no callback is left in list
                            mNotifyHandlerDict.Remove(kvp.Key);
                        }
                    }
                }
            }
        }

        public abstract void Close();

        /// <summary>
        /// Stop comes first so both tasks have ended before Close runs; the events are disposed
        /// last because the tasks wait on them.
        /// </summary>
        public virtual void Dispose()
        {
            Stop();
            Close();
            mNotifyEvent.Dispose();
            mCancelEvent.Dispose();            
            mRxEvent.Dispose();
            GC.SuppressFinalize(this);
        }

        protected internal abstract void NotifyThread();
        protected internal abstract void ReceiveThread();
        public abstract int OnReceive(out T frame);
    }
}
