using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using CynoDor.Shared.Error;

namespace CynoDor.Shared.Tools
{
    /// <summary>
    /// Helpclass for FTP-Up/Downloads
    /// </summary>
    public class Ftp
    {
        #region Public methodes

        /// <summary>
        /// Downloads a file from the given FTP.
        /// </summary>
        /// <param name="filename">The name of the local file to write to.</param>
        /// <param name="serverpath">The path to the file in the FTP.</param>
        /// <param name="username">The username of the FTP-user.</param>
        /// <param name="password">The password of the FTP-user.</param>
        /// <param name="ssl">Establishes a secured FTP-connection via <see cref="FtpWebRequest.EnableSsl">ssl</see></param>
        /// <param name="usePassive">Ob der Server im passiven Modus gelegt wird. <see cref="FtpWebRequest.UsePassive"/></param>
        /// <exception cref="Exception">Something has gone wrong with the FTP-Server during the download.</exception>
        public static void DownloadFile(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {
            try
            {
                // Read may return fewer bytes than the buffer holds, and only that count is
                // written to the file.
                var buffer = new byte[2049];

                var request = GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
                request.Method = WebRequestMethods.Ftp.DownloadFile;

                using (var response = request.GetResponse())
                {
                    using (Stream responseStream = response.GetResponseStream())
                    {
                        // FileMode.Create truncates an existing local file. It is opened only
                        // after the server has answered, but a transfer that breaks off midway
                        // leaves a partial file.
                        using (FileStream fs = new FileStream(filename, FileMode.Create))
                        {
                            while (true)
                            {
                                int bytesSize = responseStream.Read(buffer, 0, buffer.Length);
                                // A zero-byte read is the only end-of-stream signal.
                                if (bytesSize == 0) 
                                    break;
                                fs.Write(buffer, 0, bytesSize);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                (new Protocol()).Write(ex);
                // The original exception is logged first. It is then wrapped, so callers see a
                // German message that includes ex.Message and has the original exception as
                // InnerException.
                throw new Exception("Die Datei " + filename + " konnte nicht heruntergeladen werden. Der weitere Vorgang wird abgebrochen. Details entnehmen Sie der CynoDor.Debug.dat." + ex.Message + Environment.NewLine, ex);
            }
        }

        /// <summary>
        /// Uploads a file to the given FTP.
        /// </summary>
        /// <param name="filename">Filename of the file to upload.</param>
        /// <param name="serverpath">The path under which to file will be uploaded.</param>
        /// <param name="username">The username of the FTP-user.</param>
        /// <param name="password">The password of the FTP-user.</param>
        public static void UploadFileFtp(string filename, string serverpath, string username, string password)
        {
            // Short form: plain FTP without SSL, in passive mode.
            UploadFileFtp(filename, serverpath, username, password, false);
        }

        /// <summary>
        /// Uploads a file to the given FTP.
        /// </summary>
        /// <param name="filename">Filename of the file to upload.</param>
        /// <param name="serverpath">The path under which to file will be uploaded.</param>
        /// <param name="username">The username of the FTP-user.</param>
        /// <param name="password">The password of the FTP-user.</param>
        /// <param name="ssl">Establishes a secured FTP-connection via <see cref="FtpWebRequest.EnableSsl">ssl</see></param>
        /// <param name="usePassive">Ob der Server im passiven Modus gelegt wird. <see cref="FtpWebRequest.UsePassive"/></param>
        public static void UploadFileFtp(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {
            try
            {
                var request = GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
                request.Method = WebRequestMethods.Ftp.UploadFile;
                // With a null proxy, the request connects directly and ignores any system proxy
                // settings.
                request.Proxy = null;

                var file = new FileInfo(filename);

                // The upload connection is opened here, and nothing is sent before this call.
                using (var stream = request.GetRequestStream())
                {
                    var buffer = new byte[2049];
                    using (var fileStream = file.OpenRead())
                    {
                        // Chunks are at most 2048 bytes, so a 5000-byte file goes out as 2048,
                        // 2048 and 904 bytes. A read of 0 ends the loop at end of file.
                        int length = fileStream.Read(buffer, 0, 2048);
                        while (length != 0)
                        {
                            stream.Write(buffer, 0, length);
                            length = fileStream.Read(buffer, 0, 2048);
                        }
                    }
                }
            }
            catch (WebException webEx)
            {
                (new Protocol()).Write(webEx);
                var response = webEx.Response as FtpWebResponse;
                // Only FTP status 550 becomes a WarningException about missing write access, and
                // it carries no inner exception. Every other web error is wrapped in a general
                // Exception.
                if (response != null && response.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
                {
                    throw new WarningException("Die Datei [" + filename + "] konnte nicht übermittelt werden." + Environment.NewLine + "Sie haben keinen Schreibzugriff auf dem FTP-Server!");
                }
                else
                {
                    throw new Exception("Die Datei [" + filename + "] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen." + Environment.NewLine + webEx.Message, webEx);
                }
            }
            catch (Exception ex)
            {
                (new Protocol()).Write(ex);
                throw new Exception("Die Datei [" + filename + "] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen." + Environment.NewLine + ex.Message, ex);
            }
        }

        /// <summary>
        /// Returns true only when the server answers the timestamp request for the path. Every
        /// failure returns false, including timeouts and login errors, and only status 550 skips
        /// the protocol entry.
        /// </summary>
        public static bool FileExists(string serverpathToCheck, string username, string password, bool ssl, bool usePassive = true)
        {
            try
            {
                var request = GetFtpWebRequest(serverpathToCheck, username, password, ssl, usePassive);

                // The timestamp request (MDTM) is a small query that the server answers with 550
                // when the file is absent.
                request.Method = WebRequestMethods.Ftp.GetDateTimestamp;

                using (FtpWebResponse response = (FtpWebResponse)request.GetResponse())
                {
                    response.Close();
                }

                return true;
            }
            catch (Exception ex)
            {
                if (ex is WebException webEx)
                {
                    if (webEx.Response is FtpWebResponse response)
                    {
                        if (response.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
                        {
                            // Also Fehlercode falls die DateI nicht exisitert
                            return false;
                        }
                    }

                    (new Protocol()).Write(ex);
                }
                else
                {
                    (new Protocol()).Write(ex);
                }
                return false;
            }
        }

        /// <summary>
        /// Returns a <see cref="FtpWebRequest"/>.
        /// </summary>
        /// <param name="url">The URL of the ftp used to establish the connection.</param>
        /// <param name="username">The username of the FTP-user.</param>
        /// <param name="password">The password of the FTP-user.</param>
        /// <param name="ssl">Establishes a secured FTP-connection via <see cref="FtpWebRequest.EnableSsl">ssl</see></param>
        /// <param name="usePassive">Ob der Server im passiven Modus gelegt wird. <see cref="FtpWebRequest.UsePassive"/></param>
        /// <returns>Returns the <see cref="FtpWebRequest"/> that is used to connect to a ftp (up\downloads, list folders).</returns>
        public static FtpWebRequest GetFtpWebRequest(string url, string username, string password, bool ssl, bool usePassive = true)
        {
            // The cast throws InvalidCastException unless the url uses the ftp scheme.
            var request = (FtpWebRequest)WebRequest.Create(url);
            request.Credentials = new NetworkCredential(username, password);
            request.EnableSsl = ssl;
            request.UsePassive = usePassive;
            // KeepAlive false closes the control connection after each request, so every call logs
            // in again.
            request.KeepAlive = false;
            // Timeout of 30000 ms, that is 30 seconds.
            request.Timeout = 30000;

            if (ssl)
            {
                // ServicePointManager.ServerCertificateValidationCallback is process-wide, so this
                // setting applies to SSL connections of the whole process. It accepts only
                // certificates without policy errors, and a later call with ssl false sets it back
                // to null.
                ServicePointManager.ServerCertificateValidationCallback = delegate (object s, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
                {
                    return sslPolicyErrors == SslPolicyErrors.None;
                };
            }
            else
            {
                ServicePointManager.ServerCertificateValidationCallback = null;
            }

            return request;
        }

        /// <summary>
        /// Returns normally only when the directory listing succeeds. Errors such as bad
        /// credentials or an unreachable server propagate as they are, without logging or wrapping.
        /// </summary>
        public static void CheckConnection(string url, string username, string password, bool ssl, bool usePassive = true)
        {
            var request = GetFtpWebRequest(url, username, password, ssl, usePassive);
            request.Method = WebRequestMethods.Ftp.ListDirectoryDetails;

            using (var response = request.GetResponse())
            {
                response.Close();
            }
        }

        #endregion
    }
}
