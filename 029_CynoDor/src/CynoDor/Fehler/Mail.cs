/*
 * Sends an error protocol file as an attachment of a support mail over SMTP, using the static
 * SmtpHost and SmtpPort shared by every instance. Status starts at -1 and becomes 0 only after a
 * successful send. Any failure is shown in a message box and leaves Status unchanged.
 */
using System;
using System.Net.Mail;
using System.ComponentModel;
using System.Windows.Forms;
namespace CynoDor.Fehler
{
	[global::System.Runtime.InteropServices.ComVisible(false)]
	public class Mail
	{
        private string _protocolFile;
        private int _status;
		
		protected Mail()
		{
            _protocolFile = string.Empty;
            _status = -1;
		}
		
		/// <summary>
		/// Instanz herstellen
		/// </summary>
		/// <param name="protocolFile">Fehlerprotokoll</param>
		public Mail(string protocolFile)
		{
            _protocolFile = string.Empty;
            _status = -1;
            // A null or empty path makes the Attachment constructor throw inside SendMailToAgis,
            // where the message box reports it.
            _protocolFile = protocolFile;
		}


		/// <summary>
		/// SMTP-Server der Fehlermail (eine Einstellung, z. B. 127.0.0.1 für einen Server auf diesem Rechner).
		/// </summary>
		public static string SmtpHost { get; set; } = "smtp.vendor.example";
		public static int SmtpPort { get; set; } = 25;

		[DefaultValue(-1)]
		public int Status {
			get { return _status;}
			private set { _status = value; }
		}

		
		public void SendMailToAgis()
		{
			try {
				MailAddress from = new MailAddress("support@vendor.example");
				MailAddress to = new MailAddress("support@vendor.example");
				MailMessage message = new MailMessage(from, to);
				message.Subject = "Fehlerprotokoll";
				message.Body = "Fehlerprotokoll im Anhang";
				Attachment attachment = new Attachment(_protocolFile);
				message.Attachments.Add(attachment);
				SmtpClient client = new SmtpClient(SmtpHost, SmtpPort);
				client.Send(message);
			    Status = 0;
			} catch (Exception ex) {
				MessageBox.Show(ex.Message, "FehlerMail", MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
		}

	}
}
