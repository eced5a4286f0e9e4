// Stand-in for the vendor's crash-report server, which can't be had here: it takes the reports
// that ExceptionReporter posts, on any path, saves each one's "report" field to a numbered file
// and answers "Report N received.".
// Usage: ReportServer.exe PORT FOLDER. A run points the vendor's address at it with
// http_proxy=http://127.0.0.1:PORT.
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Web;

namespace ReportServer
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            int port = int.Parse(args[0]);
            string folder = args[1];
            Directory.CreateDirectory(folder);
            HttpListener listener = new HttpListener();
            // "+" takes requests for any host name, so proxied requests for the vendor's host
            // arrive here too.
            listener.Prefixes.Add("http://+:" + port + "/");
            listener.Start();
            Console.WriteLine("Listening on port {0}, saving reports to {1}", port, folder);
            int count = 0;
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                string answer = "Only POST is served.";
                if (context.Request.HttpMethod == "POST")
                {
                    string body;
                    using (StreamReader reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    {
                        body = reader.ReadToEnd();
                    }
                    count++;
                    string path = Path.Combine(folder, "report" + count + ".xml");
                    File.WriteAllText(path, HttpUtility.ParseQueryString(body)["report"] ?? "");
                    answer = "Report " + count + " received.";
                    Console.WriteLine("{0} {1}: saved {2}", context.Request.HttpMethod, context.Request.Url, path);
                }
                byte[] bytes = Encoding.UTF8.GetBytes(answer);
                context.Response.ContentType = "text/plain; charset=utf-8";
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }
    }
}
