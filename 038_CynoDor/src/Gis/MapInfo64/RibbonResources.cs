/*
 * Supplies the ribbon's display strings. Each string is looked up by name in an optional list of
 * Resource entries, and the built-in ResourcesSDK text is used when no entry applies. Every
 * property passes its own name (via nameof) and its fallback to GetResourceString, so renaming a
 * property changes the key it looks for. The list is fixed at construction, and an instance built
 * without one always returns the fallback texts.
 */
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.TextResources;
using System.Collections.Generic;
using System.Linq;

namespace CynoDor.Gis.MapInfo64
{
    public class RibbonResources
    {
        /// <summary>
        /// Set only by the list-taking constructor. It stays null after the parameterless one, and
        /// GetResourceString treats null as having no overrides.
        /// </summary>
        List<Resource> Resources { get;  }

        /// <summary>
        /// Leaves Resources null, so every property returns its ResourcesSDK fallback.
        /// </summary>
        public RibbonResources()
        {
        }

        /// <summary>
        /// Stores the given list reference as is, so entries added to or removed from that list
        /// later are seen by subsequent lookups.
        /// </summary>
        public RibbonResources(List<Resource> resources)
        {
            Resources = resources;
        }

        #region MapCAD direct resources

        /// <summary>
        /// Each property below uses its exact name as the lookup key. For example, an entry keyed
        /// DisableTextHeader, in any letter case, replaces the SDK text here.
        /// </summary>
        public string DisableTextHeader
        {
            get { return GetResourceString(nameof(DisableTextHeader), ResourcesSDK.DisableTextHeader); }
        }

        public string DisableText
        {
            get { return GetResourceString(nameof(DisableText), ResourcesSDK.DisableText); }
        }

        public string DisableTextActivateBotton
        {
            get { return GetResourceString(nameof(DisableTextActivateBotton), ResourcesSDK.DisableTextActivateBotton); }
        }

        public string WindowTypeMap
        {
            get { return GetResourceString(nameof(WindowTypeMap), ResourcesSDK.WindowTypeMap); }
        }

        public string WindowTypeLayout
        {
            get { return GetResourceString(nameof(WindowTypeLayout), ResourcesSDK.WindowTypeLayout); }
        }

        public string WindowTypeBrowser
        {
            get { return GetResourceString(nameof(WindowTypeBrowser), ResourcesSDK.WindowTypeBrowser); }
        }

        public string DisableTextWindow
        {
            get { return GetResourceString(nameof(DisableTextWindow), ResourcesSDK.DisableTextWindow); }
        }

        public string DisableTextEditableLayer
        {
            get { return GetResourceString(nameof(DisableTextEditableLayer), ResourcesSDK.DisableTextEditableLayer); }
        }

        public string DisableTextNonEditableLayer
        {
            get { return GetResourceString(nameof(DisableTextNonEditableLayer), ResourcesSDK.DisableTextNonEditableLayer); }
        }

        public string DisableTextSelect
        {
            get { return GetResourceString(nameof(DisableTextSelect), ResourcesSDK.DisableTextSelect); }
        }

        public string DisableTextAndSelect
        {
            get { return GetResourceString(nameof(DisableTextAndSelect), ResourcesSDK.DisableTextAndSelect); }
        }

        public string DisableTextFromAnyTable
        {
            get { return GetResourceString(nameof(DisableTextFromAnyTable), ResourcesSDK.DisableTextFromAnyTable); }
        }

        public string DisableTextWithAnyTable
        {
            get { return GetResourceString(nameof(DisableTextWithAnyTable), ResourcesSDK.DisableTextWithAnyTable); }
        }

        public string DisableTextOpenAnyTable
        {
            get { return GetResourceString(nameof(DisableTextOpenAnyTable), ResourcesSDK.DisableTextOpenAnyTable); }
        }

        public string DisableTextFromTheTable
        {
            get { return GetResourceString(nameof(DisableTextFromTheTable), ResourcesSDK.DisableTextFromTheTable); }
        }

        public string DisableTextWithTheTable
        {
            get { return GetResourceString(nameof(DisableTextWithTheTable), ResourcesSDK.DisableTextWithTheTable); }
        }

        public string DisableTextOpenTable
        {
            get { return GetResourceString(nameof(DisableTextOpenTable), ResourcesSDK.DisableTextOpenTable); }
        }

        public string DisableTextAnd
        {
            get { return GetResourceString(nameof(DisableTextAnd), ResourcesSDK.DisableTextAnd); }
        }

        public string DisableTextMappable1
        {
            get { return GetResourceString(nameof(DisableTextMappable1), ResourcesSDK.DisableTextMappable1); }
        }

        public string DisableTextReadonly1
        {
            get { return GetResourceString(nameof(DisableTextReadonly1), ResourcesSDK.DisableTextReadonly1); }
        }

        public string DisableTextMappable2
        {
            get { return GetResourceString(nameof(DisableTextMappable2), ResourcesSDK.DisableTextMappable2); }
        }

        public string DisableTextReadonly2
        {
            get { return GetResourceString(nameof(DisableTextReadonly2), ResourcesSDK.DisableTextReadonly2); }
        }

        public string DisableTextNon
        {
            get { return GetResourceString(nameof(DisableTextNon), ResourcesSDK.DisableTextNon); }
        }

        /// <summary>
        /// Uses the same lookup as the DisableText entries, so an entry keyed
        /// RequirementsNotAllowedError overrides the SDK error message.
        /// </summary>
        public string RequirementsNotAllowedError
        {
            get { return GetResourceString(nameof(RequirementsNotAllowedError), ResourcesSDK.RequirementsNotAllowedError); }
        }

        #endregion

        /// <summary>
        /// Returns the value of the first entry, in list order, that matches key in either of two
        /// ways, comparing case-insensitively under the current culture: the entry's Key equals
        /// key, or the entry's Key prefixed with Default equals key. A null list, no match, or a
        /// null or empty value yields defaultValue. For example, key DefaultTitle matches an entry
        /// keyed Title, and key WindowTypeMap matches an entry keyed windowtypemap.
        /// </summary>
        public string GetResourceString(string key, string defaultValue)
        {
            // Both tests are applied to each entry in turn, so an earlier entry that matches
            // through the Default prefix wins over a later exact match.
            var resource = Resources?.FirstOrDefault(r => string.Equals(r.Key, key, System.StringComparison.CurrentCultureIgnoreCase) ||
                                                          string.Equals($"Default{r.Key}", key, System.StringComparison.CurrentCultureIgnoreCase));
            var labelText = resource?.Value;
            // Only null or empty values fall back, so a value made only of whitespace is returned
            // unchanged.
            return string.IsNullOrEmpty(labelText) ? defaultValue : resource.Value;
        }
    }
}
