using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Resources;
using CynoDor.SharedUI.Commands;
using CynoDor.SharedUI.Controls.Treeview;
using CynoDor.SharedUI.Extensions;
using Xunit;

namespace CynoDor.Tests
{
    // Mono has no PresentationCore/PresentationFramework: every class deriving from ViewModelBase
    // (tree view models, finder, navigators, assign/message-box view models), the converters,
    // validation rules and TaskDialog fail to load there. Only the WPF-free logic is tested.
    public class Part045_SharedUITests
    {
        private class Vm : INotifyPropertyChanged
        {
            private bool _ready;
            public event PropertyChangedEventHandler PropertyChanged;
            public bool Ready
            {
                get => _ready;
                set { _ready = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Ready))); }
            }
        }

        [Fact]
        public void RelayCommand_AsksThePredicate_AndPassesTheParameter()
        {
            object got = null;
            var cmd = new RelayCommand(x => got = x, x => x != null);
            Assert.False(cmd.CanExecute(null));
            Assert.True(new RelayCommand(x => { }).CanExecute(null));
            cmd.Execute("a");
            Assert.Equal("a", got);

            // A parameter of another type reaches the typed command as default(T).
            int value = -1;
            var typed = new RelayCommand<int>(x => value = x, x => x > 0);
            Assert.False(typed.CanExecute("5"));
            typed.Execute("5");
            Assert.Equal(0, value);
        }

        [Fact]
        public void ViewModelCommand_FollowsTheViewModel()
        {
            var vm = new Vm();
            var runs = 0;
            var cmd = new ViewModelCommand<Vm>(vm, x => x.Ready, x => runs++);
            var changed = 0;
            cmd.CanExecuteChanged += (s, e) => changed++;
            Assert.False(cmd.CanExecute(null));
            vm.Ready = true;
            Assert.Equal(1, changed);
            Assert.True(cmd.CanExecute(null));
            cmd.Execute(null);
            Assert.Equal(1, runs);
        }

        [Fact]
        public void LastUsedList_KeepsNewestFirst_OnceEach_WithinCapacity()
        {
            var list = new LastUsedCollection<LastUsedSearchEntry>(2);
            list.AddInitial(new LastUsedSearchEntry("stored"));
            list.Add(new LastUsedSearchEntry("a"));
            list.Add(new LastUsedSearchEntry("b"));
            Assert.Equal(new[] { "b", "a" }, list.Names);
            list.Add(new LastUsedSearchEntry("a"));
            Assert.Equal(new[] { "a", "b" }, list.Names);
            list.AddInitial(new LastUsedSearchEntry("late"));
            Assert.Equal(2, list.Count);
        }

        [Fact]
        public void Resources_HoldTheFolderImageOfTheIconChooser()
        {
            // IconChooserViewModel loads pack://application:,,,/CynoDor.SharedUI;component/Images/folder.png.
            using (var resources = new ResourceReader(typeof(RelayCommand).Assembly.GetManifestResourceStream("CynoDor.SharedUI.g.resources")))
                Assert.Contains("images/folder.png", resources.Cast<DictionaryEntry>().Select(r => (string)r.Key));
        }

        [Theory]
        [InlineData(true, "c", "a", "c,a,b")]
        [InlineData(true, "a", "c", "b,a,c")]
        [InlineData(false, "a", "c", "b,c,a")]
        [InlineData(false, "c", "a", "a,c,b")]
        public void ChildReorder_MovesBeforeOrAfterTheTarget(bool before, string item, string target, string expected)
        {
            var children = new ObservableCollection<string> { "a", "b", "c" };
            if (before) children.MoveBefore(target, item); else children.MoveAfter(target, item);
            Assert.Equal(expected, string.Join(",", children));
        }
    }
}
