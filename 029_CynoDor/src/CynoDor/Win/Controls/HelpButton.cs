/*
 * A PictureButton that opens help when clicked. The base constructor runs first, then Click is
 * wired, and this class's InitializeComponent gives it a new Appearance and sets StandardImage to
 * Help, so the help bitmap replaces the enum value assigned as the image. In the click handler,
 * the file name, topic and version decide whether a file is started, help is shown or nothing
 * happens, and any failure is shown through Fehler.Message.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using Microsoft.VisualBasic;
using Fehler = CynoDor.Fehler;
using CynoDor.Win.My;

namespace CynoDor.Win.Controls
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class HelpButton : PictureButton
	{
		
		[DebuggerNonUserCode()]
		public HelpButton(System.ComponentModel.IContainer container) : this()
		{
            //Erforderlich für die Unterstützung des Windows.Forms-Komponenten-Designers
            if (container != null)
            {
                container.Add(this);
            }
        }
		
		
		int _TopicID;
		string _HelpFileName;
		int _Version;
		Help _help;
		

        [DebuggerNonUserCode()]
        public HelpButton() {
            this.Click += new EventHandler(HelpButton_Click);
            //Dieser Aufruf ist für den Windows.Forms-Komponenten-Designer erforderlich.
            InitializeComponent();
        }
		
		//Die Komponente überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			// The null check matters here: this class's InitializeComponent never assigns its own
			// components field.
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
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            ((System.Windows.Forms.Control)this).SuspendLayout();
            appearance1.Image = PictureButton.PicIndex.Help;
            base.Appearance = appearance1;
            StandardImage = PictureButton.PicIndex.Help;
            ((System.Windows.Forms.Control)this).ResumeLayout(false);
        }
		
		public int TopicID {
			get { return _TopicID; }
			set { _TopicID = value; }
		}
		
		public string HelpFileName {
			get { return _HelpFileName; }
			set { _HelpFileName = value; }
		}
		
		public int Version {
			get { return _Version; }
			set { _Version = value; }
		}
		
		public string HelpDirectory {
			get { return Help.HelpDirectory; }
			set { Help.HelpDirectory = value; }
		}
		
		private Help Help {
			get {
				// Created on first use of either the getter or the setter of HelpDirectory, so
				// that property always goes through one instance per button.
				if (_help == null) {
                    _help = new Help();
                }
                return _help;
			}
		}
		
		private void HelpButton_Click(object sender, EventArgs e)
		{
			try {
				if (!string.IsNullOrEmpty(HelpFileName)) {
                    // The comparison ignores case through ToLower: "Manual.HLP" yields ".hlp" and
                    // throws, and the catch below turns that into a message.
                    if (string.CompareOrdinal(Path.GetExtension(HelpFileName).ToLower(), ".hlp") == 0) {
                        throw new Exception("Hilfen im hlp Format werden nicht mehr unterstützt.");
                    } else {
                        if (File.Exists(HelpFileName)) {
                            Process.Start(HelpFileName);
                        } else if (TopicID > 0 | Version > 0) {
                            Help.ShowHelp(HelpFileName, TopicID, Version);
                        }
                    }
                } else if (TopicID > 0 | Version > 0) {
                    Help.ShowHelp(HelpFileName, TopicID, Version);
                }
			} catch (Exception ex) {
				Fehler.Message.Show(ex);
			}
		}
	}
}
