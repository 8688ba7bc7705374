/*
 * Supplies the display strings for the ribbon's disable messages, window type names and a
 * requirements error, letting a list of Resource entries override built-in defaults from
 * ResourcesSDK. Each string property calls GetResourceString with its own name as the key and the
 * matching ResourcesSDK value as the fallback. Lookup scans the list held since construction. With
 * no list, or no matching non-empty entry, the fallback is returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CynoDor.Gis.MapInfo64.Serializer;
using CynoDor.Gis.MapInfo64.TextResources;

namespace CynoDor.Gis.MapInfo64
{
    public class RibbonResources
    {
        /// <summary>
        /// Set only by the list-taking constructor and left null by the parameterless one, which
        /// GetResourceString treats as having no overrides.
        /// </summary>
        private List<Resource> Resources { get; }

        public RibbonResources()
        {        
        }

        public RibbonResources(List<Resource> resources)
        {         
            Resources = resources;
        }

        /// <summary>
        /// Each property searches the list again on every read, so later changes to the passed list
        /// show up. The key literal is what resource data must use as Key.
        /// </summary>
        public string DisableTextHeader => GetResourceString("DisableTextHeader", ResourcesSDK.DisableTextHeader);
        public string DisableText => GetResourceString("DisableText", ResourcesSDK.DisableText);
        public string DisableTextActivateBotton => GetResourceString("DisableTextActivateBotton", ResourcesSDK.DisableTextActivateBotton);
        public string WindowTypeMap => GetResourceString("WindowTypeMap", ResourcesSDK.WindowTypeMap);
        public string WindowTypeLayout => GetResourceString("WindowTypeLayout", ResourcesSDK.WindowTypeLayout);
        public string WindowTypeBrowser => GetResourceString("WindowTypeBrowser", ResourcesSDK.WindowTypeBrowser);
        public string DisableTextWindow => GetResourceString("DisableTextWindow", ResourcesSDK.DisableTextWindow);
        public string DisableTextEditableLayer => GetResourceString("DisableTextEditableLayer", ResourcesSDK.DisableTextEditableLayer);
        public string DisableTextNonEditableLayer => GetResourceString("DisableTextNonEditableLayer", ResourcesSDK.DisableTextNonEditableLayer);
        public string DisableTextSelect => GetResourceString("DisableTextSelect", ResourcesSDK.DisableTextSelect);
        public string DisableTextAndSelect => GetResourceString("DisableTextAndSelect", ResourcesSDK.DisableTextAndSelect);
        public string DisableTextFromAnyTable => GetResourceString("DisableTextFromAnyTable", ResourcesSDK.DisableTextFromAnyTable);
        public string DisableTextWithAnyTable => GetResourceString("DisableTextWithAnyTable", ResourcesSDK.DisableTextWithAnyTable);
        public string DisableTextOpenAnyTable => GetResourceString("DisableTextOpenAnyTable", ResourcesSDK.DisableTextOpenAnyTable);
        public string DisableTextFromTheTable => GetResourceString("DisableTextFromTheTable", ResourcesSDK.DisableTextFromTheTable);
        public string DisableTextWithTheTable => GetResourceString("DisableTextWithTheTable", ResourcesSDK.DisableTextWithTheTable);
        public string DisableTextOpenTable => GetResourceString("DisableTextOpenTable", ResourcesSDK.DisableTextOpenTable);
        public string DisableTextAnd => GetResourceString("DisableTextAnd", ResourcesSDK.DisableTextAnd);
        public string DisableTextMappable1 => GetResourceString("DisableTextMappable1", ResourcesSDK.DisableTextMappable1);
        public string DisableTextReadonly1 => GetResourceString("DisableTextReadonly1", ResourcesSDK.DisableTextReadonly1);
        public string DisableTextMappable2 => GetResourceString("DisableTextMappable2", ResourcesSDK.DisableTextMappable2);
        public string DisableTextReadonly2 => GetResourceString("DisableTextReadonly2", ResourcesSDK.DisableTextReadonly2);
        public string DisableTextNon => GetResourceString("DisableTextNon", ResourcesSDK.DisableTextNon);
        public string RequirementsNotAllowedError => GetResourceString("RequirementsNotAllowedError", ResourcesSDK.RequirementsNotAllowedError);



        /// <summary>
        /// Returns the first entry in list order whose Key equals key, or whose Key with "Default"
        /// prefixed equals key, comparing case-insensitively under the current culture. For
        /// example, key "DefaultWindowTypeMap" matches an entry keyed "windowtypemap", but key
        /// "WindowTypeMap" does not match an entry keyed "DefaultWindowTypeMap".
        /// </summary>
        public string GetResourceString(string key, string defaultValue)
        {
            var resource =
                Resources?.FirstOrDefault(
                    r =>
                        string.Equals(r.Key, key, StringComparison.CurrentCultureIgnoreCase) ||
                        string.Equals("Default" + r.Key, key, StringComparison.CurrentCultureIgnoreCase));
            // A null list, no match, or a matched entry whose Value is null or empty all fall back
            // to defaultValue, so an empty override cannot replace the default.
            if (string.IsNullOrEmpty(resource?.Value))
            {
                return defaultValue;
            }

            return resource.Value;
        }
    }
}
