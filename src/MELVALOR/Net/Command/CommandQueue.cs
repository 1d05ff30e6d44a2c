/*
 * A first-in first-out queue of commands. Every operation takes a lock on the inner list, so
 * Count, Enqueue and Dequeue can be called from different threads.
 */
using System;
using System.Collections;

namespace MELVALOR.Net.Command
{
    internal class CommandQueue
    {
        private ArrayList _Queue;

        public int Count
        {
            get
            {
                lock ( _Queue )
                {
                    return _Queue.Count;
                }
            }
        }

        public CommandQueue ()
        {
            // The explicit locks below make the check-then-remove in Dequeue atomic, which the
            // synchronized wrapper alone does not.
            _Queue = ArrayList.Synchronized ( new ArrayList () );
        }

        public void Enqueue ( CommandBase MessageData )
        {
            lock ( _Queue )
            {
                _Queue.Add ( MessageData );
            }
        }

        public CommandBase Dequeue ()
        {
            lock ( _Queue )
            {
                // Dequeue throws instead of returning null when the queue is empty. Callers check
                // Count first.
                if ( _Queue.Count == 0 )
                {
                    throw new System.InvalidOperationException ();
                }
                CommandBase result = ( CommandBase ) _Queue [ 0 ];
                _Queue.RemoveAt ( 0 );
                return result;
            }
        }
    }
}
