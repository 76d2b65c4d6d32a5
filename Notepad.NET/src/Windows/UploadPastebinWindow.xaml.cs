using System.Collections.Specialized;
using System.Configuration;
using System.Net;
using System.Text;
using System.Windows;
using System.Windows.Controls;

namespace Notepad.NET.Windows
{
    /// <summary>
    /// Posts the document's text to Pastebin's paste API and shows the answer: the new paste's
    /// link, or the API's error. The API address and the developer key are the PastebinApiUrl and
    /// PastebinDevKey settings in App.config.
    /// </summary>
    public partial class UploadPastebinWindow : Window
    {
        RichTextBox rtb = null;

        public UploadPastebinWindow(RichTextBox _rtb)
        {
            InitializeComponent();

            rtb = _rtb;
        }

        private async void button1_Click(object sender, RoutedEventArgs e)
        {
            NameValueCollection fields = new NameValueCollection();
            fields["api_dev_key"] = ConfigurationManager.AppSettings["PastebinDevKey"];
            fields["api_option"] = "paste";
            fields["api_paste_code"] = rtb.GetText();

            button1.IsEnabled = false;
            textBox1.Text = "Uploading...";
            try
            {
                using (WebClient client = new WebClient())
                {
                    byte[] answer = await client.UploadValuesTaskAsync(ConfigurationManager.AppSettings["PastebinApiUrl"], fields);
                    textBox1.Text = Encoding.UTF8.GetString(answer);
                }
            }
            catch (WebException ex)
            {
                textBox1.Text = ex.Message;
            }
            button1.IsEnabled = true;
        }
    }
}
