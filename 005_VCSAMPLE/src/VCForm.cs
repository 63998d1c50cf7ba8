/*
 * Drives a device over a socket through a TurtleCommandSynchroniser. The Connect button creates
 * one, wires its events and connects, and the command buttons send newline-terminated text
 * commands. The Connect button's caption doubles as the connection state: it changes to
 * Connecting... on click, to Close when the connected event fires, and back to Connect on the
 * closed event. Each response arrives with the command that caused it and is routed to a label by
 * that command's prefix.
 */
using System;
using System.Windows.Forms;
using TurtleLib;

namespace VCSAMPLE {
	public partial class VCForm : Form {

		/// <summary>
		/// Null until Connect is clicked with a valid port, and null again after Close or form
		/// closing; each connection gets a new instance.
		/// </summary>
		TurtleCommandSynchroniser _tcs;



		public VCForm() {
			InitializeComponent();
		}



		void btnConnect_Click(object sender, EventArgs e) {
			if (btnConnect.Text == "Connect") {
				int port;
				// A non-numeric port leaves everything unchanged and shows no message.
				if (!int.TryParse(tbPort.Text, out port)) return;

				_tcs = new TurtleCommandSynchroniser();
				_tcs.SocketMessageRaised += tsock_SocketMessageRaised;
				_tcs.SocketConnected += tsock_SocketConnected;
				_tcs.SocketClosed += tsock_SocketClosed;
				_tcs.ResponseArrived += tsc_ResponseArrived;
				_tcs.Connect(tbHostName.Text, port);
				btnConnect.Text = "Connecting...";

			} else if (btnConnect.Text == "Close" || btnConnect.Text == "Connecting...") {
				if (_tcs != null) {
					_tcs.Close();
					_tcs = null;
				}
			}
		}



		void btnProductCode_Click(object sender, EventArgs e) {
			// Commands go out only after the connected event has set the caption to Close.
			if (btnConnect.Text != "Close") return;

			if (_tcs != null) _tcs.Send("pcode\n");
		}



		void btnInfo_Click(object sender, EventArgs e) {
			if (btnConnect.Text != "Close") return;

			if (_tcs != null) _tcs.Send("info\n");
		}



		void btnRead_Click(object sender, EventArgs e) {
			if (btnConnect.Text != "Close") return;

			if (_tcs != null) _tcs.Send("read\n");
		}



		void btnWrite_Click(object sender, EventArgs e) {
			if (btnConnect.Text != "Close") return;

			if (_tcs != null) _tcs.Send("write " + tbWrite.Text + "\n");
		}



		void VCForm_FormClosing(object sender, FormClosingEventArgs e) {
			if (_tcs != null) {
				_tcs.Close();
				_tcs = null;
			}
		}



		#region ソケット用
		void tsock_SocketConnected() {
			btnConnect.Text = "Close";
		}



		void tsock_SocketClosed() {
			btnConnect.Text = "Connect";
		}



		void tsock_SocketMessageRaised(string message) {
			SocketMessage_Add(message);
		}
		#endregion



		void SocketMessage_Add(string message) {
			// Prepends, so the newest message appears on top.
			tbSocketMessage.Text = message + Environment.NewLine + tbSocketMessage.Text;
		}



		void tsc_ResponseArrived(string cmd, string res) {
			// Only the first matching prefix is handled; a command matching none is ignored.
			if (cmd.StartsWith("pcode")) {
				if (res.StartsWith("0001")) labProductCode.Text = "0001: TLAN-INS8/8";
				else if (res.StartsWith("0002")) labProductCode.Text = "0002: TLAN-INS16I";
				else if (res.StartsWith("0003")) labProductCode.Text = "0003: TLAN-INS16O";
				else if (res.StartsWith("0004")) labProductCode.Text = "0004: TLAN-08VMA";
				else if (res.StartsWith("0005")) labProductCode.Text = "0005: TLAN-08VMD";
				else if (res.StartsWith("0006")) labProductCode.Text = "0006: TLAN-RL";
				else labProductCode.Text = "Error or Unknown Device";
				return;
			}

			if (cmd.StartsWith("info")) {
				labInfo.Text = res;
				return;
			}

			if (cmd.StartsWith("read")) {
				labRead.Text = res;
				return;
			}

			if (cmd.StartsWith("write")) {
				labWrite.Text = res;
				return;
			}
		}
	}
}
