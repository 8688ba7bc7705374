/*
 * Reads the docking settings of one MapInfo Pro window and builds the key/value list used to set
 * them. DockingInfo asks the application's docking manager for a named property on every read,
 * with no caching, and turns the returned text into a bool, a rounded int or a plain string.
 * DockingProperties stores settings as string pairs through typed Add overloads. Its
 * GetInitParameters returns a copy in which a floating initial state is replaced by the Document
 * state.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using MapInfo.Types;

namespace CynoDor.Gis.MapInfo64.Docking
{
    public class DockingInfo    {
        private IMapInfoPro MapInfoApplication { get; set; }
        private IWindowInfo WindowInfo { get; set; }

        /// <summary>
        /// Each getter below uses both the application and the window stored here for its query.
        /// </summary>
        public DockingInfo(IMapInfoPro mapinfoPro, IWindowInfo windowInfo)  {
            WindowInfo = windowInfo;
            MapInfoApplication =  mapinfoPro;
        }

        /// <summary>
        /// The property name is sent as the enum member's name, e.g. DockingProperty.CanDock
        /// becomes "CanDock".
        /// </summary>
        private string GetDockingManagerProperty(DockingProperty property)   {
            return MapInfoApplication.DockingManager.GetDockingManagerProperty(WindowInfo, property.ToString());
        }

        private bool GetDockingManagerPropertyBoolean(DockingProperty property)   {
            // bool.Parse accepts only True or False, in any letter case, and throws for any other
            // reply.
            return bool.Parse(this.GetDockingManagerProperty(property));
        }

        private double GetDockingManagerPropertyDouble(DockingProperty property)   {
            // Parsing with the en-US culture expects a period as the decimal separator, so a reply
            // such as 250.5 reads the same whatever culture the process runs under.
            return double.Parse(GetDockingManagerProperty(property), CultureInfo.GetCultureInfoByIetfLanguageTag("en-US"));
        }

        private int GetDockingManagerPropertyInt(DockingProperty property)   {
            // Math.Round with zero digits rounds halves to the even neighbour: 120.5 gives 120 and
            // 121.5 gives 122.
            return (int)Math.Round(GetDockingManagerPropertyDouble(property), 0);
        }

        public bool CanAutoHide     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.CanAutoHide);
            }        }

        public bool CanDock     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.CanDock);
            }        }

        public bool CanClose     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.CanClose);
            }        }

        public bool CanDrag     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.CanDrag);
            }        }

        public bool CanFloat     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.CanFloat);
            }        }

        public int DesiredHeightInDockedMode     {
            get     {
                return this.GetDockingManagerPropertyInt(DockingProperty.DesiredHeightInDockedMode);
            }        }

        public int DesiredWidthInDockedMode     {
            get     {
                return this.GetDockingManagerPropertyInt(DockingProperty.DesiredWidthInDockedMode);
            }        }

        public string DockAbility     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.DockAbility);
            }        }

        public int FloatWindowHeight     {
            get     {
                return this.GetDockingManagerPropertyInt(DockingProperty.FloatWindowHeight);
            }        }

        public int FloatWindowWidth     {
            get     {
                return this.GetDockingManagerPropertyInt(DockingProperty.FloatWindowWidth);
            }        }

        public string Header     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.Header);
            }        }

        public string Icon     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.Icon);
            }        }

        public bool IsContextMenuButtonVisible     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.IsContextMenuButtonVisible);
            }        }

        public bool IsContextMenuVisible     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.IsContextMenuVisible);
            }        }

        public bool NoHeader     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.NoHeader);
            }        }

        public string SideInDockedMode     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.SideInDockedMode);
            }        }

        public string SideInFloatMode     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.SideInFloatMode);
            }        }

        public string TargetNameInDockedMode     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.TargetNameInDockedMode);
            }        }

        public string TargetNameInFloatMode     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.TargetNameInFloatMode);
            }        }

        public bool SizetoContentInFloat     {
            get     {
                return this.GetDockingManagerPropertyBoolean(DockingProperty.SizetoContentInFloat);
            }        }

        public string State     {
            get     {
                return this.GetDockingManagerProperty(DockingProperty.State);
            }        }
    }

    /// <summary>
    /// An ordered list of name/value string pairs; duplicate keys are kept, so the lookups below
    /// act on the first matching entry or on any matching entry.
    /// </summary>
    [Serializable()]
    public class DockingProperties : List<KeyValuePair<string, string>>    {
        public void Add(Enum key, Enum value) {
            // Enum values are stored by member name and bools as True or False.
            base.Add(new KeyValuePair<string, string>(key.ToString(), value.ToString()));
        }

        public void Add(Enum key , string value)  {
            base.Add(new KeyValuePair<string, string>(key.ToString(), value));
        }

        public void Add(Enum key , int value)  {
            base.Add(new KeyValuePair<string, string>(key.ToString(), value.ToString()));
        }

        public void Add(Enum key, bool value)  {
            base.Add(new KeyValuePair<string, string>(key.ToString(), value.ToString()));
        }

        public KeyValuePair<string, string> DockState {
            get {
                // When no State entry exists, FirstOrDefault yields the default pair, with a null
                // Key and a null Value.
                return this.FirstOrDefault(ds=> ds.Key == DockingProperty.State.ToString());
            }        }

        public bool IsInitialStateFloating
        {
            get {
                // True only for a State entry whose value is exactly the name of the Float member.
                return this.Any(ds => ds.Key == DockingProperty.State.ToString() && ds.Value == DockingState.Float.ToString());
            }        }

        public List<KeyValuePair<string , string>> GetInitParameters()
        {
          // When the state is not floating, returns a new list with the same pairs in the same
          // order.
          if (!IsInitialStateFloating)
            {
                return this.ToList<KeyValuePair<string, string>>();
          }

            var list = new DockingProperties();    // make a copy of DockingProperties KVList
            // Works on a copy, so this instance keeps its Float entry and only the caller's list
            // is adjusted.
            list.AddRange(this);
            DockingProperties objDockingProperty = list;
            // Removes just the first State pair, then appends State=Document at the end, so that
            // pair moves from its old position to the last place.
            objDockingProperty.Remove(objDockingProperty.FirstOrDefault(ds => ds.Key == DockingProperty.State.ToString()));        // remove initial state: float
            list.Add(DockingProperty.State, DockingState.Document);    //// add state: document
            return list.ToList<KeyValuePair<string, string>>();
        }
    }
}
