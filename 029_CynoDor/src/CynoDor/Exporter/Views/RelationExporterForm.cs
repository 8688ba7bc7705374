/*
 * Dialog that lists relations from RelationExporterFormController as a tree, lets the user pick
 * leaf relations and an .xlsx path, and hands both to the controller for export. On Load,
 * DisplayRelations builds the tree and preselects relations flagged as selected. Selection and
 * filename changes then keep Export enabled only while a leaf is selected and the target folder
 * exists. Export turns the selected nodes back into Relation objects in the controller's
 * RelationsToExport list, stores the folder in Globals.ExportDir and calls Export2Excel.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using CynoDor.Exporter.Controller;
using CynoDor.Exporter.Models;
using CynoDor.Exporter.Models.Model;
using CynoDor.Project.Contracts;
using CynoDor.Shared.Error;
using CynoDor.Shared.Tools;
using Infragistics.Win.UltraWinTree;
using Message = CynoDor.Shared.Error.Message;
using MessageBox = CynoDor.Shared.Tools.MessageBox;

namespace CynoDor.Exporter.Views
{
    public partial class RelationExporterForm : Form
    {
        /// <summary>
        /// Created on first use by ExportController; read it through that property rather than this
        /// field.
        /// </summary>
        private RelationExporterFormController _myController;

        private IContainer components;
        internal Button btnClose;
        private UltraTree cntRelations;
        internal Button btnExport;
        internal TableLayoutPanel tlpForm;
        internal TableLayoutPanel tlpButtons;
        internal TableLayoutPanel tlpPath;
        internal Button btnSaveFileDialog;
        internal TextBox txtFilename;
        internal SaveFileDialog cntSaveFileDialog;
        internal Label LblPfad;

        public RelationExporterForm()
        {
            try
            {
                InitializeComponent();

                // Handlers are attached after InitializeComponent because the controls exist only
                // from then on; any failure during construction is shown as a message instead of
                // leaving the constructor.
                HelpButtonClicked += (sender, e) => Help();
                Load += (x, y) => Init();
                btnExport.Click += (x, y) => Export();
                btnSaveFileDialog.Click += (x, y) => SelectFile();
                btnClose.Click += (x, y) => Close();
                cntRelations.AfterSelect += RelationsSelected;
                txtFilename.TextChanged += FilenameTextChanged;
                new ToolTip().SetToolTip(btnExport, Properties.Resources.XlsxFormat);
            }
            catch (Exception ex1)
            {
                new Message().Show(ex1);
            }
        }

        /// <summary>
        /// Lazily creates one controller per form, so listing and exporting go through the same
        /// instance.
        /// </summary>
        public RelationExporterFormController ExportController => _myController ?? (_myController = new RelationExporterFormController());

        #region Properties

        /// <summary>
        /// False for an empty text box or when the directory part of the text does not exist; the
        /// check is redone on every read.
        /// </summary>
        public bool Directoryexists => !string.IsNullOrEmpty(txtFilename.Text) && DirectoryOfFileExists(txtFilename.Text);

        /// <summary>
        /// Path.GetDirectoryName throws ArgumentException for malformed paths, which is reported as
        /// a missing directory.
        /// </summary>
        private static bool DirectoryOfFileExists(string fileName)
        {
            try
            {
                return Directory.Exists(Path.GetDirectoryName(fileName));
            }
            catch (ArgumentException)
            {
                return false;
            }
        }


        #endregion

        #region Methods/Private

        private void DisplayRelations()
        {
            // Both buttons start disabled and are enabled below only if at least one relation
            // arrives preselected.
            btnExport.Enabled = false;
            btnSaveFileDialog.Enabled = false;

            var rootRelations = new List<Relation>();
            RelationCollection groupRelations = ExportController.GetRelationsByGroup();
            // Ungrouped relations come first, then groups in ordinal order; within a group,
            // relations without an alias come before aliased ones, which are ordered by alias.
            // Example: groups "B", "A" and an ungrouped one sort as ungrouped, A, B.
            groupRelations.Sort((x, y) =>
            {
                if (string.IsNullOrEmpty(x.Group) && string.IsNullOrEmpty(y.Group)) return 0;
                if (string.IsNullOrEmpty(x.Group)) return -1;
                if (string.IsNullOrEmpty(y.Group)) return 1;
                if (x.Group != y.Group)
                    return string.Compare(x.Group, y.Group, StringComparison.Ordinal);
                if (!string.IsNullOrEmpty(x.Alias) || !string.IsNullOrEmpty(y.Alias))
                {
                    if (string.IsNullOrEmpty(x.Alias)) return -1;
                    if (string.IsNullOrEmpty(y.Alias)) return 1;
                    return string.Compare(x.Alias, y.Alias, StringComparison.Ordinal);
                }

                return 0;
            });

            foreach (var item in groupRelations)
            {
                if (string.IsNullOrEmpty(item.Group))
                {
                    rootRelations.Add(item);
                    continue;
                }

                // A group node keyed by the group name is created on first encounter with
                // GroupAlias as its text; each child key is group + "/" + name, which Export later
                // splits again.
                if (cntRelations.GetNodeByKey(item.Group) == null)
                    cntRelations.Nodes.Add(new UltraTreeNode(item.Group, item.GroupAlias));

                var p = cntRelations.Nodes[item.Group];
                var n = new UltraTreeNode(item.Group + "/" + item.Name, item.Alias);

                p.Nodes.Add(n);
                n.Selected = item.Selected;

                if (!item.Selected)
                    continue;

                // A preselected child expands its group so the selection is visible.
                p.Expanded = true;
                btnExport.Enabled = true;
                btnSaveFileDialog.Enabled = true;
            }

            // Ungrouped relations were held back in the first pass and are added as top-level
            // nodes only now, so they appear after all group nodes even though they sort first.
            foreach (var item in rootRelations)
            {
                var n = new UltraTreeNode(item.Name, item.Alias);
                cntRelations.Nodes.Add(n);
                n.Selected = item.Selected;

                if (!item.Selected) continue;
                btnExport.Enabled = true;
                btnSaveFileDialog.Enabled = true;
            }
        }

        /// <summary>
        /// Returns the directory of fileName only when fileName is non-null and the text box names
        /// an existing folder; otherwise Globals.ExportDir, or the user's Personal folder when that
        /// is empty.
        /// </summary>
        private string GetFilePath(string fileName = null)
        {
            // Directoryexists tests txtFilename.Text, not the fileName argument.
            if (fileName != null & Directoryexists)
                return Path.GetDirectoryName(fileName);

            var personal = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            var cfgPath = Globals.ExportDir;
            return string.IsNullOrEmpty(cfgPath) ? personal : cfgPath;
        }

        private void Init()
        {
            try
            {
                // A failure while loading the relations leaves nothing to pick, so the error is
                // shown and the form closes.
                DisplayRelations();
            }
            catch (Exception ex1)
            {
                new Message().Show(ex1);
                Close();
            }
        }

        private void SelectFile()
        {
            cntSaveFileDialog.Filter = "Xlsx File|*.xlsx";
            cntSaveFileDialog.Title = "Speichern unter";
            // The dialog opens in the folder of the current text and offers its name without
            // extension; cancelling leaves the text box unchanged.
            cntSaveFileDialog.InitialDirectory = GetFilePath(txtFilename.Text);
            cntSaveFileDialog.FileName = Path.GetFileNameWithoutExtension(txtFilename.Text);
            try
            {
                if (cntSaveFileDialog.ShowDialog() != DialogResult.OK) return;

                string filename = cntSaveFileDialog.FileName;
                txtFilename.Text = filename;
            }
            catch (Exception ex)
            {
                var msg = new Message();
                msg.Show(ex);
            }
        }

        private void Export()
        {
            try
            {
                string filename = txtFilename.Text;
                // The else belongs to the inner if: the existing file is deleted only after the
                // user answers Yes, and any other answer returns without exporting.
                if (File.Exists(filename))
                    if (MessageBox.ShowYesNo("Wollen Sie " + txtFilename.Text.Highlight() + " überschreiben?") != DialogResult.Yes)
                        return;
                    else
                        File.Delete(filename);
                Cursor = Cursors.WaitCursor;
                ExportController.RelationsToExport.Clear();
                // A child key is "group/name"; cutting the parent key plus the slash restores the
                // name, e.g. parent "Sales" and key "Sales/Orders" give Substring(6) = "Orders".
                // Top-level nodes keep their whole key as the name.
                foreach (UltraTreeNode x in cntRelations.SelectedNodes)
                    ExportController.RelationsToExport.Add(x.Parent == null
                        ? new Relation(x.Key, x.Text)
                        : new Relation(x.Key.Substring(x.Parent.Key.Length + 1), x.Text));

                // The chosen folder becomes the default that GetFilePath offers the next time.
                Globals.ExportDir = !string.IsNullOrEmpty(filename)
                    ? new FileInfo(filename).DirectoryName
                    : Environment.GetFolderPath(Environment.SpecialFolder.Personal);

                ExportController.Export2Excel(filename);
            }
            catch (Exception ex1)
            {
                var msg = new Message();
                msg.Show(ex1);
            }
            finally
            {
                // Runs on every exit from the try, including a declined overwrite, so relations
                // must be selected again after each attempt.
                cntRelations.SelectedNodes.Clear();
                Cursor = Cursors.Default;
            }
        }


        /// <summary>
        /// Nodes with children are group nodes; they are deselected as soon as they are picked and
        /// removed from the count, so only leaf relations reach Export.
        /// </summary>
        private void RelationsSelected(object sender, SelectEventArgs e)
        {
            var selectedNodeCount = cntRelations.SelectedNodes.Count;
            foreach (UltraTreeNode node in e.NewSelections)
            {
                if (node.Nodes.Count <= 0)
                    continue;
                node.Selected = false;
                selectedNodeCount--;
            }

            // Export also needs an existing target folder, while choosing a file needs only a
            // selection.
            btnExport.Enabled = selectedNodeCount > 0 & Directoryexists;
            btnSaveFileDialog.Enabled = selectedNodeCount > 0;
        }

        private void FilenameTextChanged(object sender, EventArgs e)
        {
            // Same rule as in RelationsSelected, rechecked whenever the path is typed or set by
            // SelectFile.
            btnExport.Enabled = cntRelations.SelectedNodes.Count > 0 & Directoryexists;
        }

        #endregion

        #region Methods/Public

        public string GetFileName()
        {
            // Proposes a path in the folder from GetFilePath() with base name "Export" and
            // extension xlsx, leaving the search for a free name to InOut.GetNextFreeFileName.
            return InOut.GetNextFreeFileName(Path.Combine(GetFilePath(), "Export"), "xlsx", true);
        }

        #endregion

        #region überschriebene Funktionen

        /// <summary>
        /// Returns true so ProcessCmdKey treats F1 as handled.
        /// </summary>
        private bool Help()
        {
            Globals.Info.ShowHelp(20063, "Project");
            return true;
        }

        protected override bool ProcessCmdKey(ref System.Windows.Forms.Message msg, Keys keyData)
        {
            try
            {
                // F1 and F2 are consumed here; every other key, and a key whose handling threw,
                // goes on to the base implementation.
                switch (keyData)
                {
                    case Keys.F1:
                        if (Help())
                            return true;
                        break;
                    case Keys.F2:
                        var sb = new StringBuilder();
                        var entryAssembly = AssemblyInfo.GetEntryAssembly();
                        sb.AppendLine("AssemblyName:  " + entryAssembly.GetName2());
                        // The file date is optional in the report; any error reading it is ignored
                        // and the remaining lines are still shown.
                        try
                        {
                            var fileName = entryAssembly.Location;
                            if (File.Exists(fileName))
                            {
                                var fi = new FileInfo(fileName);
                                sb.AppendLine($"AssemblyDate:  {fi.LastWriteTime}");
                            }
                        }
                        catch (Exception)
                        {
                        }
                        sb.AppendLine("Version:       " + entryAssembly.GetFileVersion());
                        sb.AppendLine("DirectoryPath: " + entryAssembly.GetDirectoryName());
                        MessageBox.ShowInfo(sb.ToString());
                        return true;
                }
            }
            catch (Exception ex)
            {
                Globals.Info.Message.Show(ex);
            }

            return base.ProcessCmdKey(ref msg, keyData);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        #endregion
    }
}
