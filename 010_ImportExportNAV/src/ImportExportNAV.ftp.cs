/*
 * Handles the FTP side of the exchange through one lazily created FtpClient kept in the ftp field.
 * CheckFTP reconnects and logs in before each use. PreProcessFTP moves incoming INI and CSV files
 * from the server into the local OUT folder, deleting each remote copy after download, and
 * PostProcessFTP clears the remote out folder. Remote paths are built under a folder named after
 * UserLogin.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Timers;
using TelbebexUtilityCenter.Managers;

namespace ImportExportNAV
{
    public partial class ImportExportNAV : TelbebexUtilityCenter.DeviceServer
    {
        private FtpClient ftp = null;
        /// <summary>
        /// Set by zip_SaveProgress while an archive is being saved; WaitForZip polls it.
        /// </summary>
        private bool zipIsWorking;

        /// <summary>
        /// Creates the client on first use with the configured address, login, password and port.
        /// It then always closes and logs in again in binary mode, so every caller starts from a
        /// fresh session. Any exception, including a port string that Convert.ToInt32 rejects,
        /// yields false and is not logged.
        /// </summary>
        private bool CheckFTP()
        {
            try
            {
                if (this.ftp == null)
                {
                    Logger.RegisterMessage(this, FTPServerAddress + ":" + UserLogin + ":PASSWORD:" + FTPServerPort);

                    this.ftp = new TelbebexUtilityCenter.Managers.FtpClient(FTPServerAddress, UserLogin, UserPassword, 10, Convert.ToInt32(FTPServerPort));
                }

                {
                    ftp.Close();
                    ftp.Login();
                    ftp.BinaryMode = true;
                }
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Downloads two remote folders into folderToWatch: names containing .ini from out and
        /// names containing .csv from sent. The test is a substring match, so x.ini.bak also
        /// qualifies. A file that fails is logged and left in place while the loop goes on, and a
        /// file is deleted remotely only after its download returns. The result is true once both
        /// listings are done, even if some files failed.
        /// </summary>
        private Boolean PreProcessFTP()
        {
            try
            {
                if (!this.CheckFTP())
                {
                    return false;
                }
                if (ftp != null)
                {
                    ftp.ChangeDir("/" + UserLogin + "/out");

                    String[] remoteFiles = ftp.GetFileList();
                    List<string> iFiles = new List<String>();
                    foreach (string remoteFile in remoteFiles)
                    {
                        if (remoteFile.ToLower().Contains(".ini"))
                        {
                            try
                            {
                                string localPath = Path.Combine(folderToWatch, remoteFile);
                                // Names that would resolve outside folderToWatch, such as
                                // ../a.ini, are logged and skipped instead of downloaded.
                                if (!IsInsideFolder(folderToWatch, localPath))
                                {
                                    Logger.RegisterMessage(this, "Skipping file:" + remoteFile);
                                    continue;
                                }
                                iFiles.Add("out/" + remoteFile);
                                ftp.Download(remoteFile, localPath);
                                ftp.DeleteFile(remoteFile);
                                Application.DoEvents();
                            }
                            catch (Exception ex)
                            {
                                Logger.RegisterMessage(this, "Error getting file:"+remoteFile+"\r\n"+ex.Message);
                            }
                        }
                    }

                    ftp.ChangeDir("/" + this.UserLogin + "/sent");

                    remoteFiles = ftp.GetFileList();
                    iFiles = new List<String>();
                    foreach (string remoteFile in remoteFiles)
                    {
                        if (remoteFile.ToLower().Contains(".csv"))
                        {
                            try
                            {
                                string localPath = Path.Combine(folderToWatch, remoteFile);
                                if (!IsInsideFolder(folderToWatch, localPath))
                                {
                                    Logger.RegisterMessage(this, "Skipping file:" + remoteFile);
                                    continue;
                                }
                                iFiles.Add("out/" + remoteFile);
                                ftp.Download(remoteFile, localPath);
                                ftp.DeleteFile(remoteFile);
                                Application.DoEvents();
                            }
                            catch (Exception ex)
                            {
                                Logger.RegisterMessage(this, "Error getting file:" + remoteFile + "\r\n" + ex.Message);
                            }
                        }
                    }

                    return true;
                }
                else
                {
                    Logger.RegisterMessage(this, new Exception("Error Connecting FTP-host!"));
                }
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(this, ex);
                return false;
            }
            return false;
        }

        /// <summary>
        /// Compares fully resolved paths, ignoring case. A separator is appended to the base so
        /// that a sibling with the same prefix does not pass. With folder C:\x\OUT, C:\x\OUT\a.csv
        /// is inside, while C:\x\OUT2\a.csv is not.
        /// </summary>
        private bool IsInsideFolder(string folder, string path)
        {
            string basePath = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(path).StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Moves into out relative to the current remote directory and deletes every listed name
        /// longer than three characters; the length test skips the . and .. entries. Exceptions are
        /// not caught here and reach the caller.
        /// </summary>
        private Boolean PostProcessFTP()
        {
            if (!this.CheckFTP())
            {
                return false;
            }
            ftp.ChangeDir("out");

            String[] remoteFiles = ftp.GetFileList();
            List<string> iFiles = new List<String>();
            foreach (string remoteFile in remoteFiles)
            {
                if (remoteFile.Length > 3)
                {
                    ftp.DeleteFile(remoteFile);
                    System.Windows.Forms.Application.DoEvents();
                }
            }

            return true;
        }
    }
}
