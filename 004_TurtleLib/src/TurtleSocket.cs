/*
 * Runs a TCP client that queues outgoing bytes and buffers incoming ones, with two polling loops
 * that reschedule themselves to move data between those buffers and the socket. Connect connects
 * on a worker thread within Timeout and, on success, starts ReceiveLoop and SendLoop. Send only
 * appends to _sendBuffer, and Receive only takes from _receivedBuffer. Connect, close and receive
 * events and their status messages are raised in continuations on the synchronization context
 * captured at construction or in Connect. A failure or timeout closes the socket and reports every
 * message down the exception's InnerException chain.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;

namespace TurtleLib
{
    public class TurtleSocket
    {
        public event Action<string> SocketMessageRaised;
        public event Action SocketConnected;
        public event Action SocketClosed;
        public event Action SocketReceived;
        /// <summary>
        /// Time limit in milliseconds for connecting, for each socket receive and send, and for the
        /// synchroniser's reply wait. It is 5000 by default.
        /// </summary>
        public int Timeout
        {
            get;
            set;
        }
        protected void RaiseSocketMessageEvent(string msg)
        {
            if (SocketMessageRaised != null) SocketMessageRaised(msg);
        }

        List<Byte> _receivedBuffer;
        List<Byte> _sendBuffer;
        Socket _socket;
        /// <summary>
        /// Scheduler for the synchronization context of the creating thread. The constructor and
        /// Connect must run on a thread that has one, or FromCurrentSynchronizationContext throws.
        /// </summary>
        TaskScheduler _uiSyncContext;

        public TurtleSocket()
        {
            Timeout = 5 * 1000;
            _receivedBuffer = new List<Byte>();
            _sendBuffer = new List<Byte>();
            _uiSyncContext = TaskScheduler.FromCurrentSynchronizationContext();
        }
        ~TurtleSocket()
        {
            if (_socket != null) Close();
            _uiSyncContext = null;
        }

        /// <summary>
        /// Does nothing if already connected. Wait(Timeout) returns false when the inner connect
        /// has not finished in time, and the next continuation turns that into a TimeoutException.
        /// An exception thrown by Connect instead surfaces through prevTask.Result as an
        /// AggregateException, and its message and its inner messages are all reported. The last
        /// continuation runs off the UI context and starts both loops only after success.
        /// </summary>
        public void Connect(string host, int port)
        {
            if (_socket != null) return;
            _socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
            _socket.ReceiveTimeout = -1;
            _uiSyncContext = TaskScheduler.FromCurrentSynchronizationContext();
            Task.Factory.StartNew(()=>{ return (Task.Factory.StartNew(() => { _socket.Connect(host, port); }).Wait(Timeout)); })
                .ContinueWith(prevTask =>
                {
                    try
                    {
                        if (!prevTask.Result) throw new TimeoutException();
                        if (SocketConnected != null) SocketConnected();
                        RaiseSocketMessageEvent(host + ":" + port + "と接続しました．");
                        return true;
                    }
                    catch (Exception e)
                    {
                        Close();
                        for (; e != null; e = e.InnerException)
                        {
                            RaiseSocketMessageEvent(e.Message);
                        }
                        return false;
                    }
                },_uiSyncContext).ContinueWith(prevTask=>
                {
                    if (prevTask.Result)
                    {
                        ReceiveLoop();
                        SendLoop();
                    }
                });
        }
        /// <summary>
        /// The close itself runs on the thread pool, and Close(50) allows up to 50 seconds for
        /// queued data to go out. SocketClosed and the closing message fire only when this call
        /// found a socket, so calls made after the socket is gone raise nothing.
        /// </summary>
        public void Close()
        {
            Task.Factory.StartNew(() =>
            {
                if (_socket == null) return false;
                _socket.Close(50);
                _socket = null;
                return true;
            }).ContinueWith(prevTask =>
            {
                if (prevTask.Result)
                {
                    RaiseSocketMessageEvent("接続は閉じました．");
                    if (SocketClosed != null) SocketClosed();
                }
            }, _uiSyncContext);
        }

        /// <summary>
        /// Polls _socket.Available, sleeping 66 ms on a pool thread between empty polls. When bytes
        /// are waiting, it reads exactly that many, appends them under the lock, raises
        /// SocketReceived on the UI context and calls itself again. Clearing _socket ends the loop
        /// at the next pass.
        /// </summary>
        void ReceiveLoop()
        {
            if (_socket == null) return;
            int availableBytes = 0;
            // The catch covers _socket being cleared by Close after the null check above.
            try
            {
                availableBytes = _socket.Available;
            }
            catch (NullReferenceException)
            {
                return;
            }
            if (availableBytes == 0)
            {
                Task.Factory.StartNew(() => {
                    Thread.Sleep(66);
                    ReceiveLoop();
                });
            }
            else
            {
                byte[] bytes = new byte[availableBytes];
                Task.Factory.StartNew(() =>{ return Task.Factory.StartNew(() => { _socket.Receive(bytes); }).Wait(Timeout); })
                    .ContinueWith(prevTask =>
                    {
                        try
                        {
                            if (!prevTask.Result) throw new TimeoutException();
                            lock (_receivedBuffer)
                            {
                                for (int i = 0; i < availableBytes; ++i) _receivedBuffer.Add(bytes[i]);
                            }
                            if (_socket.Available == 0) Thread.Sleep(33);
                            if (SocketReceived != null) SocketReceived();
                            return true;
                        }
                        catch (Exception e)
                        {
                            Close();
                            for (; e != null; e = e.InnerException)
                            {
                                RaiseSocketMessageEvent(e.Message);
                            }
                            return false;
                        }
                }, _uiSyncContext).ContinueWith(prevTask =>
                    {
                        if (prevTask.Result) ReceiveLoop();
                    });
            }
        }
        /// <summary>
        /// Uses the same polling scheme as ReceiveLoop. Each pass takes a snapshot of all queued
        /// bytes and empties the queue under one lock, so bytes queued during the send go out in
        /// the next batch.
        /// </summary>
        void SendLoop()
        {
            if (_socket == null) return;
            if (_sendBuffer.Count == 0)
            {
                Task.Factory.StartNew(() =>
                {
                    Thread.Sleep(66);
                    SendLoop();
                });
            }
            else
            {
                Task.Factory.StartNew(() => 
                {
                    byte[] bytes;
                    lock (_sendBuffer)
                    {
                        bytes = _sendBuffer.ToArray();
                        _sendBuffer.Clear();
                    }
                    return Task.Factory.StartNew(() => _socket.Send(bytes)).Wait(Timeout); 
                })
                    .ContinueWith(prevTask =>
                    {
                        try
                        {
                            if (!prevTask.Result) throw new TimeoutException();
                            if (_sendBuffer.Count == 0) Thread.Sleep(33);
                            return true;
                        }
                        catch (Exception e)
                        {
                            Close();
                            for (; e != null; e = e.InnerException)
                            {
                                RaiseSocketMessageEvent(e.Message);
                            }
                            return false;
                        }
                    }, _uiSyncContext)
                    .ContinueWith(prevTask =>
                    {
                        if (prevTask.Result) SendLoop();
                    });
            }
        }
        /// <summary>
        /// Only queues bytes, which SendLoop writes later; nothing is queued while not connected.
        /// </summary>
        public void Send(byte[] ary)
        {
            if (_socket == null) return;
            lock (_sendBuffer)
            {
                foreach (var b in ary) _sendBuffer.Add(b);
            }
        }
        public void Send(string str)
        {
            Send(System.Text.Encoding.ASCII.GetBytes(str));
        }
        /// <summary>
        /// Removes up to bytesToRead bytes from the front of the received data and returns the
        /// count, replacing buffer with a new array of exactly that size. For example, with 3 bytes
        /// buffered and 256 requested it returns 3, and with none buffered it returns 0.
        /// </summary>
        public int Receive(out byte[] buffer, int bytesToRead)
        {
            bytesToRead = Math.Min(_receivedBuffer.Count, bytesToRead);
            buffer = new byte[bytesToRead];
            lock (_receivedBuffer)
            {
                for (int i = 0; i < bytesToRead; ++i) buffer[i] = _receivedBuffer[i]; 
                _receivedBuffer.RemoveRange(0, bytesToRead);
            }
            return bytesToRead;
        }
    }
}
