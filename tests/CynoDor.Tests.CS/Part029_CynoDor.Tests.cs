using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using CynoDor.Contracts.Data;
using CynoDor.Fehler;
using CynoDor.Gis;
using CynoDor.Tools;
using CynoDor.Win.Controls;
using Message = CynoDor.Fehler.Message;
using Xunit;

namespace CynoDor.Tests
{
    [Collection("WinForms")]
    public class Part029_CynoDorTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p029_" + Guid.NewGuid().ToString("N"));

        public Part029_CynoDorTests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        private class AppInfo : IApplicationInfo
        {
            public string AppName => "TestApp";
            public string AppPath => "";
            public string ConfigPath => "";
            public string LogPath { get; set; }
            public string ClientComputerName => "PC1";
            public string UserName { get; set; } = "user1";
            public string SessionID => "S1";
            public Font GetDefaultFont() => SystemFonts.DefaultFont;
            public INI Ini => null;
            public XmlINI GlobalXML => null;
            public IDatabase ConfigDB { get; set; }
            public string HelpDirectory => "";
        }

        /// <summary>Runs the body on its own UI (STA) thread and rethrows what it threw.</summary>
        internal static void OnUiThread(Action body)
        {
            Exception error = null;
            var t = new System.Threading.Thread(() => { try { body(); } catch (Exception ex) { error = ex; } });
            t.SetApartmentState(System.Threading.ApartmentState.STA);
            t.Start();
            t.Join();
            if (error != null) throw new Exception(error.ToString());
        }

        /// <summary>Runs show (a modal dialog) and hands the first open form of type T to inspect, then closes it.</summary>
        internal static void WhileModal<T>(Action show, Action<T> inspect) where T : Form
        {
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                if (form == null) return;
                timer.Stop();
                try { inspect(form); } finally { form.DialogResult = DialogResult.Cancel; }
            };
            timer.Start();
            show();
            timer.Dispose();
        }

        private static Exception Thrown()
        {
            try { throw new InvalidOperationException("Tabelle fehlt; bitte prüfen"); }
            catch (Exception ex) { return ex; }
        }

        [Fact]
        public void Message_ShowsErrorDialogWithDetailsAndWritesProtocol()
        {
            var appInfo = new AppInfo { LogPath = _dir };
            string message = null, details = null;
            string title = null;
            OnUiThread(() => WhileModal<ErrorDlg>(() => Message.Show(new Info(Thrown()), appInfo, IntPtr.Zero), dlg =>
            {
                message = dlg.Controls.Find("LblMessage", true)[0].Text;
                details = dlg.Controls.Find("TbDetails", true)[0].Text;
                title = dlg.Text;
            }));
            Assert.Equal("TestApp", title);
            Assert.Contains("Tabelle fehlt", message);
            Assert.Contains(nameof(Thrown), details);

            // One entry under <LogPath>/log: the header row, then the entry with ';' in the message replaced.
            var lines = File.ReadAllLines(Path.Combine(_dir, "log", "CynoDor.Debug.dat"), Encoding.GetEncoding(1252));
            Assert.StartsWith("Datum;Uhrzeit;Client;Session;Username;Anwendung", lines[0]);
            Assert.Contains(";PC1;S1;user1;TestApp;", lines[1]);
            Assert.Contains("System.InvalidOperationException;Tabelle fehlt, bitte prüfen", lines[1]);
        }

        [Fact]
        public void ErrorDialog_ShowsTheMessage()
        {
            OnUiThread(() =>
            {
                using (var dlg = new ErrorDialog { Info = new Info(Thrown()) })
                {
                    dlg.Show();
                    Application.DoEvents();
                    // The dialog holds the message; the details box is shown by the Details button.
                    Assert.StartsWith("Tabelle fehlt; bitte prüfen", dlg.Controls.Find("txtMessage", true)[0].Text);
                    Assert.Equal(168, dlg.Height);
                    dlg.Close();
                }
            });
        }

        [Fact]
        public void Mail_SendsTheProtocolAsAttachment()
        {
            var protocol = Path.Combine(_dir, "CynoDor.Debug.dat");
            File.WriteAllText(protocol, "Datum;Uhrzeit");
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var received = Task.Run(() => SmtpReceive(listener));
            Mail.SmtpHost = "127.0.0.1";
            Mail.SmtpPort = ((IPEndPoint)listener.LocalEndpoint).Port;
            try
            {
                var mail = new Mail(protocol);
                mail.SendMailToAgis();
                Assert.Equal(0, mail.Status);
                var data = received.GetAwaiter().GetResult();
                Assert.Contains("Subject: Fehlerprotokoll", data);
                Assert.Contains("CynoDor.Debug.dat", data);
            }
            finally { listener.Stop(); }
        }

        /// <summary>A one-mail SMTP server on this machine: answers each command and returns the DATA part.</summary>
        private static string SmtpReceive(TcpListener listener)
        {
            using (var client = listener.AcceptTcpClient())
            using (var stream = client.GetStream())
            using (var reader = new StreamReader(stream, Encoding.ASCII))
            using (var writer = new StreamWriter(stream, Encoding.ASCII) { AutoFlush = true, NewLine = "\r\n" })
            {
                var data = new StringBuilder();
                writer.WriteLine("220 localhost");
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    if (line.StartsWith("DATA"))
                    {
                        writer.WriteLine("354 go ahead");
                        while ((line = reader.ReadLine()) != ".") data.AppendLine(line);
                        writer.WriteLine("250 queued");
                    }
                    else if (line.StartsWith("QUIT")) { writer.WriteLine("221 bye"); break; }
                    else writer.WriteLine("250 ok");
                }
                return data.ToString();
            }
        }

        [Fact]
        public void SQLServerConfigUC_SavesTheSettingsOfTheConnectionString()
        {
            var file = Path.Combine(_dir, "CynoDor.Config.xml");
            var xml = new XmlINI(file);
            xml.WriteString("SQL-Server", XmlINI.ElementnameSqlServer, "srv-alt");
            bool okClicked = false;
            OnUiThread(() =>
            {
                using (var form = new Form())
                {
                    var uc = new SQLServerConfigUC();
                    form.Controls.Add(uc);
                    form.Show();
                    uc.ButtonOKClicked += () => okClicked = true;
                    uc.Init(ref xml);
                    Control Find(string name) => uc.Controls.Find(name, true)[0];
                    Assert.Equal("srv-alt", Find("cmbServer").Text);
                    Assert.True(((RadioButton)Find("rdoWin")).Checked); // no user name stored: Windows login

                    Find("cmbServer").Text = "127.0.0.1";
                    Find("cmbDatabase").Text = "kanal";
                    ((RadioButton)Find("rdoSQL")).Checked = true;
                    Find("txtUserID").Text = "gis";
                    Find("txtPwd").Text = "geheim";
                    ((System.Windows.Forms.Button)Find("btnOk")).PerformClick();
                    form.Close();
                }
            });
            Assert.True(okClicked);

            // User and password are stored encrypted; decrypted they give the connection string.
            var saved = new XmlINI(file);
            var user = saved.GetString("SQL-Server", XmlINI.ElementnameSqlUserName, "");
            Assert.NotEqual("gis", user);
            var settings = new CynoDor.Data.SqlServer.SqlSettings(saved.GetString("SQL-Server", XmlINI.ElementnameSqlServer, ""),
                saved.GetString("SQL-Server", XmlINI.ElementnameSqlDatabase, ""), Verschluesselung.EntschluesselDBMS(user),
                Verschluesselung.EntschluesselDBMS(saved.GetString("SQL-Server", XmlINI.ElementnameSqlUserPassword, "")));
            Assert.StartsWith("Data Source=127.0.0.1;Initial Catalog=kanal;User ID=gis;Password=geheim;", settings.SqlConnection.ConnectionString);
        }

        [Fact]
        public void SQLServerConfigUC_ReloadWhileSearchingAndRejectKeepTheSavedLogin()
        {
            var xml = new XmlINI(Path.Combine(_dir, "CynoDor.Config.xml"));
            xml.WriteString("SQL-Server", XmlINI.ElementnameSqlUserName, Verschluesselung.VerschluesselDBMS("gis"));
            xml.WriteString("SQL-Server", XmlINI.ElementnameSqlUserPassword, Verschluesselung.VerschluesselDBMS("geheim"));
            string user = null, pwd = null;
            OnUiThread(() =>
            {
                using (var form = new Form())
                {
                    var uc = new SQLServerConfigUC();
                    form.Controls.Add(uc);
                    form.Show();
                    uc.Init(ref xml);
                    Control Find(string name) => uc.Controls.Find(name, true)[0];
                    // Init started the server search; it ends on this thread's message loop, so it still runs.
                    ((SQLServerChooser)Find("cmbServer")).LoadList();

                    Find("txtUserID").Text = "anderer";
                    Find("txtPwd").Text = "falsch";
                    // the question whether to save is not answered with Yes: the saved login comes back
                    WhileModal<CynoDor.Win.Dialogs.SaveChangesDLG>(() => uc.CanClose(), dlg => { });
                    user = Find("txtUserID").Text;
                    pwd = Find("txtPwd").Text;
                    form.Close();
                }
            });
            Assert.Equal("gis", user);
            Assert.Equal("geheim", pwd);
        }

        [Fact]
        public void StatusDLG_FailingTask_MarksTheStepAndDoesNotCloseWithOK()
        {
            var result = DialogResult.None;
            int image = -1;
            OnUiThread(() =>
            {
                CynoDor.Win.Dialogs.StatusDLG dlg = null;
                CynoDor.Win.Dialogs.StatusDLG.ExecFunction task = () =>
                {
                    dlg.SetProcessStart("Tabellen prüfen");
                    throw new InvalidOperationException("Tabelle fehlt");
                };
                // auto close is on: it must not close the dialog as a success
                using (dlg = new CynoDor.Win.Dialogs.StatusDLG(ref task, false, null, "Prüfung", true))
                {
                    WhileModal<CynoDor.Win.Dialogs.StatusDLG>(() => result = dlg.ShowDialog(),
                        d => image = ((ListView)d.Controls.Find("lsvStatus", true)[0]).Items[0].ImageIndex);
                }
            });
            Assert.Equal((int)CynoDor.Win.Dialogs.StatusDLG.StatusIcons.Red, image);
            Assert.Equal(DialogResult.Cancel, result);
        }

        [Fact]
        public void Zip2_CreatesAndExtractsWithPassword()
        {
            var src = Directory.CreateDirectory(Path.Combine(_dir, "src")).FullName;
            File.WriteAllText(Path.Combine(src, "a.txt"), "Inhalt A");
            var zip = Path.Combine(_dir, "a.zip");
            var failed = Zip2.Create(new List<string> { Path.Combine(src, "a.txt"), Path.Combine(src, "fehlt.txt") }, src + Path.DirectorySeparatorChar, zip, true, "geheim");

            Assert.IsType<FileNotFoundException>(failed[Path.Combine(src, "fehlt.txt")]);
            Assert.True(Zip2.UsesEncryption(zip));
            Assert.True(Zip2.IsFileExistingInZip(zip, "A.TXT"));
            Assert.False(Zip2.IsFileExistingInZip(zip, "b.txt"));
            Assert.True(Zip2.CheckPassword(zip, "geheim"));
            Assert.False(Zip2.CheckPassword(zip, "falsch"));

            var target = Path.Combine(_dir, "out", "a.txt");
            var files = new Entry4ZipCollection();
            files.AddFile("a.txt", target);
            Assert.Empty(Zip2.ExtractFiles(zip, files, "geheim", true, false));
            Assert.Equal("Inhalt A", File.ReadAllText(target));

            // A root given with its closing separator: the folder keeps its path below the root.
            var sub = Directory.CreateDirectory(Path.Combine(src, "sub")).FullName;
            File.WriteAllText(Path.Combine(sub, "b.txt"), "B");
            var dirZip = Path.Combine(_dir, "dir.zip");
            Zip2.CreateDirectory(new DirectoryInfo(sub), new DirectoryInfo(_dir + Path.DirectorySeparatorChar), dirZip, true);
            Assert.True(Zip2.IsFileExistingInZip(dirZip, "src/sub/b.txt"));
        }

        [Fact]
        public void SelectionNameManager_MapsTempAndBaseTables()
        {
            var names = new SelectionNameManager();
            names.Add("Query1", "Parcels");
            names.Add("Query2", "Query1");
            Assert.Equal("Parcels", names.GetBaseTableName("QUERY1"));
            Assert.Equal("Parcels", names.GetBaseTableNameRec("Query2"));
            Assert.Equal("Query1", names.GetTempTableName("parcels"));
            // An unknown name is its own base table.
            Assert.Equal("Roads", names.GetBaseTableName("Roads"));

            // Re-adding a temp name replaces its base table.
            names.Add("Query1", "Roads");
            Assert.Equal("Roads", names.GetBaseTableName("Query1"));
            Assert.Null(names.GetTempTableName("Parcels"));
        }
    }
}
