using System.Windows;

namespace Notepad.NET
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// The arguments given at start; MainWindow opens the first one as a file once it has
        /// loaded.
        /// </summary>
        public static string[] CommandlineArgs;

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            CommandlineArgs = e.Args;
            new MainWindow().Show();
        }
    }
}
