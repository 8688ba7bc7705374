/*
 * Models a ribbon tab for XML serialization and converts tabs from the older SerializerV1 shape.
 * Most control-like properties are XmlIgnore, so the XML carries only Comment, IsContextualString,
 * Groups, Controls and Tabs, plus whatever BaseControl serializes. AddChild, RemoveChild and
 * ReplaceChild keep the Groups list and match groups by Name, and Children exposes the same list
 * as IMiXml. Clone builds a partial copy whose fields depend on a StateOfChange and on whether the
 * tab belongs to MapInfo.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.Serializer
{
	[XmlRoot]
	public class Tab : BaseControl, CynoDor.Gis.MapInfo64.Contracts.IRibbonXml, CynoDor.Gis.MapInfo64.Contracts.IMiXml
	{
		[XmlIgnore]
		public CynoDor.Gis.MapInfo64.Contracts.StateOfChange ChangingState { get; } = new CynoDor.Gis.MapInfo64.Contracts.StateOfChange();

		[XmlIgnore]
		public bool? Enabled { get; set; } = true;

		public Tab()
		{
		}

		/// <summary>
		/// Copies the scalar fields and converts each V1 group, passing the same resources list to
		/// every Group. Groups stays null when the source has none, so an absent list is not turned
		/// into an empty one. Controls and Tabs are left unset.
		/// </summary>
		public Tab(CynoDor.Gis.MapInfo64.SerializerV1.Tab source, List<Resource> resources)
		{
			Name = source.Name;
			Caption = source.Caption;
			KeyTip = source.KeyTip;
			ToolTipDescription = source.ToolTipDescription;
			ToolTipText = source.ToolTipText;
			ToolTipDisabledText = source.ToolTipDisabledText;
			Application = source.Application;
			Index = source.Index;
			Visible = source.Visible;
			IsContextual = source.IsContextual;

			if (source.Groups != null)
			{
				Groups = new List<Group>();
				foreach (var child in source.Groups)
				{
					Groups.Add(new Group(child, resources));
				}
			}
		}

		[XmlIgnore]
		public MiUiGroup UiGroup { get; set; }
		[XmlIgnore]
		public Guid TabId { get; set; }

		[XmlAttribute]
		public string Comment { get; set; }

		[XmlIgnore]
		public bool? IsLarge { get; set; }

		/// <summary>
		/// IsContextual is stored as a string so that an unset value can leave the attribute out
		/// entirely, which a plain bool attribute could not do.
		/// </summary>
		[XmlAttribute("IsContextual")]
		public string IsContextualString { get; set; }

		[XmlIgnore]
		public bool? IsContextual
		{
			// An empty or null string means unset. Any other text goes through bool.Parse, so
			// "true" or "False" parse and anything else throws FormatException.
			get => string.IsNullOrEmpty(IsContextualString) ? (bool?)null : bool.Parse(IsContextualString);
			// Null clears the string; true is stored as "True" through bool.ToString.
			set => IsContextualString = value?.ToString();
		}

		/// <summary>
		/// XmlSerializer calls this ShouldSerialize method and writes the IsContextual attribute
		/// only when it returns true.
		/// </summary>
		public bool ShouldSerializeIsContextualString()
		{
			return IsContextualString.IsNotEmpty();
		}

		[XmlIgnore]
		public bool? Inline { get; set; }

		public List<Group> Groups { get; set; }

		public List<Control> Controls { get; set; }

		[XmlIgnore]
		public string SmallIconName { get; set; }

		[XmlIgnore]
		public string LargeIconName { get; set; }

		[XmlIgnore]
		public string KeyGesture { get; set; }

		[XmlIgnore]
		public int CommandId { get; set; }

		[XmlIgnore]
		public string Calling { get; set; }

		[XmlIgnore]
		public string CallingParameters { get; set; }

		[XmlIgnore]
		public string RunCommand { get; set; }

		[XmlIgnore]
		public string Cursor { get; set; }

		[XmlIgnore]
		public string OriginalCursor { get; set; }

		[XmlIgnore]
		public string CursorDll { get; set; }

		[XmlIgnore]
		public int DrawMode { get; set; }

		[XmlIgnore]
		public bool? IsToggle { get; set; }

		[XmlIgnore]
		public bool? IsSelected { get; set; }

		[XmlIgnore]
		public bool? ModifierKeys { get; set; }

		[XmlIgnore]
		public string IconDll { get; set; }

		[XmlIgnore]
		public Control.RequiresEnum Requires { get; set; }

		[XmlIgnore]
		public int HelpId { get; set; }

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

		/// <summary>
		/// Always reports Unknown, and assignments are discarded.
		/// </summary>
		[XmlIgnore]
		public Control.TypeEnum Type { get => Control.TypeEnum.Unknown; set { } }

		/// <summary>
		/// On null Groups this yields an empty sequence.
		/// </summary>
		[XmlIgnore]
		public IEnumerable<CynoDor.Gis.MapInfo64.Contracts.IMiXml> Children
		{
			// The iterator runs lazily, so it reads Groups when enumerated, not when the property
			// is fetched.
			get
			{
				if (Groups == null)
				{
					yield break;
				}
				else
				{
					foreach (var group in Groups)
					{
						yield return group;
					}
				}
			}
		}

		public void AddChild(CynoDor.Gis.MapInfo64.Contracts.IMiXml xml)
		{
			if (Groups == null)
			{
				Groups = new List<Group>();
			}

			// Non-Group arguments and groups whose Name is already present are ignored without
			// error.
			if (xml is Group group && Groups.All(g => g.Name != group.Name))
			{
				// An Index past the end appends. Otherwise the group is inserted at Index: with 3
				// groups, Index 5 appends and Index 1 becomes the second item. Index equal to
				// Count also appends, through Insert.
				if (group.Index > Groups.Count)
				{
					Groups.Add(group);
				}
				else
				{
					Groups.Insert(group.Index, group);
				}
			}
		}

		public void RemoveChild(CynoDor.Gis.MapInfo64.Contracts.IMiXml xml)
		{
			if (xml is Group child && Groups != null)
			{
				// When no name matches, FirstOrDefault yields null and Remove does nothing.
				Groups.Remove(Groups.FirstOrDefault(g => g.Name == child.Name));
			}
		}

		public void ReplaceChild(CynoDor.Gis.MapInfo64.Contracts.IMiXml xml)
		{
			// Removing first lets AddChild's duplicate-name check pass, so the new group takes the
			// old one's place at its own Index.
			RemoveChild(xml);
			AddChild(xml);
		}

		public List<Tab> Tabs { get; set; }

		public void RemoveChild(string name, string application)
		{
			if (Groups == null)
			{
				return;
			}

			var group = Groups.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
			if (group != null)
			{
				Groups.Remove(group);
			}
		}

		/// <summary>
		/// Name, Application, Visible, Comment, IsContextual and HideInEdition are always copied;
		/// Groups are never copied. Every later field is copied only if changingState lists it, the
		/// tab is not a MapInfo control, or it is a MapInfoRT resource.
		/// </summary>
		public CynoDor.Gis.MapInfo64.Contracts.IRibbonXml Clone(bool isMapinfoControl, CynoDor.Gis.MapInfo64.Contracts.StateOfChange changingState)
		{
			var t = new Tab
			{
				Name = Name,
				Application = Application,
				Visible = Visible,
				Comment = Comment,
				IsContextual = IsContextual,
				HideInEdition = HideInEdition
			};

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.Index)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				t.Index = Index;
			}

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.Caption)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				t.Caption = Caption;
			}

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.MaxIndex)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				t.MaxIndex = MaxIndex;
			}

			// For MapInfo controls outside MapInfoRT, the copy stops after Index, Caption and
			// MaxIndex. For example, with only Caption in changingState, the copy has Caption, no
			// Index or MaxIndex, and no TabId or tooltips.
			if (isMapinfoControl && (Application != "MapInfoRT"))
			{
				return t;
			}

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.Comment)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				// The Comment change flag is the one that decides whether TabId is copied.
				t.TabId = TabId;
			}

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.KeyTip)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				t.KeyTip = KeyTip;
			}

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.ToolTipDescription)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				t.ToolTipDescription = ToolTipDescription;
			}

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.ToolTipText)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				t.ToolTipText = ToolTipText;
			}

			if (changingState.Contains(CynoDor.Gis.MapInfo64.Contracts.ChangeState.ToolTipDisabledText)
				|| !IsMapInfoControl
				|| ((Application == "MapInfoRT") && IsMapInfoRTresource))
			{
				t.ToolTipDisabledText = ToolTipDisabledText;
			}

			return t;
		}
	}
}
