/*
 * Represents a context menu as an XML root element whose serialized content is its Name attribute
 * plus ParentControlName, Index and the Groups, Tabs and Controls lists. The many ribbon-control
 * properties it carries are marked XmlIgnore and live only in memory. Children exposes the
 * Controls list as the interface's child sequence, and AddChild and RemoveChild edit that same
 * list. Application, Caption, KeyTip, Comment, Visible and Type return fixed values and discard
 * assignments, so the menu always reports itself as a MapInfo item.
 */
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Linq;
using CynoDor.Gis.MapInfo64.Contracts;

namespace CynoDor.Gis.MapInfo64.Serializer
{
	[XmlRoot]
    public class ContextMenu  : IRibbonXml, IMiXml
	{

		#region Public Properties

		[XmlIgnore]
		public MiUiGroup UiGroup { get; set; }

		[XmlAttribute]
		public string Name { get; set; }
        
		/// <summary>
		/// Has neither XmlIgnore nor XmlAttribute, so XmlSerializer writes it as a child element
		/// rather than an attribute.
		/// </summary>
		public string ParentControlName { get; set; }

       

		[XmlIgnore]
		public string SmallIconName { get; set; }

		[XmlIgnore]
		public bool? Inline { get; set; }

		[XmlIgnore]
		public bool? IsContextual { get; set; }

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
		public bool? Enabled { get; set; }

		[XmlIgnore]
		public string ToolTipDescription { get; set; }

		[XmlIgnore]
		public string ToolTipText { get; set; }

		[XmlIgnore]
		public string ToolTipDisabledText { get; set; }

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
		public Control.EditionFlagsEnum HideInEdition { get; set; }

		[XmlIgnore]
		public int Width { get; set; }

		[XmlIgnore]
		public string Text { get; set; }

		[XmlIgnore]
		public int Height { get; set; }

		[XmlIgnore]
		public Control.RequireFlagsEnum RequireFlags { get; set; }

		[XmlIgnore]
		public string LargeIconName { get; set; }

        #endregion Public Properties

        /// <summary>
        /// Groups, Tabs and Controls are serialized as element lists, but only Controls feeds
        /// Children and the add and remove methods.
        /// </summary>
        public List<Group> Groups { get; set; }

        public List<Tab> Tabs { get; set; }

        public List<Control> Controls { get; set; }

        #region IXml Methods

        [XmlIgnore]
        public string ParentControlUniqueName { get; }

        [XmlIgnore]
		public string Application
		{
			get { return "MapInfo"; }
			set {}
		}

		[XmlIgnore]
		public string KeyTip
		{
			get { return string.Empty; }
			set { }
		}

        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
            get
            {
                if (Controls == null)
                {
                    // With no Controls list this yields an empty sequence.
                    yield break;
                }
                else
                {
                    // Yields each Control lazily, so changing Controls while a caller is still
                    // enumerating makes the iterator throw.
                    foreach (Control control in Controls)
                        yield return control;
                }
            }
        }

		[XmlIgnore]
		public bool? Visible
		{
			get { return true; }
			set { }
		}

		public void AddChild(IMiXml xml)
		{
            // Creates the list on the first add, so a deserialized menu without Controls can still
            // take children.
            if (this.Controls == null)
            {
                this.Controls = new List<Control>();
            }

            Control control = xml as Control;

			// Items that are not Controls, or that are already in the list by Equals, are ignored.
			if (control != null && !Controls.Contains(control))
			{
				// An Index past the end appends instead: with three controls, Index 5 lands at
				// position 3, while Index 1 inserts at 1 and shifts the rest down.
				if (control.Index > Controls.Count)
				{
					Controls.Add(control);
				}
				else
				{
					Controls.Insert(control.Index, control);
				}
			}
		}

		public void RemoveChild(IMiXml xml)
		{
			Control control = xml as Control;
			if (control != null)
			{
				// List.Remove takes out only the first entry equal to the control.
				this.Controls.Remove(control);
			}
		}

        public void RemoveChild(string name, string application)
        {
            // Only the first control whose Name and Application both match through IsEqual is
            // removed; later duplicates stay.
            Control control = Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
            if (control != null)
            {
                this.Controls.Remove(control);
            }
        }

		[XmlIgnore]
		public string Caption
		{
			get { return string.Empty; }
			set { }
		}

		[XmlIgnore]
		public bool? IsLarge { get; set; }

		[XmlIgnore]
		public string Comment
		{
			get { return string.Empty; }
			set { }
		}

		[XmlIgnore]
		public Control.TypeEnum Type
		{
			get { return Control.TypeEnum.Unknown; }
			set { }
		}

		public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState)
		{
			// Only Name and Index carry over, because the Application setter discards its value;
			// the child lists and ignored properties are left at their defaults.
			var clonedControl = new ContextMenu
            {
                Name = this.Name,
                Application = this.Application,
                Index = this.Index
            };

			return clonedControl;
		}

		[XmlIgnore]
		public bool IsMapInfoControl
		{
			get
			{
				// Application always returns MapInfo, so this is always true.
				return Application == "MapInfo" || Application == "MapInfoRT";
			}
		}

		public int Index { get; set; }

		[XmlIgnore]
		public bool? MaxIndex { get; set; }

		[XmlIgnore]
		public string TabName { get; set; }

		#region IRibbonXml Methods

        [XmlIgnore]
        public StateOfChange ChangingState { get; } = new StateOfChange();

	    #endregion IRibbonXml Methods

		#endregion IXml Methods
	}
}
