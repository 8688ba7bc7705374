/*
 * Holds the view model for a details message box: title, description, footer and a list of detail
 * lines, plus flags that tell the view whether the list and the footer have content. A short
 * detail list is folded into the description text instead of being kept as a list.
 */
using System.Collections.Generic;
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.ViewModel;

namespace CynoDor.SharedUI.Windows.MessageBox.ViewModels
{
    public class MessageBoxDetailsViewModel : BaseWindowViewModel
    {
        private List<string> _details;

        public List<string> Details
        {
            get { return _details ?? (_details = new List<string>()); }
            set
            {
                if (Equals(Details, value)) return;
                // A null list fails this test and is stored as is, so the getter later returns a
                // new empty list. With fewer than ten lines, each line is appended to Description
                // on its own line and the passed list, which is the caller's own object, is
                // emptied. For example, Description "Error" plus ["a","b"] gives "Error\na\nb".
                // Ten or more lines stay in the list.
                if (value?.Count < 10)
                {
                    foreach (var s in value)
                    {
                        if (!string.IsNullOrEmpty(Description))
                        {
                            Description += System.Environment.NewLine;
                        }

                        Description += s;
                    }

                    value.Clear();
                }

                _details = value;
                // DetailsVisibility is derived from Details, so its change is raised together with
                // it.
                OnPropertyChanged(nameof(DetailsVisibility));
                OnPropertyChanged(nameof(Details));
            }
        }

        private string _description;

        public string Description
        {
            get { return _description; }
            set
            {
                if (string.Equals(_description, value, System.StringComparison.Ordinal))
                {
                    return;
                }

                _description = value;
                OnPropertyChanged(nameof(Description));
            }
        }

        private string _footer;

        public string Footer
        {
            get { return _footer; }
            set
            {
                if (string.Equals(_footer, value, System.StringComparison.Ordinal))
                {
                    return;
                }

                _footer = value;
                OnPropertyChanged(nameof(FooterVisibility));
                OnPropertyChanged(nameof(Footer));
            }
        }

        private string _title;

        public string Title
        {
            get { return _title; }
            set
            {
                if (string.Equals(_title, value, System.StringComparison.Ordinal))
                {
                    return;
                }
                _title = value;
                OnPropertyChanged(nameof(Title));
            }
        }

        public bool DetailsVisibility => Details.IsNotEmpty();

        public bool FooterVisibility => Footer.IsNotEmpty();
    }
}
