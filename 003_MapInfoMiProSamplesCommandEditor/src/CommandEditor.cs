using System.IO;
using MapInfo.Types;

namespace MapInfo.MiPro.Samples.CommandEditor
{
    /// <summary>
    /// The Command Editor add-in: MapInfo Pro starts it with Initialize when its .mbx loads; the MapBasic menu item
    /// calls ShowCommandEditor (through HandleCommand), which opens the dialog.
    /// </summary>
    public class CommandEditor
    {
        /// <summary>The help topic of the Command Editor dialog.</summary>
        public const int ID_HELP_CONTEXT = 0;

        private IMapInfoPro _mapInfoApplication;

        public void Initialize(IMapInfoPro mapInfoApplication, string mbxName)
        {
            _mapInfoApplication = mapInfoApplication;
            // commands.xml and MAPINFOPRO.MNU stand in MapInfo Pro's application data folder; the shortcuts of the
            // running process in its local application data folder.
            CommandEditorDialog.CurrentProcessAppDataPath = mapInfoApplication.EvalMapBasicCommand("GetFolderPath$(-1)");
            CommandEditorDialog.CurrentProcessMnuFile = Path.Combine(mapInfoApplication.EvalMapBasicCommand("GetFolderPath$(-2)"), CommandEditorDialog.MnuFile);
        }

        public bool HandleCommand(IMapInfoControl control, string functionName, params string[] parameters)
        {
            if (functionName != "ShowCommandEditor")
            {
                return false;
            }

            ShowCommandEditor();
            return true;
        }

        public void ShowCommandEditor()
        {
            new CommandEditorDialog(_mapInfoApplication).ShowDialog();
        }

        public void Unload()
        {
        }
    }
}
