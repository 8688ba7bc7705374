using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Threading;
using CynoDor.SharedUI.AutoComplete.Providers;

namespace CynoDor.SharedUI.AutoComplete.Core
{
    public class ItemSelectedEventArgs : EventArgs
    {
        public ItemSelectedEventArgs(string item)
        {
            Item = item;
        }

        public string Item { get; }
    }

    /// <summary>
    /// Asks the DataProvider for suggestions once the text has rested for Delay milliseconds (on a
    /// worker thread when Asynchronous) and hands them to the control.
    /// </summary>
    public class AutoCompleteManager
    {
        private readonly DispatcherTimer _timer;
        private string _pattern;
        private int _request;

        public AutoCompleteManager()
        {
            _timer = new DispatcherTimer();
            _timer.Tick += (s, e) => { _timer.Stop(); Query(); };
        }

        public IAutoCompleteDataProvider DataProvider { get; set; }

        /// <summary>
        /// Whether suggestions are looked up at all.
        /// </summary>
        public bool AutoComplete { get; set; } = true;

        /// <summary>
        /// Completes the typed text with the rest of the first suggestion.
        /// </summary>
        public bool AutoAppend { get; set; }

        public bool AutoSelectFirstSuggestion { get; set; } = true;

        public bool Asynchronous { get; set; }

        public int Delay { get; set; } = 200;

        public int MaxResults { get; set; } = 50;

        internal event Action<string, IList<string>> SuggestionsFound;

        internal void TextChanged(string text)
        {
            _timer.Stop();
            _pattern = text;
            if (!AutoComplete || DataProvider == null || string.IsNullOrEmpty(text)) return;
            _timer.Interval = TimeSpan.FromMilliseconds(Math.Max(Delay, 1));
            _timer.Start();
        }

        private void Query()
        {
            var pattern = _pattern;
            var request = ++_request;
            var dispatcher = Dispatcher.CurrentDispatcher;
            Action<IList<string>> deliver = items =>
            {
                // A newer request makes this answer stale.
                if (request == _request) SuggestionsFound?.Invoke(pattern, items);
            };
            if (Asynchronous)
                Task.Run(() => (DataProvider.GetItems(pattern, MaxResults) ?? Enumerable.Empty<string>()).ToList())
                    .ContinueWith(t => { if (t.Status == TaskStatus.RanToCompletion) dispatcher.BeginInvoke(deliver, t.Result); });
            else
                deliver((DataProvider.GetItems(pattern, MaxResults) ?? Enumerable.Empty<string>()).ToList());
        }
    }
}
