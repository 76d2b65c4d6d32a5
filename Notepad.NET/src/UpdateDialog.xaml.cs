/*
 * Shows the download of an available ClickOnce update: the constructor fills the labels from the
 * update check, Loaded hooks progress and completion handlers on the current deployment and starts
 * UpdateAsync, and Closing cancels every close until completion sets update_finished.
 */
using System;
using System.Deployment.Application;
using System.Windows;
using System.Windows.Controls;

namespace Notepad.NET
{
    /// <summary>
    /// Interaction logic for UpdateDialog.xaml
    /// </summary>
    public partial class UpdateDialog : Window
    {
        /// <summary>
        /// Set only on completion; until then the Closing handler keeps the dialog open.
        /// </summary>
        bool update_finished = false;

        public UpdateDialog(ref System.Deployment.Application.CheckForUpdateCompletedEventArgs args)
        {
            InitializeComponent();

            this.ResizeMode = ResizeMode.NoResize;
            this.WindowStyle = WindowStyle.SingleBorderWindow;

            this.Loaded += UpdateDialog_Loaded;
            this.Closing += UpdateDialog_Closing;

            // Bytes to megabytes rounded to two places: 3,670,016 bytes shows "3.5 mbs".
            label2.Content = Math.Round(args.UpdateSizeBytes / 1024d / 1024d, 2) + " mbs";

            label1.Content = "Downloading version " + args.AvailableVersion.ToString() + "...";
        }

        private void UpdateDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (update_finished) return;

            e.Cancel = true;
        }

        private void UpdateDialog_Loaded(object sender, RoutedEventArgs e)
        {
            System.Deployment.Application.ApplicationDeployment appd =
               System.Deployment.Application.ApplicationDeployment.CurrentDeployment;

            // The bar's maximum and value are in bytes, updated on each progress report.
            appd.UpdateProgressChanged += (object sender3, DeploymentProgressChangedEventArgs e3) =>
            {
                progressBar1.Maximum = e3.BytesTotal;
                progressBar1.Value = e3.BytesCompleted;

                label2.Content = Math.Round(e3.BytesCompleted / 1024d / 1024d, 2) + "/" +
                                 Math.Round(e3.BytesTotal / 1024d / 1024d, 2) + " mbs";

                label3.Content = e3.ProgressPercentage + "%";
            };

            // The flag is set before Close, also when the update failed, so the Closing handler
            // lets the dialog close.
            appd.UpdateCompleted += (object sender4, System.ComponentModel.AsyncCompletedEventArgs e4) =>
            {
                update_finished = true;
                if (e4.Error != null)
                {
                    MessageBox.Show("The update failed: " + e4.Error.Message);
                }
                this.Close();
            };

            appd.UpdateAsync();
        }
    }
}
