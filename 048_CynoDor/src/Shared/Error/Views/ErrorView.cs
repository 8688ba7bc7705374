/*
 * Error dialog built on WarningView: it shows an Info's message without a stack trace, puts the
 * full stack text in the details, hides the cancel option, and opens the protocol file when the
 * user presses F1 or clicks the image.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;

using CynoDor.Contracts;
using CynoDor.Shared.Tools;
using CynoDor.Shared.Error.Base;

namespace CynoDor.Shared.Error.Views
{
    internal class ErrorView : WarningView   
    {

        #region ctor & dtor

        public ErrorView()
        {
            KeyDown += ErrorDlgKeyUp;
            PbImage.Click += PbImageClick;
            ShowCancel = false;
        }

        #endregion

        #region public members

        public Info Info { set { SetInfo(value); } }

        [DefaultValue("")]
        public string ProtocolFile { get; set; }

        #endregion

        #region private methods

        private void PbImageClick(object sender, EventArgs e)
        {
            OpenProtocol();
        }

        private void ErrorDlgKeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode != Keys.F1)
                return;

            OpenProtocol();
            // Marking F1 handled stops the key from being processed further.
            e.Handled = true;
        }

        private void OpenProtocol()
        {
            // With no protocol path set, F1 and the image click do nothing; otherwise the path is
            // passed to Process.Start.
            if (String.IsNullOrEmpty(ProtocolFile))
                return;

            Process.Start(ProtocolFile);

        }

        #endregion

        #region private methods

        private void SetInfo(Info info)
        {
            if (info == null)
                return;

            Message = info.GetMessage(Info.StackDetail.None);
            Details = info.GetMessage(Info.StackDetail.Full);
        }

        #endregion

    }
}
