/*
 * A first-in first-out queue of send and receive message records. CommandBase adds one EventData
 * per message, tagged Send or Receive, and the queue is synchronized so producers and a reader may
 * run on different threads.
 */
using System;
using System.Collections;
namespace MELVALOR.Net.Command
{
    internal class
    EventSyncQueue
    {
        private Queue _EventSyncQueue = System.Collections.Queue.Synchronized ( new Queue () );
        public int Count
        {
            get
            {
                // The lock keeps Count consistent with a Dequeue that runs at the same time on the
                // same queue object.
                lock ( _EventSyncQueue )
                {
                    return _EventSyncQueue.Count;
                }
            }
        }
        public void Enqueue ( EventData EventData )
        {
            this._EventSyncQueue.Enqueue ( EventData );
        }
        public EventData Dequeue ()
        {
            // Queue.Dequeue throws InvalidOperationException when the queue is empty, so callers
            // check Count first.
            return ( EventData ) this._EventSyncQueue.Dequeue ();
        }
        public class
        EventData
        {
            public enum Types { Send , Receive }
            public readonly EventData.Types Type;
            public readonly MessageArgs e;
            public EventData ( EventData.Types Type , MessageArgs e )
            {
                this.Type = Type;
                this.e = e;
            }
        }
    }
}
