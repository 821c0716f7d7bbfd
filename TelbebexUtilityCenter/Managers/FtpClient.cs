using System;
using System.Collections.Generic;
using System.IO;
using System.Net;

namespace TelbebexUtilityCenter.Managers
{
    /// <summary>
    /// An FTP session of a server: log in, go to a folder, list, download, upload and delete its
    /// files. Each command is a request of its own (FtpWebRequest) to the current folder.
    /// </summary>
    public class FtpClient
    {
        private readonly string host;
        private readonly int port;
        private readonly NetworkCredential credential;
        private readonly int timeout;
        private string folder = "/";

        /// <summary>Transfers files as binary rather than as text.</summary>
        public bool BinaryMode { get; set; }

        /// <param name="timeout">Seconds each command may take.</param>
        public FtpClient(string host, string user, string password, int timeout, int port)
        {
            this.host = host;
            this.port = port;
            this.timeout = timeout * 1000;
            credential = new NetworkCredential(user, password);
        }

        private FtpWebRequest Request(string method, string name)
        {
            var request = (FtpWebRequest)WebRequest.Create(new UriBuilder("ftp", host, port, folder.TrimEnd('/') + "/" + name).Uri);
            request.Method = method;
            request.Credentials = credential;
            request.UseBinary = BinaryMode;
            request.UsePassive = true;
            request.KeepAlive = false;
            request.Timeout = timeout;
            return request;
        }

        private static void Run(FtpWebRequest request)
        {
            using (request.GetResponse()) { }
        }

        /// <summary>Logs in at the user's home folder; throws when the server refuses.</summary>
        public void Login()
        {
            folder = "/";
            Run(Request(WebRequestMethods.Ftp.PrintWorkingDirectory, ""));
        }

        /// <summary>Ends the session: the next one starts at the home folder.</summary>
        public void Close()
        {
            folder = "/";
        }

        /// <summary>Goes to a folder, from the root when it starts with '/'; throws when there is none.</summary>
        public void ChangeDir(string path)
        {
            string previous = folder;
            folder = path.StartsWith("/") ? path : folder.TrimEnd('/') + "/" + path;
            try
            {
                Run(Request(WebRequestMethods.Ftp.ListDirectory, ""));
            }
            catch
            {
                folder = previous;
                throw;
            }
        }

        /// <summary>The names in the current folder.</summary>
        public string[] GetFileList()
        {
            var names = new List<string>();
            using (var response = Request(WebRequestMethods.Ftp.ListDirectory, "").GetResponse())
            using (var reader = new StreamReader(response.GetResponseStream()))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                    if (line.Length > 0)
                        names.Add(Path.GetFileName(line));
            }
            return names.ToArray();
        }

        /// <summary>Copies a file of the current folder to localPath.</summary>
        public void Download(string remoteFile, string localPath)
        {
            using (var response = Request(WebRequestMethods.Ftp.DownloadFile, remoteFile).GetResponse())
            using (Stream source = response.GetResponseStream())
            using (Stream target = File.Create(localPath))
                source.CopyTo(target);
        }

        /// <summary>Copies a local file into the current folder under its own name.</summary>
        public void Upload(string localPath)
        {
            FtpWebRequest request = Request(WebRequestMethods.Ftp.UploadFile, Path.GetFileName(localPath));
            using (Stream source = File.OpenRead(localPath))
            using (Stream target = request.GetRequestStream())
                source.CopyTo(target);
            Run(request);
        }

        public void DeleteFile(string remoteFile)
        {
            Run(Request(WebRequestMethods.Ftp.DeleteFile, remoteFile));
        }
    }
}
