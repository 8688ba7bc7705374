/*
 * Runs synchronous FTP operations on FtpWebRequest: download, upload, existence check and
 * connection test. Every operation first gets a request from GetFtpWebRequest, which fixes
 * credentials, SSL, passive mode, no keep-alive and a 30 second timeout, then sets the FTP method
 * and runs it. Download and upload pass failures to Protocol.Write and rethrow them wrapped in a
 * German user-facing message, whereas FileExists turns failures into false.
 */
using System;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.IO;
using CynoDor.Shared.Error;

namespace CynoDor.Shared.Tools
{
    public class Ftp
    {
        public static void DownloadFile(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {
            try
            {
                // Data is copied in chunks of up to the buffer length until Read returns 0, the
                // end of the response stream.
                var buffer = new byte[2049];

                var ftpReq = GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
                ftpReq.Method = "RETR";
                using (var response = ftpReq.GetResponse())
                using (var rStream = response.GetResponseStream())
                using (var writer = new FileStream(filename, FileMode.Create))
                {
                    while (true)
                    {
                        var bytesread = rStream.Read(buffer, 0, buffer.Length);
                        if (bytesread == 0) break;
                        writer.Write(buffer, 0, bytesread);
                    }
                }
            }
            catch (Exception e)
            {
                new Protocol().Write(e);
                throw new Exception($"Die Datei {filename} konnte nicht heruntergeladen werden. Der weitere Vorgang wird abgebrochen. Details entnehmen Sie der CynoDor.Debug.dat.{e.Message}{Environment.NewLine}", e);
            }
        }

        /// <summary>
        /// Uploads without SSL and in passive mode.
        /// </summary>
        public static void UploadFileFtp(string filename, string serverpath, string username, string password)
        {
            UploadFileFtp(filename, serverpath, username, password, false, true);
        }

        public static void UploadFileFtp(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
        {
            try
            {
                var ftpReq = GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
                ftpReq.Method = "STOR";
                // A null proxy sends the request straight to the server instead of through the
                // system default proxy; only the upload does this.
                ftpReq.Proxy = null;

                // Datei-Info holen, auf die verwiesen wird.
                var fiFtp = new FileInfo(filename);

                using (var ftpStream = ftpReq.GetRequestStream())
                {
                    var buffer = new byte[2049];
                    using (var fs = fiFtp.OpenRead())
                    {
                        // Each pass reads at most 2048 bytes although the buffer holds 2049, and
                        // the loop stops when Read returns 0.
                        var contentlen = fs.Read(buffer, 0, 2048);
                        while (contentlen != 0)
                        {
                            ftpStream.Write(buffer, 0, contentlen);
                            contentlen = fs.Read(buffer, 0, 2048);
                        }
                    }
                }
            }
            catch (WebException we)
            {
                new Protocol().Write(we);
                // StatusCode exists only when the server answered; without a response sc is null
                // and the generic exception below is thrown.
                var sc = (we.Response as FtpWebResponse)?.StatusCode;
                // A file-unavailable status, which the message reports as missing write access,
                // becomes a WarningException; every other WebException becomes a plain Exception
                // wrapping it.
                if (sc == FtpStatusCode.ActionNotTakenFileUnavailable)

                    throw new System.ComponentModel.WarningException(
                        $"Die Datei [{filename}] konnte nicht übermittelt werden.{Environment.NewLine}Sie haben keinen Schreibzugriff auf dem FTP-Server!");
                throw new Exception(
                    $"Die Datei [{filename}] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen.{Environment.NewLine}{we.Message}",
                    we);
            }
            catch (Exception e)
            {
                new Protocol().Write(e);
                throw new Exception($"Die Datei [{filename}] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen.{Environment.NewLine}{e.Message}", e);
            }
        }

        public static bool FileExists(string serverpathToCheck, string username, string password, bool ssl, bool usePassive = true)
        {
            try
            {
                var ftpReq = GetFtpWebRequest(serverpathToCheck, username, password, ssl, usePassive);
                // MDTM asks for the file's modification time; any successful answer counts as the
                // file existing, and the returned time is not looked at.
                ftpReq.Method = "MDTM";
                using (var response = (FtpWebResponse)ftpReq.GetResponse())
                    response.Close();

                return true; // exists
            }
            catch (Exception e)
            {
                var we = e as WebException;
                var webResponse = we?.Response as FtpWebResponse;
                if (webResponse != null)
                {
                    switch (webResponse.StatusCode)
                    {
                        // File-unavailable is the expected answer for a missing file and is not
                        // logged; every other failure is logged and also reported as false.
                        case FtpStatusCode.ActionNotTakenFileUnavailable:
                            return false;
                        default:

                            new Protocol().Write(e);
                            break;
                    }
                }
                else
                {
                    new Protocol().Write(e);
                }
                return false;
            }
        }

        public static void CheckConnection(string url, string username, string password, bool ssl, bool usePassive = true)
        {
            var ftpReq = GetFtpWebRequest(url, username, password, ssl, usePassive);
            // LIST serves only as a probe: the listing is never read, and any failure reaches the
            // caller unlogged.
            ftpReq.Method = "LIST";
            using (var response = ftpReq.GetResponse())
                response.Close();
        }

        public static FtpWebRequest GetFtpWebRequest(string url, string username, string password, bool ssl, bool usePassive=true)
        {
            var ftpReq = (FtpWebRequest)WebRequest.Create(url);
            ftpReq.Credentials = new NetworkCredential(username, password);
            ftpReq.EnableSsl = ssl;
            ftpReq.UsePassive = usePassive;
            // With KeepAlive off the control connection is closed after each request, so every
            // call logs in afresh.
            ftpReq.KeepAlive = false;
            ftpReq.Timeout = 30000;

            return ftpReq;
        }
    }
}
