/*
 * Wraps FtpWebRequest for single FTP operations: download, upload, an existence check and a
 * connection test. Each operation builds its request with GetFtpWebRequest, which also sets the
 * process-wide certificate callback, then sets the FTP method and makes one round trip. Download
 * and upload log failures through Protocol and rethrow them wrapped in a German message.
 * FileExists logs failures and turns them into false, and CheckConnection lets exceptions reach
 * the caller unchanged.
 */
using System;

using System.IO;

using System.Net;

using System.Net.Security;

using System.Security.Cryptography.X509Certificates;

using System.Windows;

using CynoDor.Shared.Error;

namespace CynoDor.Shared.Tools
{



    public class Ftp
    {

        #region public methods
        public static void DownloadFile(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {

            try
            {

                byte[] buffer = new byte[2048 + 1];
                var ftpWebRequest = GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
                ftpWebRequest.Method = WebRequestMethods.Ftp.DownloadFile;
                using (var response = ftpWebRequest.GetResponse())
                {
                    using (Stream stream2 = response.GetResponseStream())
                    {
                        using (FileStream fileStream = new FileStream(filename, FileMode.Create))
                        {
                            while (true)
                            {
                                // Copies in chunks of up to 2049 bytes; a Read that returns 0
                                // marks the end of the response stream.
                                int count = stream2.Read(buffer, 0, buffer.Length);
                                if (count == 0)
                                {
                                    break;
                                }
                                fileStream.Write(buffer, 0, count);
                            }
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                new Protocol().Write(ex);
                // The caught exception becomes InnerException and its message is appended, so
                // callers get both the German text and the cause.
                throw new Exception("Die Datei " + filename + " konnte nicht heruntergeladen werden. Der weitere Vorgang wird abgebrochen. Details entnehmen Sie der CynoDor.Debug.dat." + ex.Message + Environment.NewLine, ex);

            }
        }

        
        public static void UploadFileFtp(string filename, string serverpath, string username, string password)
        {
            UploadFileFtp(filename, serverpath, username, password, false, true);
        }
        public static void UploadFileFtp(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {

            try
            {
                var ftpWebRequest = GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
                ftpWebRequest.Method = WebRequestMethods.Ftp.UploadFile;
                // With Proxy set to null the upload connects straight to the server, even if a
                // default proxy is configured.
                ftpWebRequest.Proxy = null;

                FileInfo fileInfo = new FileInfo(filename);
                using (Stream requestStream = ftpWebRequest.GetRequestStream())
                {
                    int count;
                    byte[] buffer = new byte[2048 + 1];
                    using (FileStream stream2 = fileInfo.OpenRead())
                    {
                        // Reads at most 2048 bytes per pass and stops when Read returns 0 at end
                        // of file.
                        for (count = stream2.Read(buffer, 0, 2048); count != 0; count = stream2.Read(buffer, 0, 2048))
                        {
                            requestStream.Write(buffer, 0, count);
                        }
                    }

                }
            }
            catch (WebException webEx)
            {
                new Protocol().Write(webEx);

                FtpWebResponse webResponse = webEx.Response as FtpWebResponse;

                if (webResponse != null)
                {
                    switch (webResponse.StatusCode)
                    {
                        // A file-unavailable reply is reported as a WarningException about missing
                        // write access. This throw leaves the try statement, so the general catch
                        // below does not wrap it again.
                        case FtpStatusCode.ActionNotTakenFileUnavailable:
                            throw new System.ComponentModel.WarningException("Die Datei [" + filename + "] konnte nicht übermittelt werden." + Environment.NewLine + "Sie haben keinen Schreibzugriff auf dem FTP-Server!");

                    }
                }

                // Any other FTP status, or a WebException without an FtpWebResponse such as a
                // timeout, ends up in this general wrapped exception.
                throw new System.Exception("Die Datei [" + filename + "] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen." + Environment.NewLine + webEx.Message, webEx);
            }
            catch (Exception ex)
            {
                new Protocol().Write(ex);
                throw new System.Exception("Die Datei [" + filename + "] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen." + Environment.NewLine + ex.Message, ex);
            }
        }


        public static bool FileExists(string serverpathToCheck, string username, string password, bool ssl, bool usePassive = true)
        {
            try
            {
                // reference: http://msdn.microsoft.com/de-de/library/system.net.ftpstatuscode.aspx
                var ftpWebRequest = GetFtpWebRequest(serverpathToCheck, username, password, ssl, usePassive);

                // Asks for the remote file's modification time; a successful reply is taken as
                // proof that the file exists.
                ftpWebRequest.Method = System.Net.WebRequestMethods.Ftp.GetDateTimestamp;

                
                using (var response = (System.Net.FtpWebResponse)ftpWebRequest.GetResponse())
                {
                    response.Close();
                };

                return true;

            }

            catch (Exception ex)
            {
                System.Net.WebException webEx = ex as System.Net.WebException;
                if (webEx != null)
                {
                    System.Net.FtpWebResponse response = webEx.Response as System.Net.FtpWebResponse;

                    // File unavailable is the expected answer for a missing file, so it returns
                    // false without logging.
                    if (null != response && response.StatusCode == System.Net.FtpStatusCode.ActionNotTakenFileUnavailable)
                    {
                        return false;
                    }

                    new Protocol().Write(ex);
                    
                }
                else
                {
                    new Protocol().Write(ex);
                    
                }
                
                // Other failures, such as bad credentials or timeouts, are logged and also give
                // false. So false does not tell a missing file apart from a failed check.
                return false;
            }
        }

        public static void CheckConnection(string url, string username, string password, bool ssl, bool usePassive = true)
        {
            FtpWebRequest ftp = GetFtpWebRequest(url,username,password,ssl,usePassive);
            // Lists the directory only to prove that connecting and logging in work. The listing
            // is discarded, and any failure is thrown to the caller.
            ftp.Method = WebRequestMethods.Ftp.ListDirectory;

            using (WebResponse response = ftp.GetResponse())
            {
                response.Close();
            }
        }


        public static FtpWebRequest GetFtpWebRequest(string url, string username, string password, bool ssl, bool usePassive = true)
        {
            System.Net.FtpWebRequest request= (System.Net.FtpWebRequest)System.Net.WebRequest.Create(url);
            request.Credentials = new NetworkCredential(username, password);
            request.EnableSsl = ssl;
            request.UsePassive = usePassive;
            // KeepAlive false closes the control connection after the request, so each call logs
            // in again; Timeout is in milliseconds, here 30 seconds.
            request.KeepAlive = false;
            request.Timeout = 30 * 1000;

            if (ssl == true)
            {
                // ServicePointManager.ServerCertificateValidationCallback is static, so this
                // setting applies to every later request in the process. With SSL, only
                // certificates with no policy errors pass; without SSL the callback is cleared,
                // which restores default validation.
                System.Net.ServicePointManager.ServerCertificateValidationCallback = delegate(object s, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
                {
                    return sslPolicyErrors == SslPolicyErrors.None;
                };
            }
            else
            {
                System.Net.ServicePointManager.ServerCertificateValidationCallback = null;
            }

            return request;
        }


        #endregion
    }
}
