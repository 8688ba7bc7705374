/*
 * Error dialog built on WarningView. Assigning an Info fills the short message and the full-detail
 * text, and the Cancel button is hidden. Pressing F1 or clicking the icon opens ProtocolFile with
 * its associated program.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using CynoDor.Shared.Error.Base;

namespace CynoDor.Shared.Error.Views
{
    internal class ErrorView : WarningView
    {
        public Info Info
        {
            set
            {
                // A null Info leaves the previously shown texts untouched.
                if (value == null)
                    return;

                Message = value.GetMessage(Info.StackDetail.None);
                Details = value.GetMessage(Info.StackDetail.Full);
            }
        }

        [DefaultValue("")]
        public string ProtocolFile { get; set; }

        public ErrorView()
        {
            KeyDown += ErrorDlgKeyUp;
            PbImage.Click += PbImageClick;
            ShowCancel = false;
        }

        private void PbImageClick(object sender, EventArgs e)
        {
            OpenProtocol();
        }

        private void ErrorDlgKeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode != Keys.F1)
                return;
            OpenProtocol();
            e.Handled = true;
        }

        private void OpenProtocol()
        {
            // With no ProtocolFile set, F1 and icon clicks do nothing.
            if (string.IsNullOrEmpty(ProtocolFile))
                return;
            Process.Start(ProtocolFile);
        }
    }
}
