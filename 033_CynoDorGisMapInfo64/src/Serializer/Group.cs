/*
 * Represents a ribbon group that owns a list of controls and is read and written by XmlSerializer.
 * A group can be built from the older SerializerV1.Group, and each V1 control is converted with
 * the supplied resources. After that it is edited through AddChild and RemoveChild, which place
 * controls by each control's Index and skip names already present. IsLarge is stored through a
 * string attribute so that an unset value stays null. Clone produces a copy with no children, and
 * its caption, ids, icons and tooltips are carried over only for non-MapInfo groups or MapInfoRT
 * resources.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Linq;
using CynoDor.Gis.MapInfo64.Contracts;
using System.Xml.Linq;

namespace CynoDor.Gis.MapInfo64.Serializer
{
    /// <summary>
	/// Zone
	/// </summary>
	[XmlRoot]
    public class Group : BaseControl, IRibbonXml, IMiXml
    {
        /// <summary>
        /// Created once per instance and never replaced; a clone starts with its own empty state
        /// instead of sharing this one.
        /// </summary>
        [XmlIgnore]
        public StateOfChange ChangingState { get; } = new StateOfChange();

        [XmlIgnore]
        public bool? Enabled { get; set; } = true;

        public Group()
        {

        }

        /// <summary>
        /// Copies the shared fields from the V1 group and converts each V1 control with the given
        /// resources; when source.Controls is null, Controls is left null rather than empty, and
        /// Children and AddChild both accept that.
        /// </summary>
        public Group(SerializerV1.Group source, List<Resource> resources)
        {
            this.Index = source.Index;
            this.Name = source.Name;
            this.Caption = source.Caption;
            this.KeyTip = source.KeyTip;
            this.SmallIconName = source.SmallIconName;
            this.LargeIconName = source.LargeIconName;
            this.IconDll = source.IconDLL;
            this.ToolTipDescription = source.ToolTipDescription;
            this.ToolTipText = source.ToolTipText;
            this.ToolTipDisabledText = source.ToolTipDisabledText;
            this.Application = source.Application;
			this.Visible = source.Visible;
			this.IsLarge = source.IsLarge;
			this.ParentControlName = source.ParentControlName;

	        if (source.Controls != null)
	        {
				this.Controls = new List<Control>();        
		        foreach(SerializerV1.Control c in source.Controls)
		        {
					this.Controls.Add(new Control(c, resources));
				}
			}
        }

        #region Contract properties

        [XmlIgnore]
        public MiUiGroup UiGroup { get; set; }

        [XmlIgnore]
        public Guid GroupId { get; set; }

        [XmlIgnore]
        public Guid RibbonTabId { get; set; }

        /// <summary>
        /// Backing text for IsLarge; XmlSerializer writes it as the IsLarge attribute only when
        /// ShouldSerializeIsLargeString allows it.
        /// </summary>
        [XmlAttribute("IsLarge")]
        public string IsLargeString { get; set; }

        /// <summary>
        /// XmlSerializer finds this method by naming convention; the attribute is written only for
        /// true, so false and null are both left out of the output and read back as null.
        /// </summary>
        public bool ShouldSerializeIsLargeString()
        {
            return this.IsLarge == true;
        }

        [XmlIgnore]
        public bool? IsLarge
        {
            get
            {
                // A missing or empty attribute means the value is unset.
                if (string.IsNullOrEmpty(this.IsLargeString))
                {
                    return null;
                }

                // bool.Parse accepts true or false in any letter case; other text such as 1 throws
                // FormatException when the property is read.
                return bool.Parse(this.IsLargeString);
            }

            set
            {
                // Stores True or False through bool.ToString, or null to clear; setting false
                // stores False, which ShouldSerializeIsLargeString then keeps out of the XML.
                this.IsLargeString = value.HasValue ? value.ToString() : null;
            }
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

        #endregion Contract properties

        #region IMiXml Contract properties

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

        #endregion IMiXml Contract properties

        #region IMiXml contract

        /// <summary>
        /// Not marked XmlIgnore, so a Groups list, when set, is serialized along with Controls.
        /// </summary>
        public List<Group> Groups { get; set; }
        public List<Control> Controls { get; set; }

        /// <summary>
        /// Always reports Unknown, and any assigned value is discarded.
        /// </summary>
        [XmlIgnore]
        public Control.TypeEnum Type { get { return Control.TypeEnum.Unknown; } set { } }

        /// <summary>
        /// Enumerated lazily, so Controls is read at iteration time and reflects any changes made
        /// before iterating.
        /// </summary>
        [XmlIgnore]
        public IEnumerable<IMiXml> Children
        {
            get
            {
                // With no controls this yields nothing.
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
        /// Creates the list on first use. Non-Control arguments, and controls whose Name IsEqual an
        /// existing one, are ignored. A control is appended when its Index exceeds Count and
        /// otherwise inserted at Index: with 3 controls, Index 5 lands at position 3, while Index 1
        /// lands at position 1 and shifts the rest down. A negative Index makes Insert throw.
        /// </summary>
        public void AddChild(IMiXml xml)
        {
            if (Controls == null)
                Controls = new List<Control>();

            Control control = xml as Control;
            if(control != null && !Controls.Any(c => c.Name.IsEqual(control.Name, true)))
            {
                if (control.Index > Controls.Count)
                    Controls.Add(control);
                else
                    Controls.Insert(control.Index, control);
            }
        }

        public void RemoveChild(IMiXml xml)
        {
            Control control = xml as Control;
            if(control != null)
            {
                // Remove first tries the control's own equality; an unchanged count means nothing
                // matched that way.
                int originalCount = Controls.Count;
                Controls.Remove(control);
                if(Controls.Count == originalCount)
                {
                    // The fallback matches Application and Name concatenated together; if nothing
                    // matches, toRemove is null and the Remove call leaves the list unchanged.
                    var toRemove = Controls.Find(c => (c?.Application + c?.Name) == (xml.Application + xml.Name));
                    Controls.Remove(toRemove);
                }
            }
        }

		public List<Tab> Tabs { get; set; }

		#endregion IMiXml contract

		#region IRibbonXml contract


		/// <summary>
		/// Remove control for a specified application
		/// </summary>
		public void RemoveChild(string name, string application)
        {
            // Only the first control matching both name and application is removed, and Controls
            // must not be null here.
            Control control = this.Controls.FirstOrDefault(c => c.Name.IsEqual(name, true) && c.Application.IsEqual(application, true));
            if (control != null)
            {
                this.Controls.Remove(control);
            }
        }

        /// <summary>
        /// Always copies the identity and layout fields onto a new Group; Controls and Groups are
        /// not copied, so the clone has no children.
        /// </summary>
        public IRibbonXml Clone(bool isMapinfoControl, StateOfChange changingState )
        {
            Group newControl = new Group()
            {
                Name = this.Name,
                Application = this.Application,
                Index = this.Index,
                Visible = this.Visible,
                IsLarge = this.IsLarge,
                ParentControlName = this.ParentControlName,
                TabName = this.TabName,
                Comment = this.Comment,          
                HideInEdition = this.HideInEdition
            };

			// Because && binds tighter than ||, Caption is copied when it is marked as changed, or
			// when the group is not a MapInfo control, or when it is a MapInfoRT resource. An
			// unchanged MapInfo group outside MapInfoRT therefore gets a null Caption.
			if (changingState.Contains(ChangeState.Caption) || !IsMapInfoControl || this.Application == "MapInfoRT" && this.IsMapInfoRTresource)
            {
                newControl.Caption = this.Caption;
                
            }
            
            // Ids, key tip, icons, tooltips and MaxIndex are carried over only for non-MapInfo
            // groups or MapInfoRT resources, and otherwise stay unset on the copy.
            if(!IsMapInfoControl || (this.Application == "MapInfoRT" && this.IsMapInfoRTresource))
            {
                newControl.GroupId = this.GroupId;
                newControl.RibbonTabId = this.RibbonTabId;
                newControl.KeyTip = this.KeyTip;
                newControl.LargeIconName = this.LargeIconName;
                newControl.SmallIconName = this.SmallIconName;
                newControl.IconDll = this.IconDll;
                newControl.ToolTipDescription = this.ToolTipDescription;
                newControl.ToolTipText = this.ToolTipText;
                newControl.ToolTipDisabledText = this.ToolTipDisabledText;
                newControl.MaxIndex = this.MaxIndex;
            }

            return newControl;
        }


		#endregion IRibbonXml contract

	}
}
