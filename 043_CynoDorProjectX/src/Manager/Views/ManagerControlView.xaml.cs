/*
 * Loads the manager control and gives its macro text box the shared "CynoDor" syntax highlighter,
 * registering it once in the global HighlighterManager. Errors are shown rather than thrown.
 */
using System;
using AurelienRibon.Ui.SyntaxHighlightBox;
using CynoDor.ProjectX.Manager.Controls;
using System.Windows.Controls;

namespace CynoDor.ProjectX.Manager.Views
{
    /// <summary>
    ///     Interaction logic for ManagerControlView.xaml
    /// </summary>
    public partial class ManagerControlView : UserControl
    {
        public ManagerControlView()
        {
            InitializeComponent();

            try
            {
                // Checking the key first lets later instances reuse the registered highlighter
                // instead of adding the same key twice.
                if (!HighlighterManager.Instance.Highlighters.ContainsKey("CynoDor"))
                    HighlighterManager.Instance.Highlighters.Add("CynoDor", new SyntaxHighlighter());
                this.CurrentMakroText.CurrentHighlighter = HighlighterManager.Instance.Highlighters["CynoDor"];
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }
    }
}
