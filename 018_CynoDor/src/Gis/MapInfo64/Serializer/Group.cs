/*
 * Serializable ribbon group holding an ordered Controls list, either built empty for XmlSerializer
 * or converted from a SerializerV1.Group together with a resource list. AddChild, the RemoveChild
 * overloads and Children keep and expose that list, and AddChild creates it when it is still null.
 * Clone returns a childless copy whose display fields depend on IsMapInfoControl, Application and
 * the caller's change flags.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;
using System.Collections.Generic;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    [XmlRoot]
    public class Group : BaseControl, IRibbonXml
    {
        /// <summary>
        /// Défini si la propriété du groupe a changé ou non dans le but de savoir s'il est
        /// nécessaire de traiter la mise à jour
        /// </summary>
        [XmlIgnore()]
        public StateOfChange ChangingState { get; } = new StateOfChange();

		public Group()
		{
        }

		/// <summary>
		/// Converts a version-one group field by field. Controls stays null when the source list is
		/// null, and an empty source list gives an empty list.
		/// </summary>
		public Group(SerializerV1.Group source, List<Resource> resources)
		{
			Index = source.Index;
			Name = source.Name;
            Caption = source.Caption;
			KeyTip = source.KeyTip;
			SmallIconName = source.SmallIconName;
			LargeIconName = source.LargeIconName;
			IconDll = source.IconDLL;
			ToolTipDescription = source.ToolTipDescription;
			ToolTipText = source.ToolTipText;
			ToolTipDisabledText = source.ToolTipDisabledText;
			Application = source.Application;
			Visible = source.Visible;
			IsLarge = source.IsLarge;
			ParentControlName = source.ParentControlName;
			if (source.Controls != null)
			{
				Controls = new List<Control>();
				foreach (SerializerV1.Control c in source.Controls)
				{
					Controls.Add(new Control(c, resources));
				}
			}
		}

		#region Propriétés

		[XmlIgnore]
		public MiUiGroup UiGroup { get; set; }

		[XmlIgnore]
		public Guid GroupId { get; set; }
		[XmlIgnore]
		public Guid RibbonTabId { get; set; }
		/// <summary>
		/// The XML attribute carries IsLarge as text. ShouldSerializeIsLargeString follows the
		/// XmlSerializer ShouldSerialize convention, so the attribute is written only when IsLarge
		/// is true and is omitted for false or null.
		/// </summary>
		[XmlAttribute("IsLarge")]
		public string IsLargeString { get; set; }
		public bool ShouldSerializeIsLargeString()
		{
			return IsLarge == true;
		}
        [XmlIgnore]
		public bool? IsLarge
		{
			// Empty or missing text reads as null, and other text goes through bool.Parse, so
			// "true" parses in any case while any other word throws FormatException. The setter
			// stores "True" or "False".
			get { return string.IsNullOrEmpty(IsLargeString) ? (bool?)null : bool.Parse(IsLargeString); }
            set { IsLargeString = value == null ? null : value.ToString(); }
        }
        [XmlIgnore]
		public bool? Inline { get; set; }
        [XmlIgnore]
		public bool? IsContextual { get; set; }
        [XmlAttribute]
		public string SmallIconName { get; set; }
        [XmlAttribute]
		public string LargeIconName { get; set; }
		[XmlAttribute("IconDLL")]
		public string IconDll { get; set; }
		[XmlAttribute]
		public string Comment { get; set; }

        #region User button

        //Menu Item control
        [XmlIgnore]
		public string KeyGesture { get; set; }
        [XmlIgnore]
        public bool? Enabled { get; set; } = true;

        //MapInfo MenuItem control
        //Uniquement pour le context menu
        [XmlIgnore]
		public int CommandId { get; set; }

		//Shared property - shared par MiCall, MiRunCommand et MapBasic
		[XmlIgnore]
		public string Calling { get; set; }
		[XmlIgnore]
		public string CallingParameters { get; set; }

		//Utilisation de MiCall
		[XmlIgnore]
		public string RunCommand { get; set; }

		//Utilisation de MiMapMode
		[XmlIgnore]
		public string Cursor { get; set; }
		[XmlIgnore]
		public string OriginalCursor { get; set; }
		[XmlIgnore]
		public string CursorDll { get; set; }
		[XmlIgnore]
		public int DrawMode { get; set; }

		//Uitlisation de MiToggleButton
		[XmlIgnore]
		public bool? IsToggle { get; set; }

		//Utilisation de MiMenu & MiMenuItem
		[XmlIgnore]
		public bool? IsSelected { get; set; }
		//Peut être utilisé pour tous les types de boutons MapInfo.
		[XmlIgnore]
		public bool? ModifierKeys { get; set; }

		//Button control
		[XmlIgnore]
		public Control.RequiresEnum Requires { get; set; }
		[XmlIgnore]
		public int HelpId { get; set; }

        #endregion

        //DropDownMenuGroup
        [XmlIgnore]
        public Control.OrientationEnum Orientation { get; set; }

        [XmlIgnore]
		public Control.BoolEnum RequiresSelection { get; set; }
		[XmlIgnore]
		public Control.BoolEnum RequiresReadOnly { get; set; }
		[XmlIgnore]
		public Control.BoolEnum RequiresEditable { get; set; }
		[XmlIgnore]
		public Control.BoolEnum RequiresMappable { get; set; }
		[XmlIgnore]
		public string RequiresTable { get; set; }
		[XmlIgnore]
		public Control.FrontWindowEnum RequiresFrontWindow { get; set; }
		[XmlIgnore]
		public int Width { get; set; }
		[XmlIgnore]
		public string Text { get; set; }
		[XmlIgnore]
		public int Height { get; set; }
        [XmlIgnore]
		public Control.RequireFlagsEnum RequireFlags { get; set; }

		//Composition
		public List<Group> Groups { get; set; }
		public List<Control> Controls { get; set; }
        
		[XmlIgnore]
		public Control.TypeEnum Type
		{
			get
			{
				return Control.TypeEnum.Unknown;
			}
			set
			{

			}
		}
		#endregion
		/// <summary>
		/// Lazy iterator over Controls that yields nothing when Controls is null. Adding or
		/// removing children while enumerating makes the list throw InvalidOperationException.
		/// </summary>
		[XmlIgnore]
		public IEnumerable<IMiXml> Children
		{
			get
			{
				if (Controls != null)
				{
					foreach (Control c in Controls)
					{
						yield return c;
					}
				}
			}
		}

		/// <summary>
		/// Accepts only Control instances and ignores any other IMiXml. It also skips a control
		/// whose Name matches an existing child by IsEqual.
		/// </summary>
		public void AddChild(IMiXml xml)
		{
			if (Controls == null) Controls = new List<Control>();

			Control xmlAsControl = xml as Control;
			if (xmlAsControl != null)
			{
				if (!Controls.Any(c => c.Name.IsEqual(xmlAsControl.Name, true)))
				{
					// An Index past the end appends, otherwise the control is inserted at Index:
					// with 3 children, Index 5 lands at position 3 and Index 1 goes before the
					// current second child. A negative Index makes Insert throw
					// ArgumentOutOfRangeException.
					if (xmlAsControl.Index > Controls.Count)
					{
						Controls.Add(xmlAsControl);
					}
					else
					{
						Controls.Insert(xmlAsControl.Index, xmlAsControl);
					}
				}
			}
		}

		/// <summary>
		/// First tries List.Remove, which compares using the Control's Equals. If the count did not
		/// drop, it falls back to matching Application and Name concatenated, so Application
		/// "MapInfo" with Name "Zoom" matches "MapInfoZoom".
		/// </summary>
		public void RemoveChild(IMiXml xml)
		{
			Control child = xml as Control;
			
			if (child != null)
			{
				int first = Controls.Count;
				Controls.Remove(child);
				if (Controls.Count == first)
				{
					// The null-conditional reads tolerate null entries. When nothing matches, c is
					// null and Remove(null) changes nothing unless the list holds a null.
					Control c = Controls.Find(x => x?.Application + x?.Name == xml.Application + xml.Name);
					Controls.Remove(c);
				}
			}
		}
		public List<Tab> Tabs { get; set; }
		/// <summary>
		/// Removes only the first child whose Name and Application both match by IsEqual, and
		/// leaves the list unchanged when none does.
		/// </summary>
		public void RemoveChild(string name, string application)
		{
			var ctrl = Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
			if (ctrl != null)
			{
				Controls.Remove(ctrl);
			}
		}
        /// <summary>
        /// The copy has no children: Controls, Groups and Tabs of the clone stay null.
        /// changingState only affects whether Caption is copied.
        /// </summary>
        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
        {
            Group clone = new Group
            {
                Name = Name,
                Application = Application,
                Index = Index,
                Visible = Visible,
                IsLarge = IsLarge,
                ParentControlName = ParentControlName,
                TabName = TabName,
                Comment = Comment,
                HideInEdition = HideInEdition
            };
            // && binds tighter than ||, so Caption is copied when the caller flagged a caption
            // change, when IsMapInfoControl is false, or when Application is "MapInfoRT" and
            // IsMapInfoRTresource is true.
            if (changingState.Contains(ChangeState.Caption) || !IsMapInfoControl || Application == "MapInfoRT" && IsMapInfoRTresource)
            {
                clone.Caption = Caption;
            }
            // Ids, key tip, icons, tooltips and MaxIndex are copied only under the last two
            // conditions. Otherwise they keep the new Group's defaults.
            if (!IsMapInfoControl || Application == "MapInfoRT" && IsMapInfoRTresource)
            {
                clone.GroupId = GroupId;
                clone.RibbonTabId = RibbonTabId;
                clone.KeyTip = KeyTip;
                clone.LargeIconName = LargeIconName;
                clone.SmallIconName = SmallIconName;
                clone.IconDll = IconDll;
                clone.ToolTipDescription = ToolTipDescription;
                clone.ToolTipText = ToolTipText;
                clone.ToolTipDisabledText = ToolTipDisabledText;
                clone.MaxIndex = MaxIndex;
            }
            return clone;
        }
    }
}
