/*
 * Shows an UltraPrintDocument in a print preview with German toolbar captions, a bordered footer
 * and a restricted page-setup dialog. Each constructor first wires the Layout and page-setup
 * handlers, then lets InitializeComponent build the document and footer, and finally measures the
 * page with InitPageSettings. The Document* values are therefore based on the document actually
 * previewed. Subclasses read those values to place their content and call ResetPageSettings after
 * changing page settings.
 */
using CynoDor.Fehler;
using Infragistics.Win.Printing;
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Drawing.Printing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Infragistics.Win.UltraWinToolbars;

namespace CynoDor.Win.Dialogs
{
    [ComVisible(false)]
    public class BasePrintDLG : UltraPrintPreviewDialog
    {

        protected BasePrintDLG() : base()
        {
            Layout += BasePrintDLG_Layout;
            PageSetupDialogDisplaying += BasePrintDLG_PageSetupDialogDisplaying;

            UltraPrintDocument1 = new UltraPrintDocument();
            InitializeComponent();

            // InitDocument has to run before InitPageSettings, because the measured width and
            // height subtract the right and bottom margins it sets.
            InitDocument();
            InitPageSettings();
        }

        /// <summary>
        /// This overload shows the passed document (its own one when none is passed) and skips InitDocument,
        /// so the default margins stay as the printer reports them.
        /// </summary>
        protected BasePrintDLG(UltraPrintDocument document) : base()
        {
            Layout += BasePrintDLG_Layout;
            PageSetupDialogDisplaying += BasePrintDLG_PageSetupDialogDisplaying;

            UltraPrintDocument1 = new UltraPrintDocument();
            InitializeComponent();
            // A passed document replaces the one InitializeComponent built, including that one's
            // footer setup, and becomes the previewed document. With null, the built-in document
            // and its footer stay.
            if (document != null)
            {
                UltraPrintDocument1 = document;
                Document = UltraPrintDocument1;
            }

            // This runs after the swap, so the Document* values describe the passed document's own
            // page settings.
            InitPageSettings();
        }

        /// <summary>
        /// Margins are in hundredths of an inch: no top margin, half an inch at the bottom and 0.4
        /// inch on each side.
        /// </summary>
        private void InitDocument()
        {
            UltraPrintDocument1.DefaultPageSettings.Margins.Top = 0;
            UltraPrintDocument1.DefaultPageSettings.Margins.Bottom = 50;
            UltraPrintDocument1.DefaultPageSettings.Margins.Left = 40;
            UltraPrintDocument1.DefaultPageSettings.Margins.Right = 40;
        }


        /// <summary>
        /// Derives the usable size and origin from the default page settings, in hundredths of an
        /// inch. In landscape, the printable area's width and height are swapped before use.
        /// </summary>
        private void InitPageSettings()
        {
            // Without a usable printer, reading the page settings can throw
            // InvalidPrinterException, which is swallowed. Fields not yet assigned keep their
            // previous values, which are zero right after construction.
            try
            {
                PageSettings settings = UltraPrintDocument1.DefaultPageSettings;
                if (UltraPrintDocument1.DefaultPageSettings.Landscape)
                {
                    mInnerHeight = (int)Math.Round((double)settings.PrintableArea.Width);
                    mInnerWidth = (int)Math.Round((double)settings.PrintableArea.Height);
                }
                else
                {
                    mInnerWidth = (int)Math.Round((double)settings.PrintableArea.Width);
                    mInnerHeight = (int)Math.Round((double)settings.PrintableArea.Height);
                }
                mLeft = settings.Margins.Left;
                mTop = settings.Margins.Top;

                // Only the part of the bottom and right margins beyond 30 is taken off, and left
                // and top are not subtracted. With a printable area of 800 by 1050 and the
                // InitDocument margins, the height becomes 1050 - (50 - 30) = 1030 and the width
                // 800 - (40 - 30) = 790. A margin under 30 enlarges the size instead.
                mInnerHeight -= settings.Margins.Bottom - 30;
                mInnerWidth -= settings.Margins.Right - 30;

                settings = null;
            }
            catch (InvalidPrinterException)
            {
            }
        }

        /// <summary>
        /// These are set only by InitPageSettings and exposed read-only through the protected
        /// Document* properties.
        /// </summary>
        private int mInnerWidth;
        private int mInnerHeight;
        private int mLeft;
        private int mTop;

        protected int DocumentLeft
        {
            get
            {
                return mLeft;
            }
        }

        protected int DocumentTop
        {
            get
            {
                return mTop;
            }
        }

        protected int DocumentHeight
        {
            get
            {
                return mInnerHeight;
            }
        }

        protected int DocumentWidth
        {
            get
            {
                return mInnerWidth;
            }
        }

        [AccessedThroughProperty("UltraPrintDocument1")]
        private UltraPrintDocument _UltraPrintDocument1;

        private IContainer components;

        protected virtual UltraPrintDocument UltraPrintDocument1
        {
            get
            {
                return _UltraPrintDocument1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _UltraPrintDocument1 = value;
            }
        }

        /// <summary>
        /// Puts the document into the components container and gives its footer a solid top border
        /// with texts on the left and right. It then makes the document the previewed one and hides
        /// the icon, status bar and thumbnail area.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            UltraPrintDocument1 = new UltraPrintDocument(components);
            SuspendLayout();
            ((PageSection)UltraPrintDocument1.Footer).BorderSides = Border3DSide.Top;
            ((PageSection)UltraPrintDocument1.Footer).BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid;
            ((PageSection)UltraPrintDocument1.Footer).Margins.Right = 10;
            UltraPrintDocument1.Footer.TextLeft = "[Date Printed]";
            UltraPrintDocument1.Footer.TextRight = "Seite [Page #]";
            Document = UltraPrintDocument1;
            Name = "BasePrintDLG";
            ShowIcon = false;
            StatusBarVisible = false;
            ThumbnailAreaVisible = false;
            UseAntiAlias = true;
            ResumeLayout(false);
        }

        /// <summary>
        /// Runs on every layout pass, so the relabelling must stay repeatable, and it does nothing
        /// while no document is set. The tools live in the toolbars manager, so the first dock area
        /// found is enough and the loop breaks after it.
        /// </summary>
        private void BasePrintDLG_Layout(object sender, LayoutEventArgs e)
        {

            // If any lookup in the pass throws, the error is shown via Fehler.Message.Show, and
            // the tools not yet reached keep their defaults.
            try
            {
                if (Document != null)
                {
                    Text = "Druckvorschau " + Document.DocumentName;
                    foreach (Control ctl in Controls)
                    {
                        if (ctl is UltraToolbarsDockArea)
                        {
                            UltraToolbarsManager mgrToolbar = ((UltraToolbarsDockArea)ctl).ToolbarsManager;

                            mgrToolbar.ShowQuickCustomizeButton = false;

                            // Main toolbar
                            ModifyTool(mgrToolbar, "File", "&Datei", "Vorschau");
                            ModifyTool(mgrToolbar, "Print", "Drucken", "Drucken");
                            ModifyTool(mgrToolbar, "Page Setup", "&Seite einrichten", "Seite einrichten");
                            ModifyTool(mgrToolbar, "Exit", "&Beenden", "Beenden");
                            ModifyTool(mgrToolbar, "View", "&Ansicht", "Ansicht");
                            HideTool(mgrToolbar, "Thumbnails");
                            ModifyTool(mgrToolbar, "Zoom In", "&Vergrößern", "Vergrößern");
                            ModifyTool(mgrToolbar, "Zoom Out", "V&erkleinern", "Verkleinern");
                            ModifyTool(mgrToolbar, "Whole Page", "F&ensterhöhe", "Fensterhöhe");
                            HideTool(mgrToolbar, "Margin Width");
                            ModifyTool(mgrToolbar, "Page Width", "&Fensterbreite", "Fensterbreite");
                            HideTool(mgrToolbar, "Go To");
                            ModifyTool(mgrToolbar, "Tools", "Werkzeu&ge", "Werkzeuge");
                            ModifyTool(mgrToolbar, "Hand Tool", "&Hand-Werkzeug", "Hand-Werkzeug");
                            ModifyTool(mgrToolbar, "Snapshot Tool", "&Schnappschuss-Werkzeug", "Schnappschuss-Werkzeug");
                            ModifyTool(mgrToolbar, "Dynamic Zoom Tool", "&Dynamischer Zoom", "Dynamischer Zoom");
                            ModifyTool(mgrToolbar, "Zoom In Tool", "&Vergrößern", "Vergrößern");
                            ModifyTool(mgrToolbar, "Zoom Out Tool", "V&erkleinern", "Verkleinern");

                            // Floating Navigation Toolbar
                            ModifyTool(mgrToolbar, "Continuous", "Fortlaufend", "Fortlaufend");
                            ModifyTool(mgrToolbar, "Page Layout", "Seiten&layout", "Seitenlayout");

                            // Go To
                            ModifyTool(mgrToolbar, "Go To", "Gehe Zu", "Gehe Zu");
                            ModifyTool(mgrToolbar, "First Page", "Erste Seite", "Erste Seite");
                            ModifyTool(mgrToolbar, "Previous Page", "Vorherige Seite", "Vorherige Seite");
                            ModifyTool(mgrToolbar, "Current Page", "Aktuelle Seite", "Aktuelle Seite");
                            ModifyTool(mgrToolbar, "Next Page", "Nächste Seite", "Nächste Seite");
                            ModifyTool(mgrToolbar, "Last Page", "Letzte Seite", "Letzte Seite");

                            // Zoom In/Out
                            ModifyTool(mgrToolbar, "Zoom Increments", "Zoomstufen", "Zoomstufen");

                            // Pages/Thumbnails
                            ModifyTool(mgrToolbar, "Reduce Page Thumbnails", "Miniaturansicht verkleinern", "Miniaturansicht verkleinern");
                            ModifyTool(mgrToolbar, "Enlarge Page Thumbnails", "Miniaturansicht vergrößern", "Miniaturansicht vergrößern");
                            ModifyTool(mgrToolbar, "Thumbnails", "Miniaturansicht", "Miniaturansicht");

                            // Close Preview
                            ModifyTool(mgrToolbar, "ClosePreview", "&Schließen", "Schließen");

                            // Not used
                            HideTool(mgrToolbar, "Previous View");
                            HideTool(mgrToolbar, "Next View");

                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        private void BasePrintDLG_PageSetupDialogDisplaying(object sender, PageSetupDialogDisplayingEventArgs e)
        {
            try
            {
                // Removes the network button and lets the dialog convert margins shown in
                // millimetres to and from hundredths of an inch.
                e.Dialog.ShowNetwork = false;
                e.Dialog.EnableMetric = true;
            }
            catch (Exception ex)
            {
                Fehler.Message.Show(ex);
            }
        }

        /// <summary>
        /// Nothing else refreshes the Document* values after construction, so subclasses call this
        /// after changing orientation, paper or margins.
        /// </summary>
        protected void ResetPageSettings()
        {
            InitPageSettings();
        }

        /// <summary>
        /// Setting SharedProps hides the tool everywhere the manager shows it.
        /// </summary>
        private void HideTool(UltraToolbarsManager utbManager, string toolName)
        {
            utbManager.Tools[toolName].SharedProps.Visible = false;
        }

        /// <summary>
        /// The same text goes to the status bar and the tooltip; an ampersand in a caption marks
        /// its access key.
        /// </summary>
        private void ModifyTool(UltraToolbarsManager utbManager, string toolName, string caption, string toolTip)
        {
            utbManager.Tools[toolName].SharedProps.Caption = caption;
            utbManager.Tools[toolName].SharedProps.StatusText = toolTip;
            utbManager.Tools[toolName].SharedProps.ToolTipText = toolTip;
        }
    }
}
