using System.Windows;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDT1.Remote
{
    /// <summary>
    /// The window of one plug-in; the DTM's holder takes it in as a child window.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Shows the window; its view model puts the plug-in's view in once it has loaded.
        /// </summary>
        public void ShowWindow(IUIPlugin plugin)
        {
            DataContext = new MainViewModel(this, plugin);
            Show();
        }
    }
}
