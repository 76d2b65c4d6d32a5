// A stand-in for Pastebin's paste API, so that the editor's Upload to Pastebin runs without the
// internet. It is not Pastebin: it keeps the pastes in memory while it runs, and takes any key.
// Start: dotnet run --project stubs/PastebinStub -- PORT (it listens on 127.0.0.1 only).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using System.Web;

namespace PastebinStub
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string root = "http://127.0.0.1:" + args[0] + "/";
            Dictionary<string, string> pastes = new Dictionary<string, string>();
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add(root);
            listener.Start();
            Console.WriteLine("Pastebin stand-in: POST to " + root + "api/api_post.php");

            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                string path = context.Request.Url.AbsolutePath.TrimStart('/');
                string answer;
                if (context.Request.HttpMethod == "POST" && path == "api/api_post.php")
                {
                    // The same form fields as Pastebin's paste API; the answer is the new paste's
                    // link, or an error in Pastebin's words.
                    var fields = HttpUtility.ParseQueryString(new StreamReader(context.Request.InputStream).ReadToEnd());
                    if (fields["api_option"] != "paste")
                    {
                        answer = "Bad API request, invalid api_option";
                    }
                    else if (string.IsNullOrEmpty(fields["api_paste_code"]))
                    {
                        answer = "Bad API request, api_paste_code was empty";
                    }
                    else
                    {
                        string id = Guid.NewGuid().ToString("N").Substring(0, 8);
                        pastes[id] = fields["api_paste_code"];
                        answer = root + id;
                    }
                }
                else if (!pastes.TryGetValue(path, out answer))
                {
                    context.Response.StatusCode = 404;
                    answer = "Not Found";
                }

                byte[] bytes = Encoding.UTF8.GetBytes(answer);
                context.Response.ContentType = "text/plain; charset=utf-8";
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }
    }
}
