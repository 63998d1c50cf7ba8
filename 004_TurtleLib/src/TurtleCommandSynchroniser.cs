/*
 * Sends one text command at a time over a TurtleSocket and pairs it with the reply, which the peer
 * ends with '>', by raising ResponseArrived with both strings. Send records the command, marks a
 * reply as pending, hooks TokeniseReceivedStream onto SocketReceived and starts a DispatcherTimer.
 * The handler gathers received bytes until a closing '>' arrives, then reports the reply, unhooks
 * itself and stops the timer. If no reply has come when the timer fires, the timer closes the
 * connection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Threading;

namespace TurtleLib
{
    public class TurtleCommandSynchroniser : TurtleSocket
    {
        public event Action<string, string> ResponseArrived;

        List<Byte> _receiveBuffer;
        bool _synchronising;
        string _lastCommandString;
        DispatcherTimer _timeoutTimer;

        public TurtleCommandSynchroniser():base()
        {
            _receiveBuffer = new List<Byte>();
        }

        /// <summary>
        /// Drains every byte the base socket has queued, so a reply split across several
        /// SocketReceived calls builds up here. A leading '&gt;' is taken as the prompt left over
        /// from an earlier exchange and is dropped.
        /// </summary>
        void TokeniseReceivedStream()
        {
            byte[] buffer = new byte[256];
            while (true)
            {
                int readbytes = Receive(out buffer, buffer.Length);
                if (readbytes == 0)
                {
                    break;
                }
                for (int i = 0; i < readbytes; ++i)
                {
                    _receiveBuffer.Add(buffer[i]);
                }
            }

            if (_receiveBuffer[0] == '>') _receiveBuffer.RemoveAt(0);

            int commandEnd = _receiveBuffer.FindIndex(b=>b=='>');

            // No '>' yet means the reply is not complete; the bytes stay buffered for the next
            // SocketReceived.
            if (commandEnd == -1) return;
            string response = System.Text.Encoding.ASCII.GetString(_receiveBuffer.ToArray()).TrimEnd('>', '\n', '\r');

            if (ResponseArrived != null) ResponseArrived(_lastCommandString,response);

            RaiseSocketMessageEvent("応答は\"" + response + "\"です．");
            _receiveBuffer.Clear();

            SocketReceived -= TokeniseReceivedStream;
            _synchronising = false;

            _timeoutTimer.Stop();
            _timeoutTimer = null;
        }
        /// <summary>
        /// Hides the base Send, so only calls made through this type wait for a reply, and any
        /// command sent while one is pending is dropped. The timer interval is Timeout converted to
        /// ticks: the default 5000 ms gives 5000 × 10000 = 50,000,000 ticks, which is five seconds.
        /// </summary>
        new public void Send(byte[] ary)
        {
            if (_synchronising) return; 
            _lastCommandString = System.Text.Encoding.ASCII.GetString(ary).TrimEnd('\n', '\r');
            RaiseSocketMessageEvent("コマンド\"" + _lastCommandString + "\"を送信しました．応答待機します．");
            _synchronising = true;
            SocketReceived += TokeniseReceivedStream;
            base.Send(ary);
            _timeoutTimer = new DispatcherTimer();
            _timeoutTimer.Interval = new TimeSpan(Timeout * TimeSpan.TicksPerMillisecond);
            _timeoutTimer.Tick += (obj, args) =>
            {
                if (_synchronising)
                {
                    RaiseSocketMessageEvent("タイムアウト時間内に応答がありませんでした．");
                    Close();
                }
                _timeoutTimer.Stop();
                _timeoutTimer = null;
            };
            _timeoutTimer.Start();
        }
        new public void Send(string str)
        {
            Send(System.Text.Encoding.ASCII.GetBytes(str));
        }
    }
}
