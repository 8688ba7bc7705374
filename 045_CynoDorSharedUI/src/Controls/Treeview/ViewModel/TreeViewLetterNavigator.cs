/*
 * Moves the tree selection to the next node that starts with a typed letter, using the base
 * class's wrap-around search with a caller-supplied starts-with check.
 */
using CynoDor.SharedUI.Contracts;
using CynoDor.SharedUI.ViewModel;
using Key = System.Windows.Input.Key;

namespace CynoDor.SharedUI.Controls.Treeview.ViewModel
{
    public class TreeviewLetterNavigator<TNode> : TreeviewSearchBase<TNode> where TNode : ITreeViewNode
    {
        private TreeViewItemCheckerHandler _itemStartsWithFunction;

        /// <summary>
        /// Constructor
        /// </summary>
        public TreeviewLetterNavigator()
        {
            // Collapsed branches are skipped, so only nodes a user can currently see are cycled
            // through.
            Strategy = ScanStrategy.ScanOnlyVisibleItems;
        }

        #region Properties

        public TreeViewItemCheckerHandler ItemStartsWithFunction
        {
            get { return _itemStartsWithFunction; }
            set
            {
                if (Equals(_itemStartsWithFunction, value)) return;
                _itemStartsWithFunction = value;
                RaisePropertyChanged(nameof(ItemStartsWithFunction));
            }
        }

        #endregion Properties

        #region Methods

        public void FindByLetter(string letter)
        {
            // ItemStartsWithFunction must be set before this call, because the search invokes it
            // on each candidate node.
            FindNext(letter, ItemStartsWithFunction);
        }

        public virtual void FindByLetter(Key key)
        {
            // The key's enum name becomes the search text, e.g. Key.A gives "A"; the listed Oem
            // keys are mapped to German letters instead.
            var strKey = key.ToString();
            switch (key)
            {
                case Key.Oem7:
                    strKey = "ä";
                    break;
                case Key.Oem1:
                    strKey = "ü";
                    break;
                case Key.Oem3:
                    strKey = "ö";
                    break;
                case Key.Oem4:
                    strKey = "ß";
                    break;
            }
            FindByLetter(strKey);
        }

        #endregion Methods
    }
}
