/*
 * Button with an Infragistics Appearance whose image is picked through the PicIndex enum. The
 * constructor gives it a fresh Appearance with image 0, white as the transparent colour and a
 * padding of 1 by 0. Setting StandardImage afterwards swaps in the matching bitmap from the
 * project resources. Derived buttons such as HelpButton replace the Appearance and then set
 * StandardImage in their own InitializeComponent.
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Bilder = CynoDor.Resources.Resources;
using Fehler = CynoDor.Fehler;

namespace CynoDor.Win.Controls
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class PictureButton : Button
	{
		
		/// <summary>
		/// Runs the parameterless constructor first, then registers the button with the given
		/// container, if any, so that disposing the container disposes this button along with its
		/// other components.
		/// </summary>
		[DebuggerNonUserCode()]
		public PictureButton(System.ComponentModel.IContainer container) : this()
		{
            //Erforderlich für die Unterstützung des Windows.Forms-Komponenten-Designers
            if (container != null)
            {
                container.Add(this);
            }
        }
		
		
        /// <summary>
        /// Derived buttons call this constructor first, so these settings are in place before their
        /// own setup runs.
        /// </summary>
        [DebuggerNonUserCode()]
        public PictureButton() {
            //Dieser Aufruf ist für den Windows.Forms-Komponenten-Designer erforderlich.
            InitializeComponent();
        }
		
		//Die Komponente überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			// The finally block makes sure base.Dispose still runs if disposing the component
			// container throws.
			try {
                if (disposing && components != null) {
                    components.Dispose();
                }
            } finally {
				base.Dispose(disposing);
            }
		}
		
		//Für Windows.Forms Class Composition Designer erforderlich
		private System.ComponentModel.IContainer components;
		
		//Hinweis: Die folgende Prozedur ist für den Windows.Forms Class Designer erforderlich.
		//Das Ändern ist mit dem Windows.Forms Class Designer möglich.  
		//Das Ändern mit dem Code-Editor ist nicht möglich.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            ((System.Windows.Forms.Control)this).SuspendLayout();
            appearance1.Image = 0;
            base.Appearance = appearance1;
            base.ImageTransparentColor = Color.White;
            base.Padding = new Size(1, 0);
            ((System.Windows.Forms.Control)this).ResumeLayout(false);
        }
		
    	#region "Methods und Properties"
    	
		/// <summary>
		/// Values from Add = 0 on are consecutive: CynoDor is 20, Excel 21, Directory 31, User 32
		/// and UserGroup 33. These match the named keys in the shared button image list. HelpButton
		/// assigns a member directly as Appearance.Image. Inserting a member shifts every later
		/// number.
		/// </summary>
		public enum PicIndex
		{
			/// <summary>
			/// Not an image position; StandardImage turns it into no image at all.
			/// </summary>
			None = -1,
			Add = 0,
			Edit,
			Delete,
			Up,
			Down,
			DropDown,
			Help,
			Kartei,
			Print,
			Report,
			RunFile,
			Tables,
			Video,
			ZoomIn,
			ZoomOut,
            ShowInMap,
            GotoStart,
            GotoPrev,
            GotoNext,
            GotoEnd,
            CynoDor,
			Excel,
			Save,
			Historie,
			Layer,
			Group,
			Search,
			Adress,
            Document,
            ShowDocument,
            Info,
            Directory,
            User,
            UserGroup,
            Copy,
            Pdf,
            Word
		}
        

        /// <summary>
        /// Write-only: there is no getter, so the chosen value is not stored and can't be read
        /// back; the current image is visible only through Appearance.Image. Each set overwrites
        /// Appearance.Image on the Appearance object current at that moment, so a later assignment
        /// of a new Appearance discards it.
        /// </summary>
        public PicIndex StandardImage
        {
			set {
				// Members are matched by name to a resource image, not by their number, so
				// reordering members does not change which bitmap is picked here; it only affects
				// code that uses the numbers as list positions.
				switch (value){
                    case PicIndex.None:
                        // Only the image is dropped; the Appearance object and its other settings
                        // stay in place.
                        Appearance.Image = null;
						break;
                    case PicIndex.Add:
                        Appearance.Image = Bilder.Add1;
						break;
                    case PicIndex.Edit:
                        Appearance.Image = Bilder.edit;
						break;
                    case PicIndex.Delete:
                        Appearance.Image = Bilder.delete;
						break;
                    case PicIndex.Up:
                        Appearance.Image = Bilder.up;
						break;
                    case PicIndex.Down:
                        Appearance.Image = Bilder.down;
						break;
                    case PicIndex.DropDown:
                        Appearance.Image = Bilder.DropDown;
						break;
                    case PicIndex.Help:
                        Appearance.Image = Bilder.help;
						break;
                    case PicIndex.Kartei:
                        Appearance.Image = Bilder.Kartei;
						break;
                    case PicIndex.Print:
                        Appearance.Image = Bilder.Print;
						break;
                    case PicIndex.Report:
                        Appearance.Image = Bilder.Report1;
						break;
                    case PicIndex.RunFile:
                        Appearance.Image = Bilder.RunFile;
						break;
                    case PicIndex.Tables:
                        Appearance.Image = Bilder.table;
						break;
                    case PicIndex.Video:
                        Appearance.Image = Bilder.Video;
						break;
                    case PicIndex.ZoomIn:
                        Appearance.Image = Bilder.ZoomIn;
						break;
                    case PicIndex.ZoomOut:
                        Appearance.Image = Bilder.ZoomOut;
						break;
                    case PicIndex.ShowInMap:
                        Appearance.Image = Bilder.ShowInMap;
						break;
                    case PicIndex.GotoStart:
                        Appearance.Image = Bilder.resultset_first;
						break;
                    case PicIndex.GotoPrev:
                        Appearance.Image = Bilder.resultset_previous;
						break;
                    case PicIndex.GotoNext:
                        Appearance.Image = Bilder.resultset_next;
						break;
                    case PicIndex.GotoEnd:
                        Appearance.Image = Bilder.resultset_last;
						break;
                    case PicIndex.CynoDor:
                        Appearance.Image = Bilder.CynoDor_Logo;
						break;
                    case PicIndex.Excel:
                        Appearance.Image = Bilder.xlsx_png16;
						break;
                    case PicIndex.Save:
                        Appearance.Image = Bilder.save;
						break;
                    case PicIndex.Historie:
                        Appearance.Image = Bilder.CynoDor_History;
						break;
					case PicIndex.Layer:
						Appearance.Image = Bilder.layer;
						break;
					case PicIndex.Group:
						Appearance.Image = Bilder.layergroup;
						break;
					case PicIndex.Search:
						Appearance.Image = Bilder.Search;
						break;
					case PicIndex.Adress:
						Appearance.Image = Bilder.Adress;
						break;
					case PicIndex.Document:
						Appearance.Image = Bilder.Document;
						break;
					case PicIndex.ShowDocument:
						Appearance.Image = Bilder.ShowDocument;
						break;
					case PicIndex.Info:
						Appearance.Image = Bilder.info;
						break;
					case PicIndex.Directory:
						Appearance.Image = Bilder.CynoDor_OpenDirectory;
						break;
					case PicIndex.User:
						Appearance.Image = Bilder.CynoDor_User;
						break;
					case PicIndex.UserGroup:
						Appearance.Image = Bilder.CynoDor_Usergroup;
						break;
					case PicIndex.Copy:
						Appearance.Image = Bilder.copy;
						break;
					case PicIndex.Pdf:
						Appearance.Image = Bilder.pdf_png16;
						break;
					case PicIndex.Word:
						Appearance.Image = Bilder.docx_png16;
						break;
					// Any value outside the enum, such as (PicIndex)99, lands here and clears the
					// image just as None does.
					default:
                        Appearance.Image = null;
						break;
					
				}
			}
		}
		#endregion
	}
}
