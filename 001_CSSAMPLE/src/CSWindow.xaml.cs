/*
 * A WPF window drives a connection through a TurtleCommandSynchroniser and shows the device's
 * replies. The connect button's caption doubles as the connection state: "Connect" creates and
 * wires a new synchroniser, while "Connecting..." or "Close" closes it. The socket events set the
 * caption back. Command buttons send newline-terminated text only while the caption reads "Close".
 * Each reply comes back with its command, so the response handler can choose which label to fill.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using TurtleLib;

namespace CSSAMPLE
{
    public partial class CSWindow : Window
    {

        /// <summary>
        /// Null until Connect is pressed, and null again after a close from the button or from the
        /// window unloading; every sender checks it before use.
        /// </summary>
        private TurtleCommandSynchroniser _tcs;

        public CSWindow()
        {
            InitializeComponent();
        }


        private void btnConnect_Click(object sender, RoutedEventArgs e)
        {
            int port;
            // The caption is read as the state, so these strings must match exactly the ones set
            // in this method and in the socket handlers.
            if (btnConnect.Content as string == "Connect")
            {
                // A port that is not an integer leaves the window unchanged and shows no message.
                if (!int.TryParse(tbPort.Text, out port)) return;

                // A fresh synchroniser is made for each connection attempt, and all handlers are
                // attached before Connect so that events raised during the attempt reach them.
                _tcs = new TurtleCommandSynchroniser();
                _tcs.SocketMessageRaised += tsock_SocketMessageRaised;
                _tcs.SocketConnected += tsock_SocketConnected;
                _tcs.SocketClosed += tsock_SocketClosed;
                _tcs.ResponseArrived += tsc_ResponseArrived;

                _tcs.Connect(tbHostName.Text, port);

                btnConnect.Content = "Connecting...";
            }
            else if (btnConnect.Content as string == "Close" 
                || btnConnect.Content as string == "Connecting...")
            {
                if (_tcs != null)
                {
                    // Closing here does not reset the caption; that is left to the SocketClosed
                    // event.
                    _tcs.Close();
                    _tcs = null;
                }
            }
        }


        private void btnProductCode_Click(object sender, RoutedEventArgs e)
        {
            // This caption check is what keeps commands from being sent before the connection
            // reports itself open.
            if (btnConnect.Content as string != "Close") return;

            if (_tcs != null) _tcs.Send("pcode\n");
        }

        private void btnInfo_Click(object sender, RoutedEventArgs e)
        {
            if (btnConnect.Content as string != "Close") return;

            if (_tcs != null) _tcs.Send("info\n");
        }

        private void btnRead_Click(object sender, RoutedEventArgs e)
        {
            if (btnConnect.Content as string != "Close") return;

            if (_tcs != null) _tcs.Send("read\n");
        }

        private void btnWrite_Click(object sender, RoutedEventArgs e)
        {
            if (btnConnect.Content as string != "Close") return;

            // The text is sent as typed with no checking, so typing 5 sends "write 5\n".
            if (_tcs != null) _tcs.Send("write " + tbWrite.Text + "\n");
        }


        private void Window_Unloaded(object sender, RoutedEventArgs e)
        {
            if (_tcs != null)
            {
                _tcs.Close();
                _tcs = null;
            }
        }

        private void tsock_SocketConnected()
        {
            btnConnect.Content = "Close";
        }

        private void tsock_SocketClosed()
        {
            btnConnect.Content = "Connect";
        }

        private void tsock_SocketMessageRaised(string message)
        {
            SocketMessage_Add(message);
        }

        private void SocketMessage_Add(string message)
        {
            // The newest message goes on top, so after "a" and then "b" the box shows "b" above
            // "a".
            tbSocketMessage.Text = message + Environment.NewLine + tbSocketMessage.Text;
        }


        /// <summary>
        /// The reply is routed by the prefix of the command that caused it. The write command
        /// carries its value, which is why StartsWith is used rather than an exact match.
        /// </summary>
        private void tsc_ResponseArrived(string cmd, string res)
        {
            if (cmd.StartsWith("pcode"))
            {
                // Only the leading four characters of the reply are compared, and any other reply,
                // including an error, shows the fallback text.
                if (res.StartsWith("0001"))
                    labProductCode.Content = "0001: TLAN-INS8/8";
                else if (res.StartsWith("0002"))
                    labProductCode.Content = "0002: TLAN-INS16I";
                else if (res.StartsWith("0003"))
                    labProductCode.Content = "0003: TLAN-INS16O";
                else if (res.StartsWith("0004"))
                    labProductCode.Content = "0004: TLAN-08VMA";
                else if (res.StartsWith("0005"))
                    labProductCode.Content = "0005: TLAN-08VMD";
                else if (res.StartsWith("0006"))
                    labProductCode.Content = "0006: TLAN-RL";
                else
                    labProductCode.Content = "Error or Unknown Device";
            }
            else if (cmd.StartsWith("info"))
            {
                // Info, read and write replies are shown verbatim in their labels.
                labInfo.Content = res;
            }
            else if (cmd.StartsWith("read"))
            {
                labRead.Content = res;
            }
            else if (cmd.StartsWith("write"))
            {
                labWrite.Content = res;
            }
        }


    }

}
