using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ValnoRia;
using Xunit;

namespace CynoDor.Tests
{
    public class Part020_ValnoRiaTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p020_" + Guid.NewGuid().ToString("N"));

        public Part020_ValnoRiaTests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        private string F(string name) => Path.Combine(_dir, name);

        [Fact]
        public void OpenFileDialog_MultiSelect_ThenFileList()
        {
            File.WriteAllText(F("a.txt"), "a");
            File.WriteAllText(F("b.txt"), "b");
            // Plays the user: once the dialog shows, type two names and press its accept button.
            var timer = new Timer { Interval = 300 };
            timer.Tick += (s, e) =>
            {
                var dlg = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == "Pick files");
                if (dlg == null) return;
                timer.Stop();
                var all = Controls(dlg).ToList();
                all.OfType<ComboBox>().First(c => c.Visible && c.DropDownStyle == ComboBoxStyle.DropDown).Text = "\"a.txt\" \"b.txt\"";
                dlg.AcceptButton.PerformClick();
            };
            timer.Start();

            int n = FILEFunctions.FILE_OpenFileDialog("Pick files", _dir, "Text (*.txt)|*.txt", 1);

            Assert.Equal(2, n);
            var list = new string[n];
            Assert.Equal(2, FILEFunctions.FILE_GetFileList(list));
            Assert.Equal(new[] { F("a.txt"), F("b.txt") }, list.OrderBy(x => x));
        }

        private static System.Collections.Generic.IEnumerable<Control> Controls(Control c)
        {
            foreach (Control k in c.Controls) { yield return k; foreach (var g in Controls(k)) yield return g; }
        }

        [Fact]
        public void File_CopyMove_WithOverwriteRule()
        {
            string err = null;
            File.WriteAllText(F("x.txt"), "x");
            Assert.Equal(1, FILEFunctions.FILE_Copy(F("x.txt"), F("y.txt"), 0, ref err));
            Assert.Equal(0, FILEFunctions.FILE_Copy(F("x.txt"), F("y.txt"), 0, ref err));
            Assert.NotNull(err);
            Assert.Equal(1, FILEFunctions.FILE_Copy(F("x.txt"), F("y.txt"), 1, ref err));
            Assert.Equal(1, FILEFunctions.FILE_Move(F("y.txt"), F("z.txt"), ref err));
            Assert.True(File.Exists(F("z.txt")) && !File.Exists(F("y.txt")));
            Assert.Equal(0, FILEFunctions.FILE_Move(F("missing.txt"), F("w.txt"), ref err));
        }

        [Fact]
        public void Folder_CreateListDelete()
        {
            string err = null, sub = F("sub");
            Assert.Equal(1, FOLDERFunctions.FOLDER_Create(sub, ref err));
            Assert.Equal(0, FOLDERFunctions.FOLDER_Create(sub, ref err));
            Assert.Equal(1, FOLDERFunctions.FOLDER_Exists(sub));
            File.WriteAllText(Path.Combine(sub, "f.txt"), "f");
            File.WriteAllText(F("g.txt"), "g");

            Assert.Equal(1, FOLDERFunctions.FOLDER_GetNumFiles(_dir, ref err));
            var files = new string[1];
            FOLDERFunctions.FOLDER_GetFilePaths(files);
            Assert.Equal(F("g.txt"), files[0]);
            Assert.Equal(1, FOLDERFunctions.FOLDER_GetNumSubDirs(_dir, ref err));
            var dirs = new string[1];
            FOLDERFunctions.FOLDER_GetDirPaths(dirs);
            Assert.Equal(sub, dirs[0]);
            Assert.Equal(-1, FOLDERFunctions.FOLDER_GetNumFiles(F("none"), ref err));

            Assert.Equal(1, FOLDERFunctions.FOLDER_Delete(sub, ref err));
            Assert.Equal(0, FOLDERFunctions.FOLDER_Exists(sub));
        }

        [Fact]
        public void Drives_SnapshotAndLookups()
        {
            int n = DRIVEFunctions.DRIVE_GetNumDrives();
            Assert.True(n > 0);
            var names = new string[n];
            Assert.Equal(n, DRIVEFunctions.DRIVE_GetDriveNames(names));
            string root = DriveInfo.GetDrives().First(d => d.IsReady && d.TotalSize > 0).Name;
            Assert.Equal(1, DRIVEFunctions.DRIVE_IsReady(root));
            Assert.True(DRIVEFunctions.DRIVE_GetTotalSize(root) > 0);
            Assert.True(DRIVEFunctions.DRIVE_GetTotalFreeSpace(root) <= DRIVEFunctions.DRIVE_GetTotalSize(root));
            Assert.NotEqual("", DRIVEFunctions.DRIVE_GetDriveType(root));
            Assert.Equal(-1, DRIVEFunctions.DRIVE_IsReady("no-such-drive"));
            Assert.Equal(-1, DRIVEFunctions.DRIVE_GetTotalSize("no-such-drive"));
        }
    }
}
