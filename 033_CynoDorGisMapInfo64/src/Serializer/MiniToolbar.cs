/*
 * Represents a mini toolbar as an IMiXml container of controls for XML serialization. Only
 * ParentControlName, ParentControlType, Index, KeyTip, the Application attribute and the Groups,
 * Controls and Tabs lists are serialized; the other contract members exist only in memory. Caption
 * always reads as empty and Visible always reads as true, and assignments to either are ignored.
 * Children are managed through AddChild and RemoveChild, and Clone yields a Group that carries
 * only Name and Application.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CynoDor.Gis.MapInfo64.Contracts;
using System.Xml.Serialization;

namespace CynoDor.Gis.MapInfo64.Serializer
{
	[XmlRoot]
	public class MiniToolbar : IMiXml
	{
		/// <summary>
		/// Uses an exact, case-sensitive comparison; any other Application value, including null,
		/// counts as not MapInfo.
		/// </summary>
		[XmlIgnore]
		public bool IsMapInfoControl => this.Application == "MapInfo" || this.Application == "MapInfoRT";

		[XmlIgnore]
		public MiUiGroup UiGroup { get; set; }

		[XmlIgnore]
		public string Name { get; set; }

		public string ParentControlName { get; set; }

		[XmlIgnore]
		public string ParentControlUniqueName { get; set; }

		public string ParentControlType { get; set; }

		[XmlIgnore]
		public string SmallIconName { get; set; }

		[XmlIgnore]
		public string LargeIconName { get; set; }

		public int Index { get; set; }

		public string KeyTip { get; set; }

		[XmlIgnore]
		public bool? IsLarge { get; set; }

		[XmlIgnore]
		public bool? Inline { get; set; }

		[XmlIgnore]
		public bool? IsContextual { get; set; }

		[XmlIgnore]
		public bool? MaxIndex { get; set; }

		[XmlIgnore]
		public string TabName { get; set; }

		/// <summary>
		/// Always returns an empty string, and any assigned value is discarded.
		/// </summary>
		[XmlIgnore]
		public string Caption
		{
			get
			{
				return "";
			}
			set
			{ }
		}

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

		#region Contract properties

		[XmlIgnore]
		public string IconDll { get; set; }

		[XmlIgnore]
		public string Comment { get; set; }

		[XmlIgnore]
		public string ToolTipDescription { get; set; }

		[XmlIgnore]
		public string ToolTipText { get; set; }

		[XmlIgnore]
		public string ToolTipDisabledText { get; set; }

		#endregion Contract properties

		#region IMiXml Contract properties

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
		public Control.EditionFlagsEnum HideInEdition { get; set; }

		[XmlIgnore]
		public int Width { get; set; }

		[XmlIgnore]
		public string Text { get; set; }

		[XmlIgnore]
		public int Height { get; set; }

		[XmlIgnore]
		public Control.RequireFlagsEnum RequireFlags { get; set; }
		#endregion IMiXml Contract properties

		#region IMiXml contract
		
		[XmlAttribute]
		public string Application { get; set; }

		public List<Group> Groups { get; set; }
		public List<Control> Controls { get; set; } 

		[XmlIgnore]
		public Control.TypeEnum Type { get { return Control.TypeEnum.Unknown; } set { } }

		[XmlIgnore]
		public IEnumerable<IMiXml> Children
		{
			get
			{
				// As in Group, a missing list yields an empty sequence.
				if (Controls == null)
				{
					yield break;
				}

				foreach (var c in Controls)
				{
					yield return c;
				}
			}
		}

		/// <summary>
		/// Always true and assignments are discarded, so this property cannot hide the toolbar.
		/// </summary>
		[XmlIgnore]
		public bool? Visible { get { return true; } set { } }

		/// <summary>
		/// Unlike Group, duplicates are found with Contains, that is by control equality rather
		/// than by name. Placement follows the same Index rule: append when Index exceeds Count,
		/// otherwise insert at Index.
		/// </summary>
		public void AddChild(IMiXml xml)
		{
			if (Controls == null)
				Controls = new List<Control>();

			Control control = xml as Control;
			if (control != null && !Controls.Contains(control))
			{
				if (control.Index > Controls.Count)
					Controls.Add(control);
				else
					Controls.Insert(control.Index, control);
			}
		}

		/// <summary>
		/// Removes only by control equality, with no name-based fallback; Controls must already
		/// exist when a Control is passed in.
		/// </summary>
		public void RemoveChild(IMiXml xml)
		{
			Control control = xml as Control;
			if (control != null)
				Controls.Remove(control);
		}

		public List<Tab> Tabs { get; set; }

		#endregion IMiXml contract
		/// <summary>
        /// Remove control for a specified application
        /// </summary>
        public void RemoveChild(string name, string application)
        {
            // Removes only the first control that matches both name and application.
            Control control = this.Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
            if (control != null)
            {
                this.Controls.Remove(control);
            }
        }

		/// <summary>
		/// Returns a Group rather than a MiniToolbar, with only Name and Application copied; the
		/// toolbar's controls and other settings are not carried over.
		/// </summary>
		public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState )
		{
			Group newControl = new Group()
			{
				Name = this.Name,
				Application = this.Application
			};

			return newControl;
		}

		#region IRibbonXml contract
		/// <summary>
		/// One state object per instance, created at construction and never replaced.
		/// </summary>
		[XmlIgnore]
		public StateOfChange ChangingState { get; } = new StateOfChange();

		[XmlIgnore]
		public bool? Enabled { get; set; } = true;
		#endregion IRibbonXml contract
	}
}
