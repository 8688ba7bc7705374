/*
 * Reads one named embedded .resources stream from an assembly file and groups its Command_ entries
 * into one MapInfoControlResource per command, holding label, tooltip text, description, disabled
 * text and key gesture. The constructor stores the file and resource names and then builds the
 * dictionary at once through the lazy CommandToolTipsDictionary getter. That getter first copies
 * the matching entries, with the Command_ text removed, into the private CommandToolTips map. It
 * then splits each key at its first underscore to find the command, and the key's ending decides
 * which property receives the value. The result is built once and cached, even when it is empty.
 */
using CynoDor.Gis.MapInfo64.Serializer;
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;

namespace CynoDor.Gis.MapInfo64.Ribbon
{
    /// <summary>
    /// This class reads the MapInfo resources file and returns tooltip data for commands
    /// </summary>
    public class MapInfoControlResourceReader
    {
        #region Private Members
        private string FileName { get; }
        private string ResourceName { get; }
        /// <summary>
        /// Intermediate map from resource keys with Command_ removed to their string values; it is
        /// filled only while the cached dictionary is being built.
        /// </summary>
        private Dictionary<string, string> _commandToolTips;
        private const string CommandString = "Command_";
        #endregion Private Members

        #region Constructor
        public MapInfoControlResourceReader(string fName, string resName)
        {
            FileName = fName;
            ResourceName = resName;
            // Called for its side effect: it forces the dictionary to be built now, using the
            // names set above, so these lines must stay in this order.
            GetCommandToolTipsDictionary();
        }

        #endregion Constructor
        #region Private Methods
        private Dictionary<string, MapInfoControlResource> GetCommandToolTipsDictionary()
        {
            return CommandToolTipsDictionary;
        }
        #endregion Private Methods

        #region Public Properties and Methods
        private Dictionary<string, string> CommandToolTips => _commandToolTips ?? (_commandToolTips = new Dictionary<string, string>());

        private Dictionary<string, MapInfoControlResource> _commandToolTipsDictionary;
        public Dictionary<string, MapInfoControlResource> CommandToolTipsDictionary
        {
            get
            {
                // Once created, the dictionary is returned as is and the file is never read again,
                // even if it was left empty by a missing file or a failure.
                if (_commandToolTipsDictionary != null)
                {
                    return _commandToolTipsDictionary;
                }
                _commandToolTipsDictionary = new Dictionary<string, MapInfoControlResource>();
                if (File.Exists(FileName))
                {
                    try
                    {
                        _commandToolTipsDictionary = new Dictionary<string, MapInfoControlResource>();
                        #region Acquire Data
                        // Loads the assembly from FileName, opens the manifest resource named
                        // ResourceName and keeps entries whose key starts with Command_. A missing
                        // resource gives a null stream, which makes the ResourceReader constructor
                        // throw, and that exception ends in the empty catch below.
                        foreach (var keyValuePair in new System.Resources.ResourceReader(Assembly.LoadFile(FileName).GetManifestResourceStream(ResourceName))
                            .OfType<DictionaryEntry>()
                            .Select(i => new { Key = i.Key.ToString(), value = i.Value.ToString() })
                            .Where(p => p.Key.Any(x => p.Key.StartsWith(CommandString)))
                            .ToDictionary(i => i.Key, i => i.value))
                        {
                            // Replace removes every occurrence of Command_, not only the prefix. A
                            // key that then equals one already added makes Add throw, which stops
                            // the build and leaves a partly filled dictionary cached.
                            CommandToolTips.Add(keyValuePair.Key.Replace(CommandString, string.Empty), keyValuePair.Value);
                        }
                        #endregion Acquire Data
                        #region Create new structure and add to singleton property
                        var commandToolTipKeys = new List<string>();
                        foreach (var toolTipDictionaryEntry in CommandToolTips)
                        {
                            // The command name is the text before the first underscore, so
                            // FileOpen_ToolTip_Text gives FileOpen. Split always yields at least
                            // one element.
                            var commandToolTipKey = toolTipDictionaryEntry.Key.Split('_').FirstOrDefault();
                            if (commandToolTipKey != null && !commandToolTipKeys.Contains(commandToolTipKey))
                            {
                                commandToolTipKeys.Add(commandToolTipKey);
                                if (!_commandToolTipsDictionary.Keys.Contains(commandToolTipKey))
                                {
                                    _commandToolTipsDictionary.Add(commandToolTipKey, new MapInfoControlResource { Name = commandToolTipKey });
                                }
                            }

                            var commandToolTip = _commandToolTipsDictionary.FirstOrDefault(x => x.Key == commandToolTipKey);
                            // The matched ending chooses which property receives the value. A key
                            // with none of these endings only creates the entry.
                            if (toolTipDictionaryEntry.Key.EndsWith("_Label"))
                            {
                                commandToolTip.Value.DisplayText = toolTipDictionaryEntry.Value;
                            }
                            if (toolTipDictionaryEntry.Key.EndsWith("_ToolTip_Text"))
                            {
                                commandToolTip.Value.TooltipText = toolTipDictionaryEntry.Value;
                            }
                            if (toolTipDictionaryEntry.Key.EndsWith("_ToolTip_Description"))
                            {
                                commandToolTip.Value.TooltipDescription = toolTipDictionaryEntry.Value;
                            }
                            if (toolTipDictionaryEntry.Key.EndsWith("_ToolTip_DisabledText"))
                            {
                                commandToolTip.Value.ToolTipDisabledText = toolTipDictionaryEntry.Value;
                            }
                            if (toolTipDictionaryEntry.Key.EndsWith("_KeyGesture"))
                            {
                                commandToolTip.Value.KeyGesture = toolTipDictionaryEntry.Value;
                            }
                        }
                        #endregion Create new structure and add to singleton property
                    }
                    catch
                    {
                    }
                }

                return _commandToolTipsDictionary;
            }
        }
        #endregion Public Properties and Methods
    }
}
