/*
 * Main window whose three buttons share one click handler, which opens a new window of the type
 * matching the clicked button.
 */
using System.Windows;
using VCSAMPLE;
using VBSAMPLE;
using CSSAMPLE;

namespace RootWindow {
    public partial class MainWindow : Window {
        public MainWindow() {
            this.InitializeComponent();
        }

        /// <summary>
        /// Each click shows a fresh window instance, and a sender matching no button is ignored.
        /// </summary>
        private void btnShowWindow_Click(object sender, RoutedEventArgs e) {
            if (sender == this.btnShowVCWindow) {
                new VCForm().Show();
            }
            else if (sender == this.btnShowVBWindow) {
                new VBWindow().Show();
            }
            else if (sender == this.btnShowCSWindow) {
                new CSWindow().Show();
            }
        }
    }
}
