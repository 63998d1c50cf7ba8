/*
 * Drives VCForm through its named controls, against a LanUnitServer on a loopback port or a
 * hand-written peer served by ServeOnce. Every form action and every read of a control goes
 * through Ui.Run, which hands the step to one shared UI thread and blocks until it has run.
 * Network replies arrive asynchronously, so tests poll with WaitUntil rather than read once. Each
 * VCFormTests instance opens a fresh form and closes it, with any server it started, in Dispose.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using LanUnit;
using TurtleLib;
using Xunit;

// The tests open forms on one UI thread and share one display: they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace VCSAMPLE.Tests
{
    /// <summary>
    /// One UI thread for all tests, running Application.Run as the program does; the tests hand
    /// their steps to it. Mono's Windows Forms delivers posted work to the thread that first made
    /// a WindowsFormsSynchronizationContext, so the thread stays the same.
    /// </summary>
    static class Ui
    {
        static Control _control;

        /// <summary>
        /// Runs once, on first use of Ui, and blocks until the UI thread has built its control; the
        /// background flag lets the test process end while Application.Run still loops.
        /// </summary>
        static Ui()
        {
            var ready = new ManualResetEvent(false);
            Control control = null;
            var thread = new Thread(() =>
            {
                SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                control = new Control();
                // The handle must exist before ready is set, since Invoke on a control without a
                // handle throws.
                control.CreateControl();
                ready.Set();
                Application.Run();
            }) { IsBackground = true };
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            ready.WaitOne();
            _control = control;
        }

        /// <summary>
        /// Invoke blocks the caller until the step has run on the UI thread, returns its result as
        /// object, and rethrows any exception from the step here.
        /// </summary>
        public static T Run<T>(Func<T> step)
        {
            return (T)_control.Invoke(step);
        }

        public static void Run(Action step)
        {
            _control.Invoke(step);
        }

        /// <summary>
        /// Checks the condition on the UI thread until it holds or the time is up.
        /// </summary>
        public static bool WaitUntil(Func<bool> condition, int milliseconds = 5000)
        {
            var watch = Stopwatch.StartNew();
            // The condition runs on the UI thread, so it may read controls; time is checked only
            // after a failed check, so a condition that holds on the last try still counts.
            while (!Run(condition))
            {
                if (watch.ElapsedMilliseconds > milliseconds) return false;
                Thread.Sleep(10);
            }
            return true;
        }
    }

    public class VCFormTests : IDisposable
    {
        VCForm _form;
        LanUnitServer _unit;

        public VCFormTests()
        {
            Ui.Run(() =>
            {
                _form = new VCForm();
                _form.Show();
            });
        }

        public void Dispose()
        {
            Ui.Run(() => _form.Close());
            if (_unit != null) _unit.Stop();
        }

        string TextOf(string name)
        {
            // Controls[name] searches only direct children of the form and gives null when no Name
            // matches, so a misspelt name ends in a NullReferenceException.
            return Ui.Run(() => _form.Controls[name].Text);
        }

        void Type(string name, string text)
        {
            Ui.Run(() => _form.Controls[name].Text = text);
        }

        /// <summary>
        /// Clicks the buttons one after another in one step of the UI thread.
        /// </summary>
        void Click(params string[] names)
        {
            // The UI thread is busy for the whole step, so no posted socket callback can run
            // between these clicks; tests use this to click before a connection or reply arrives.
            Ui.Run(() =>
            {
                foreach (string name in names) ((Button)_form.Controls[name]).PerformClick();
            });
        }

        bool WaitForText(string name, string text)
        {
            return Ui.WaitUntil(() => _form.Controls[name].Text == text);
        }

        void Connect(int port, params string[] thenClick)
        {
            Type("tbHostName", "127.0.0.1");
            Type("tbPort", port.ToString());
            Click(new[] { "btnConnect" }.Concat(thenClick).ToArray());
        }

        void ConnectToUnit(string productCode)
        {
            // Port 0 lets the system pick a free port, which Port reports once Start has bound the
            // listener; the caption Close marks a finished connection.
            _unit = new LanUnitServer(0, productCode);
            _unit.Start();
            Connect(_unit.Port);
            Assert.True(WaitForText("btnConnect", "Close"));
        }

        /// <summary>
        /// Serves one connection on a free loopback port with the given peer, on its own thread.
        /// </summary>
        internal static int ServeOnce(Action<Socket> peer)
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            new Thread(() =>
            {
                // Only the first connection is accepted; stopping the listener right after refuses
                // any more.
                using (Socket socket = listener.AcceptSocket())
                {
                    listener.Stop();
                    // A peer waiting on Receive gets a SocketException after 5 s instead of
                    // blocking forever.
                    socket.ReceiveTimeout = 5000;
                    peer(socket);
                }
            }) { IsBackground = true }.Start();
            // The listener is already started, so a connect made before the thread reaches
            // AcceptSocket waits in the backlog.
            return ((IPEndPoint)listener.LocalEndpoint).Port;
        }

        internal static string ReadLine(Socket socket)
        {
            // Reads one byte at a time so nothing past the newline is consumed; the newline is
            // dropped, a carriage return would be kept, and Receive returning 0 ends the line.
            var line = new StringBuilder();
            var b = new byte[1];
            while (socket.Receive(b) == 1 && b[0] != '\n') line.Append((char)b[0]);
            return line.ToString();
        }

        static void Send(Socket socket, string text)
        {
            socket.Send(Encoding.ASCII.GetBytes(text));
        }

        [Fact]
        public void ConnectThenCloseTurnsTheCaption()
        {
            Assert.Equal("Connect", TextOf("btnConnect"));
            ConnectToUnit("0001");
            Click("btnConnect");
            Assert.True(WaitForText("btnConnect", "Connect"));
        }

        [Theory]
        [InlineData("0001", "0001: TLAN-INS8/8")]
        [InlineData("0007", "Error or Unknown Device")]
        public void ProductCodeShowsTheProductName(string productCode, string shown)
        {
            ConnectToUnit(productCode);
            Click("btnProductCode");
            Assert.True(WaitForText("labProductCode", shown), TextOf("labProductCode"));
        }

        [Fact]
        public void InfoShowsTheInfoLine()
        {
            ConnectToUnit("0002");
            Click("btnInfo");
            // The server's value starts at 0x00; the label shows the reply without its trailing
            // prompt.
            Assert.True(WaitForText("labInfo", "INFO pcode 0002 value 0x00"), TextOf("labInfo"));
        }

        [Fact]
        public void WriteThenReadShowsTheValue()
        {
            ConnectToUnit("0001");
            Type("tbWrite", "0x5A");
            Click("btnWrite");
            Assert.True(WaitForText("labWrite", "OK"), TextOf("labWrite"));
            Click("btnRead");
            Assert.True(WaitForText("labRead", "0x5A"), TextOf("labRead"));
        }

        [Fact]
        public void ClosingTheFormClosesTheConnection()
        {
            // Starts at -1 so that 0, which Receive returns when the form closes its end, means
            // closed.
            int received = -1;
            int port = ServeOnce(socket => received = socket.Receive(new byte[16]));
            Connect(port);
            Assert.True(WaitForText("btnConnect", "Close"));
            Ui.Run(() => _form.Close());
            Assert.True(Ui.WaitUntil(() => received == 0));
        }

        [Fact]
        public void PortThatDoesNotParseDoesNothing()
        {
            Type("tbPort", "port");
            Click("btnConnect");
            Assert.Equal("Connect", TextOf("btnConnect"));
        }

        [Fact]
        public void CommandsBeforeConnectedSendNothing()
        {
            _unit = new LanUnitServer(0, "0001");
            _unit.Start();
            // Product code is clicked in the same UI step as Connect, before the connection
            // exists; 500 ms after connecting, the label must still show its initial text.
            Connect(_unit.Port, "btnProductCode");
            Assert.True(WaitForText("btnConnect", "Close"));
            Thread.Sleep(500);
            Assert.Equal("...", TextOf("labProductCode"));
        }

        [Fact]
        public void FailedConnectLogsWhyAndReturnsToConnect()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            // Binding and then stopping a listener gives a loopback port with nothing listening,
            // so the form's connect is refused.
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Connect(port);
            Assert.True(WaitForText("btnConnect", "Connect"));
            Assert.Contains("refused", TextOf("tbSocketMessage"));
        }

        [Fact]
        public void ReplyInPiecesGoesToItsOwnCommand()
        {
            int port = ServeOnce(socket =>
            {
                Send(socket, ">");
                if (ReadLine(socket) != "pcode") return;
                // The code 0001 arrives as 00, then 01 with the prompt 150 ms later, so the form
                // must join the pieces before naming the product.
                Send(socket, "00");
                Thread.Sleep(150);
                Send(socket, "01\r\n>");
                if (ReadLine(socket) != "info") return;
                Send(socket, "INFO\r\n>");
            });
            Connect(port);
            Assert.True(WaitForText("btnConnect", "Close"));
            Click("btnProductCode");
            // Waits for any change first, so a wrong text, such as one from the first piece alone,
            // is reported by the exact check below.
            Assert.True(Ui.WaitUntil(() => _form.Controls["labProductCode"].Text != "..."));
            Assert.Equal("0001: TLAN-INS8/8", TextOf("labProductCode"));
            Click("btnInfo");
            Assert.True(WaitForText("labInfo", "INFO"), TextOf("labInfo"));
        }

        [Fact]
        public void SecondCommandWhileAwaitingAReplyIsDropped()
        {
            ConnectToUnit("0001");
            // Both clicks share one UI step, so Info is clicked while the product code reply is
            // still awaited.
            Click("btnProductCode", "btnInfo");
            Assert.True(WaitForText("labProductCode", "0001: TLAN-INS8/8"));
            Thread.Sleep(500);
            Assert.Equal("...", TextOf("labInfo"));
        }
    }

    public class TurtleSocketTests
    {
        [Fact]
        public void SendBeforeConnectIsDropped()
        {
            string firstLine = null;
            int port = VCFormTests.ServeOnce(socket => firstLine = VCFormTests.ReadLine(socket));
            bool connected = false;
            TurtleSocket turtle = Ui.Run(() =>
            {
                var socket = new TurtleSocket();
                socket.SocketConnected += () => connected = true;
                socket.Send("early\n");
                socket.Connect("127.0.0.1", port);
                return socket;
            });
            Assert.True(Ui.WaitUntil(() => connected));
            Ui.Run(() => turtle.Send("late\n"));
            Assert.True(Ui.WaitUntil(() => firstLine != null));
            // The first line the peer reads is late, so the send made before connecting never went
            // out.
            Assert.Equal("late", firstLine);
            Ui.Run(() => turtle.Close());
        }
    }
}
