using System.Windows;

namespace RootWindow {
    public partial class App : Application {
    }
}
