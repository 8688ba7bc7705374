using System.Collections.Generic;

namespace CynoDor.SharedUI.AutoComplete.Providers
{
    /// <summary>
    /// Gives the suggestions for the text typed so far.
    /// </summary>
    public interface IAutoCompleteDataProvider
    {
        IEnumerable<string> GetItems(string textPattern, int maxResults);
    }
}
