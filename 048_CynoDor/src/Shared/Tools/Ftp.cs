/*
 * Static helpers that download, upload and check files on an FTP server, and test whether a server
 * URL can be listed. Each operation builds its request through GetFtpWebRequest, sets the FTP
 * method and then streams data or only opens and closes the response. GetFtpWebRequest also
 * replaces the process-wide ServicePointManager certificate callback, so the SSL flag of the
 * latest request decides validation for every connection in the process. Transfer failures are
 * passed to Protocol().Write and rethrown with German messages naming the file, while FileExists
 * turns every failure into false.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Net.Security;
using CynoDor.Shared.Error;

namespace CynoDor.Shared.Tools
{
  public class Ftp
  {
    public static void DownloadFile(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
    {
      try
      {
        // Copies the response in chunks until Read returns 0, which marks the end of the stream.
        byte[] buffer = new byte[2049];
        FtpWebRequest request = Ftp.GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
        request.Method = WebRequestMethods.Ftp.DownloadFile;
        using (WebResponse response = request.GetResponse())
        {
          using (Stream stream = response.GetResponseStream())
          {
            // The local file is opened only after the server has answered, and FileMode.Create
            // truncates any existing file of that name.
            using (FileStream fileStream = new FileStream(filename, FileMode.Create))
            {
              while (true)
              {
                int count = stream.Read(buffer, 0, buffer.Length);
                if (count != 0)
                  fileStream.Write(buffer, 0, count);
                else
                  break;
              }
            }
          }
        }
      }
      catch (Exception ex)
      {
        new Protocol().Write(ex);
        // The original exception is kept as InnerException and its message is appended after the
        // file name.
        throw new Exception(string.Format("Die Datei {0} konnte nicht heruntergeladen werden. Der weitere Vorgang wird abgebrochen. Details entnehmen Sie der CynoDor.Debug.dat.{1}{2}", filename, ex.Message, Environment.NewLine), ex);
      }
    }

    public static void UploadFileFtp(string filename, string serverpath, string username, string password)
    {
      // Plain FTP with passive mode.
      Ftp.UploadFileFtp(filename, serverpath, username, password, false);
    }

    public static void UploadFileFtp(string filename, string serverpath, string username, string password, bool ssl, bool usePassive = true)
    {
      try
      {
        FtpWebRequest ftpWebRequest = Ftp.GetFtpWebRequest(serverpath, username, password, ssl, usePassive);
        ftpWebRequest.Method = "STOR";
        // No proxy is used for the upload.
        ftpWebRequest.Proxy = null;
        FileInfo fileInfo = new FileInfo(filename);
        using (Stream requestStream = ftpWebRequest.GetRequestStream())
        {
          byte[] buffer = new byte[2049];
          using (FileStream fileStream = fileInfo.OpenRead())
          {
            int count;
            // Reads at most 2048 bytes per pass and stops when the local file returns 0 bytes.
            for (count = fileStream.Read(buffer, 0, 2048); count != 0; count = fileStream.Read(buffer, 0, 2048))
              requestStream.Write(buffer, 0, count);
          }
        }
      }
      catch (WebException ex)
      {
        new Protocol().Write((Exception) ex);
        FtpWebResponse ftpWebResponse = ex.Response as FtpWebResponse;
        // FTP status 550 becomes a WarningException that reports missing write access, while any
        // other WebException gets the general failure message.
        if (ftpWebResponse != null && ftpWebResponse.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
          throw new WarningException(string.Format("Die Datei [{0}] konnte nicht übermittelt werden.{1}Sie haben keinen Schreibzugriff auf dem FTP-Server!", filename, Environment.NewLine));
        throw new Exception(string.Format("Die Datei [{0}] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen.{1}{2}", filename, Environment.NewLine, ex.Message), (Exception) ex);
      }
      catch (Exception ex)
      {
        new Protocol().Write(ex);
        throw new Exception(string.Format("Die Datei [{0}] konnte nicht übermittelt werden. Der weitere Vorgang wird abgebrochen.{1}{2}", filename, Environment.NewLine, ex.Message), ex);
      }
    }

    public static bool FileExists(string serverpathToCheck, string username, string password, bool ssl, bool usePassive = true)
    {
      try
      {
        FtpWebRequest ftpWebRequest = Ftp.GetFtpWebRequest(serverpathToCheck, username, password, ssl, usePassive);
        // Asks for the file's timestamp; a successful reply counts as proof that the file exists.
        ftpWebRequest.Method = WebRequestMethods.Ftp.GetDateTimestamp;
        using (FtpWebResponse ftpWebResponse = (FtpWebResponse) ftpWebRequest.GetResponse())
          ftpWebResponse.Close();
        return true;
      }
      catch (Exception ex)
      {
        WebException webException = ex as WebException;
        if (webException != null)
        {
          FtpWebResponse ftpWebResponse = webException.Response as FtpWebResponse;
          // A 550 reply returns false without logging, but other failures are logged and also
          // return false, so callers cannot tell "missing" from "unreachable".
          if (ftpWebResponse != null && ftpWebResponse.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
            return false;
          new Protocol().Write(ex);
        }
        else
          new Protocol().Write(ex);
      }
      return false;
    }

    public static void CheckConnection(string url, string username, string password, bool ssl, bool usePassive = true)
    {
      FtpWebRequest ftpWebRequest = Ftp.GetFtpWebRequest(url, username, password, ssl, usePassive);
      // Any failure propagates as an exception; returning normally means the listing succeeded.
      ftpWebRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails;
      using (WebResponse response = ftpWebRequest.GetResponse())
        response.Close();
    }

    public static FtpWebRequest GetFtpWebRequest(string url, string username, string password, bool ssl, bool usePassive = true)
    {
      FtpWebRequest webRequest = (FtpWebRequest) WebRequest.Create(url);
      webRequest.Credentials = new NetworkCredential(username, password);
      webRequest.EnableSsl = ssl;
      webRequest.UsePassive = usePassive;
      // Each request closes its control connection instead of reusing it.
      webRequest.KeepAlive = false;
      webRequest.Timeout = 30000;
      // With SSL, only certificates without policy errors are accepted; without SSL, the callback
      // is reset to null, which restores default validation.
      if (ssl)
        ServicePointManager.ServerCertificateValidationCallback = (RemoteCertificateValidationCallback) ((sender, certificate, chain, errors) => errors == SslPolicyErrors.None);
      else
        ServicePointManager.ServerCertificateValidationCallback = null;
      return webRequest;
    }
  }
}
