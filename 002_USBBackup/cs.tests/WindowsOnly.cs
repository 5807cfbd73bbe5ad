// Test-only stand-ins for the WPF types that Program.Main names, so its argument handling compiles
// and runs on Linux. The tests never reach the window.
namespace System.Windows
{
    internal sealed class Application { public int Run(UsbBackup.MainWindow window) => throw new PlatformNotSupportedException(); }
    internal static class MessageBox { public static void Show(string text, string caption, MessageBoxButton button = 0, MessageBoxImage image = 0) => throw new PlatformNotSupportedException(); }
    internal enum MessageBoxButton { OK }
    internal enum MessageBoxImage { None, Warning = 48 }
}

namespace UsbBackup
{
    internal sealed class MainWindow { internal MainWindow(Settings? settings, string mode) { } }
}
