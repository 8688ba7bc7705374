using CynoDor.SharedUI.ViewModel;

namespace CynoDor.ProjectX.TableEdit.ViewModels
{
    /// <summary>
    /// Window model of the table browser (EntryPoints.ShowTablebrowser): the table it shows by name
    /// </summary>
    public class TableEditViewModel : BaseWindowViewModel
    {
        private string _tableName;

        public string TableName
        {
            get { return _tableName; }
            set
            {
                if (_tableName == value) return;
                _tableName = value;
                DisplayName = value;
                NotifyOfPropertyChange(nameof(TableName));
            }
        }
    }
}
