using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace CynoDor.Project.Contracts.DataTypes.Search
{
    /// <summary>
    /// Basis der Suchtypen: die Setter melden ihre Änderung selbst über <see cref="RaisePropertyChanged"/>.
    /// </summary>
    public class NotifyChanged : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
