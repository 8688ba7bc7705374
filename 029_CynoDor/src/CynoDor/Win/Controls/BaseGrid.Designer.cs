namespace CynoDor.Win.Controls
{
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using Infragistics.Win.Misc;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinGrid;
    using System.Windows.Forms;
    using CynoDor;
    using CynoDor.Win.Controls;
    using Appearance = Infragistics.Win.Appearance;

    [DesignerGenerated, ComVisible(false)]
    public partial class BaseGrid : UserControl
    {
        // Fields
        private IContainer components;
        private UltraGrid _Grid;
        private ContextMenuStrip _ContextMenuStrp;
        private ToolStripMenuItem _TsmNew;
        private ToolStripMenuItem _TsmEdit;
        private ToolStripMenuItem _TsmDelete;
        private PictureButton _ButtonAdd;
        public delegate void AddEventEventHandler(string ctlSelectionName);

        public delegate void AfterRowSelectEventHandler(UltraGridRow aktiveRow);

        public delegate void ClickCellButtonEventHandler(object sender, CellEventArgs e);

        public delegate void DeleteEventEventHandler(int index);

        public delegate void EditEventEventHandler(int index, string columnKey, string ctlSelectionName);

        public delegate void IndexSelectedEventEventHandler(int index, bool ctlIsActive);

        public delegate void InitializeLayoutActiveRowEventHandler(ref Appearance activeRowApp, ref Color activeRowBackColor);
        // Events
        public event AddEventEventHandler AddEvent
        {
            add
            {
                this.AddEventEvent = (AddEventEventHandler)Delegate.Combine(this.AddEventEvent, value);
            }
            remove
            {
                this.AddEventEvent = (AddEventEventHandler)Delegate.Remove(this.AddEventEvent, value);
            }
        }

        public event EditEventEventHandler EditEvent
        {
            add
            {
                this.EditEventEvent = (EditEventEventHandler)Delegate.Combine(this.EditEventEvent, value);
            }
            remove
            {
                this.EditEventEvent = (EditEventEventHandler)Delegate.Remove(this.EditEventEvent, value);
            }
        }

        public event DeleteEventEventHandler DeleteEvent
        {
            add
            {
                this.DeleteEventEvent = (DeleteEventEventHandler)Delegate.Combine(this.DeleteEventEvent, value);
            }
            remove
            {
                this.DeleteEventEvent = (DeleteEventEventHandler)Delegate.Remove(this.DeleteEventEvent, value);
            }
        }

        public event IndexSelectedEventEventHandler IndexSelectedEvent
        {
            add
            {
                this.IndexSelectedEventEvent = (IndexSelectedEventEventHandler)Delegate.Combine(this.IndexSelectedEventEvent, value);
            }
            remove
            {
                this.IndexSelectedEventEvent = (IndexSelectedEventEventHandler)Delegate.Remove(this.IndexSelectedEventEvent, value);
            }
        }

        public event ClickCellButtonEventHandler ClickCellButton
        {
            add
            {
                this.ClickCellButtonEvent = (ClickCellButtonEventHandler)Delegate.Combine(this.ClickCellButtonEvent, value);
            }
            remove
            {
                this.ClickCellButtonEvent = (ClickCellButtonEventHandler)Delegate.Remove(this.ClickCellButtonEvent, value);
            }
        }

        public event AfterRowSelectEventHandler AfterRowSelect
        {
            add
            {
                this.AfterRowSelectEvent = (AfterRowSelectEventHandler)Delegate.Combine(this.AfterRowSelectEvent, value);
            }
            remove
            {
                this.AfterRowSelectEvent = (AfterRowSelectEventHandler)Delegate.Remove(this.AfterRowSelectEvent, value);
            }
        }

        public event InitializeLayoutActiveRowEventHandler InitializeLayoutActiveRow
        {
            add
            {
                this.InitializeLayoutActiveRowEvent = (InitializeLayoutActiveRowEventHandler)Delegate.Combine(this.InitializeLayoutActiveRowEvent, value);
            }
            remove
            {
                this.InitializeLayoutActiveRowEvent = (InitializeLayoutActiveRowEventHandler)Delegate.Remove(this.InitializeLayoutActiveRowEvent, value);
            }
        }

        public class Column
        {
            // Fields
            private string _Name;

            private string _Format;

            private string _alias;

            // Properties
            public string Name
            {
                get
                {
                    return this._Name;
                }
                set
                {
                    this._Name = value;
                }
            }

            public string Format
            {
                get
                {
                    return this._Format;
                }
                set
                {
                    this._Format = value;
                }
            }

            public string Alias
            {
                get
                {
                    if (!this._alias.IsNotEmpty())
                    {
                        return this.Name;
                    }
                    return this._alias;
                }
                set
                {
                    this._alias = value;
                }
            }
        }

        // Methods
        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && (this.components != null))
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new Container();
            Appearance appearance = new Appearance();
            Appearance appearance2 = new Appearance();
            Appearance appearance3 = new Appearance();
            Appearance appearance4 = new Appearance();
            Appearance appearance5 = new Appearance();
            this.Grid = new UltraGrid();
            this.ContextMenuStrp = new ContextMenuStrip(this.components);
            this.TsmNew = new ToolStripMenuItem();
            this.TsmEdit = new ToolStripMenuItem();
            this.TsmDelete = new ToolStripMenuItem();
            this.ButtonAdd = new PictureButton(this.components);
            ((ISupportInitialize)this.Grid).BeginInit();
            this.ContextMenuStrp.SuspendLayout();
            base.SuspendLayout();
            this.Grid.ContextMenuStrip = this.ContextMenuStrp;
            this.Grid.Cursor = Cursors.Hand;
            appearance.BackColor = Color.Transparent;
            appearance.BorderColor = SystemColors.ControlDark;
            this.Grid.DisplayLayout.Appearance = appearance;
            this.Grid.DisplayLayout.AutoFitStyle = AutoFitStyle.ResizeAllColumns;
            this.Grid.DisplayLayout.MaxColScrollRegions = 1;
            this.Grid.DisplayLayout.MaxRowScrollRegions = 1;
            this.Grid.DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes;
            this.Grid.DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed;
            this.Grid.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False;
            this.Grid.DisplayLayout.Override.AllowGroupBy = DefaultableBoolean.False;
            this.Grid.DisplayLayout.Override.AllowGroupMoving = AllowGroupMoving.NotAllowed;
            this.Grid.DisplayLayout.Override.AllowGroupSwapping = AllowGroupSwapping.NotAllowed;
            this.Grid.DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.False;
            this.Grid.DisplayLayout.Override.AllowRowLayoutCellSizing = RowLayoutSizing.None;
            this.Grid.DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False;
            appearance2.BorderColor = SystemColors.ControlDark;
            this.Grid.DisplayLayout.Override.CellAppearance = appearance2;
            this.Grid.DisplayLayout.Override.ColumnSizingArea = ColumnSizingArea.EntireColumn;
            this.Grid.DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortSingle;
            appearance3.BorderColor = SystemColors.ControlDark;
            this.Grid.DisplayLayout.Override.RowAppearance = appearance3;
            this.Grid.DisplayLayout.Override.RowSelectors = DefaultableBoolean.True;
            this.Grid.DisplayLayout.Override.RowSizing = RowSizing.Fixed;
            appearance4.BackColor = SystemColors.Window;
            appearance4.ForeColor = SystemColors.WindowText;
            appearance4.Image = PictureButton.PicIndex.Add;
            this.Grid.DisplayLayout.Override.SelectedRowAppearance = appearance4;
            this.Grid.DisplayLayout.Override.SelectTypeCell = SelectType.None;
            this.Grid.DisplayLayout.Override.SelectTypeCol = SelectType.None;
            this.Grid.DisplayLayout.Override.SelectTypeRow = SelectType.Single;
            this.Grid.DisplayLayout.ScrollBounds = ScrollBounds.ScrollToLastItem;
            this.Grid.Dock = DockStyle.Fill;
            this.Grid.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.Grid.Location = new Point(0, 0);
            this.Grid.Name = "Grid";
            this.Grid.Size = new Size(150, 150);
            this.Grid.TabIndex = 0x1a;
            this.Grid.Tag = "";
            this.ContextMenuStrp.Items.AddRange(new ToolStripItem[] { this.TsmNew, this.TsmEdit, this.TsmDelete });
            this.ContextMenuStrp.Name = "ContextMenuStrip1";
            this.ContextMenuStrp.Size = new Size(0x99, 0x5c);
            this.TsmNew.Name = "TsmNew";
            this.TsmNew.Size = new Size(0x98, 0x16);
            this.TsmNew.Text = "Neu";
            this.TsmEdit.Name = "TsmEdit";
            this.TsmEdit.Size = new Size(0x98, 0x16);
            this.TsmEdit.Text = "Bearbeiten";
            this.TsmDelete.Name = "TsmDelete";
            this.TsmDelete.Size = new Size(0x98, 0x16);
            this.TsmDelete.Text = "Löschen";
            appearance5.BackColor = Color.Transparent;
            appearance5.ForeColor = SystemColors.WindowText;
            appearance5.Image = PictureButton.PicIndex.Add;
            this.ButtonAdd.Appearance = appearance5;
            this.ButtonAdd.ImageSize = new Size(10, 10);
            this.ButtonAdd.ImageTransparentColor = Color.White;
            this.ButtonAdd.Location = new Point(0, 0);
            this.ButtonAdd.Name = "ButtonAdd";
            this.ButtonAdd.Padding = new Size(1, 0);
            this.ButtonAdd.ShowFocusRect = false;
            this.ButtonAdd.Size = new Size(0x12, 0x12);
            this.ButtonAdd.StandardImage = PictureButton.PicIndex.Add;
            this.ButtonAdd.TabIndex = 0x1b;
            this.ButtonAdd.UseOsThemes = DefaultableBoolean.True;
            this.Controls.Add(this.ButtonAdd);
            this.Controls.Add(this.Grid);
            this.Name = "BaseGrid";
            ((ISupportInitialize)this.Grid).EndInit();
            this.ContextMenuStrp.ResumeLayout(false);
            base.ResumeLayout(false);
        }

        public virtual UltraGrid Grid
        {
            get
            {
                return this._Grid;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                BandEventHandler handler = new BandEventHandler(this.GridAfterSortChange);
                BeforeRowsDeletedEventHandler handler2 = new BeforeRowsDeletedEventHandler(this.GridBeforeRowsDeleted);
                KeyEventHandler handler3 = new KeyEventHandler(this.GridKeyDown);
                CancelEventHandler handler4 = new CancelEventHandler(this.GridBeforeEnterEditMode);
                MouseEventHandler handler5 = new MouseEventHandler(this.GridMouseDown);
                EventHandler handler6 = new EventHandler(this.GridDoubleClick);
                EventHandler handler7 = new EventHandler(this.GridAfterRowActivate);
                InitializeLayoutEventHandler handler8 = new InitializeLayoutEventHandler(this.GridInitializeLayout);
                CellEventHandler handler9 = new CellEventHandler(this.GridClickCellButton);
                if (this._Grid != null)
                {
                    this._Grid.AfterSortChange -= handler;
                    this._Grid.BeforeRowsDeleted -= handler2;
                    this._Grid.KeyDown -= handler3;
                    this._Grid.BeforeEnterEditMode -= handler4;
                    this._Grid.MouseDown -= handler5;
                    this._Grid.DoubleClick -= handler6;
                    this._Grid.AfterRowActivate -= handler7;
                    this._Grid.InitializeLayout -= handler8;
                    this._Grid.ClickCellButton -= handler9;
                }
                this._Grid = value;
                if (this._Grid != null)
                {
                    this._Grid.AfterSortChange += handler;
                    this._Grid.BeforeRowsDeleted += handler2;
                    this._Grid.KeyDown += handler3;
                    this._Grid.BeforeEnterEditMode += handler4;
                    this._Grid.MouseDown += handler5;
                    this._Grid.DoubleClick += handler6;
                    this._Grid.AfterRowActivate += handler7;
                    this._Grid.InitializeLayout += handler8;
                    this._Grid.ClickCellButton += handler9;
                }
            }
        }

        public virtual ContextMenuStrip ContextMenuStrp
        {
            get
            {
                return this._ContextMenuStrp;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._ContextMenuStrp = value;
            }
        }

        public virtual ToolStripMenuItem TsmNew
        {
            get
            {
                return this._TsmNew;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.TsmNewClick);
                if (this._TsmNew != null)
                {
                    this._TsmNew.Click -= handler;
                }
                this._TsmNew = value;
                if (this._TsmNew != null)
                {
                    this._TsmNew.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem TsmEdit
        {
            get
            {
                return this._TsmEdit;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.TsmEditClick);
                if (this._TsmEdit != null)
                {
                    this._TsmEdit.Click -= handler;
                }
                this._TsmEdit = value;
                if (this._TsmEdit != null)
                {
                    this._TsmEdit.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem TsmDelete
        {
            get
            {
                return this._TsmDelete;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.TsmDeleteClick);
                if (this._TsmDelete != null)
                {
                    this._TsmDelete.Click -= handler;
                }
                this._TsmDelete = value;
                if (this._TsmDelete != null)
                {
                    this._TsmDelete.Click += handler;
                }
            }
        }

        public virtual PictureButton ButtonAdd
        {
            get
            {
                return this._ButtonAdd;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler handler = new EventHandler(this.PictureButtonClick);
                if (this._ButtonAdd != null)
                {
                    this._ButtonAdd.Click -= handler;
                }
                this._ButtonAdd = value;
                if (this._ButtonAdd != null)
                {
                    this._ButtonAdd.Click += handler;
                }
            }
        }
    }
}
