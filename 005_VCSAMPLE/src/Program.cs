/*
 * Runs VCForm on the Windows Forms message loop of the STA main thread.
 */
using System;
using System.Windows.Forms;

namespace VCSAMPLE {
	static class Program {
		[STAThread]
		static void Main() {
			Application.Run(new VCForm());
		}
	}
}
