/*
 * Represents one node of a tree control. It holds the node's text, child nodes, images, check
 * state, cell values and layout caches, and works out where the node is drawn. Constructors that
 * receive a control give the node a generated text and link it to that control and its parent
 * through InternalSetOwningControl. That method then passes the control on to the child collection
 * and the override. Serialization writes only values that differ from their defaults, the
 * protected constructor reads them back by name, and InitControl later attaches the rebuilt node
 * to a control. Position properties work in two layers: OverallLeft and OverallTop give
 * coordinates across the whole tree and are cached against the control's version counters, while
 * HorizontalPosition and VerticalPosition shift those by the scroll offset and the visible area.
 */
namespace Infragistics.Win.UltraWinTree

{
    using Infragistics.Shared;
    using Infragistics.Shared.Serialization;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinScrollBar;
    using Infragistics.Win.UltraWinTree.Resources;
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization;
    using System.Security.Permissions;
    using System.Windows.Forms;
    using System.Drawing.Design;
    using Infragistics.Win.Design;

    [Serializable, TypeConverter(typeof(UltraTreeNode.UltraTreeNodeTypeConverter))]
    public partial class UltraTreeNode : KeyedSubObjectBase, ISerializable, ICloneable, IComparable, ISelectableItem, IDeserializationCallback
    {
        /// <summary>
        /// Base for generated texts: the control-aware constructors append the control's counter,
        /// so a counter of 5 gives "Node5". ShouldSerializeText compares against this exact string,
        /// so "Node5" is still serialized while a text reset to "Node" is not.
        /// </summary>
        private const string defaultText = "Node";
        /// <summary>
        /// Window used by OverallTop. When the visible index is above this value and the node this
        /// many positions earlier has a stale vertical version, the tops are recalculated in one
        /// batch by CalculateOverallTops instead of by the previous-node chain.
        /// </summary>
        private const int largeArraySize = 1000;
        internal const int EXPANSION_INDICATOR_WIDTH = 9;
        internal const int CHECKBOX_WIDTH = 13;
        internal const int CHECKBOX_PADDING = 3;

        /// <summary>
        /// Child collection, created on first access through Nodes or restored by deserialization.
        /// It stays null for nodes whose children were never requested.
        /// </summary>
        private TreeNodesCollection nodes;
        private UltraTree owningControl;
        private string text = string.Empty;
        private System.Drawing.Size size;
        private IntPtr handle = IntPtr.Zero;
        private int index;
        private bool editing;
        private bool selected;
        private UltraTreeNode parent;
        private System.Drawing.Image image;
        private int imageHeight;
        private int imageWidth;
        private int textWidth;
        private int textOffset;
        private System.Drawing.Rectangle textRectangle = new System.Drawing.Rectangle(0, 0, 0, 0);
        private int level;
        private bool startTimerOK;
        /// <summary>
        /// Compared with the control's MetricsVersion in Size to decide whether the stored size
        /// must be measured again.
        /// </summary>
        private int metricsVersion;
        private object dataKey;
        private bool forceSuppresionOfExpansionIndicator;
        /// <summary>
        /// Cached top in whole-tree coordinates, where -1 means not yet computed. OverallTop trusts
        /// it only when it is above -1 and verticalPositionVersion matches the control's counter.
        /// It is internal, so code outside this class can also write it.
        /// </summary>
        internal int cachedOverallTop = -1;
        private uint verticalPositionVersion;
        /// <summary>
        /// Starts at -1, the value OverallTop treats as "not in the visible list", which makes it
        /// return -1.
        /// </summary>
        private int visibleIndex = -1;
        private string singleLineText;
        private bool multilineCached;
        private System.Drawing.Size constrainedTextSize;
        private System.Drawing.Size unconstrainedTextSize;
        private object editorContext;
        private System.Windows.Forms.AccessibleObject accessibilityObject;
        private System.Windows.Forms.AccessibleObject editorAccessibilityObject;
        private TreeNodeCellsCollection cellsCollection;
        internal object listObject;
        private PropertyDescriptorInfo propertyDescriptorInfo;
        internal bool isBandNode;
        private object sparseArrayOwnerData;
        private int boundRootDescendantCount;
        private ColumnSetLayoutManager.LayoutPositionCalculator layoutPositionCalculator;
        private AllowCellEdit allowCellEdit;
        private System.Collections.Hashtable cellValues;
        private System.Collections.Hashtable pendingCellValues;
        private int verifiedDataListVersion;
        private System.Collections.Hashtable changedBoundCellsHash;
        private int columnsCollectionVersion = int.MinValue;

         bool expanded;

        bool visible = true;

        Override overrideObj;

        System.Windows.Forms.CheckState checkState;

        bool enabled = true;

        ImagesCollection leftImages;

        VAlign leftImagesAlignment = VAlign.Middle;

        ImagesCollection rightImages;
        bool isImageFromImageList = false;

        VAlign rightImagesAlignment = VAlign.Middle;

        /// <summary>
        /// Leaves the node detached, with empty text and no key.
        /// </summary>
        public UltraTreeNode()
        {

        }
        /// <summary>
        /// The key doubles as the initial text. A null key leaves the text empty.
        /// </summary>
        public UltraTreeNode(string key) : base(key)
        {
            if (key != null)
            {
                this.text = key;
            }
        }
        /// <summary>
        /// A null text leaves the text empty rather than falling back to the key.
        /// </summary>
        public UltraTreeNode(string key, string text) : base(key)
        {
            if (text != null)
            {
                this.text = text;
            }
        }
        /// <summary>
        /// A null control returns at once, leaving a detached node with empty text and no counter
        /// value used. Otherwise exactly one counter value is taken from the control.
        /// </summary>
        internal UltraTreeNode(UltraTree owningControl, UltraTreeNode parent)
        {
            if (owningControl == null)
            {
                return;
            }
            int nodeIndex = owningControl.GetNextNodeIndexAndIncrement();
            // This goes through the Text setter while the control and parent fields are still
            // unset. The getter therefore returns the stored field, no collection is re-sorted,
            // and VerifyHScrollbar returns early.
            this.Text = defaultText + nodeIndex.ToString();
            this.InternalSetOwningControl(owningControl, parent);
        }
        /// <summary>
        /// With a non-null text, the counter is not advanced. With a null text, the counter is read
        /// from owningControl, so this path needs a control. Both branches write the field
        /// directly, so no change notification is raised.
        /// </summary>
        internal UltraTreeNode(UltraTree owningControl, UltraTreeNode parent, string key, string text) : base(key)
        {
            if (text != null)
            {
                this.text = text;
            }
            else
            {
                this.text = defaultText + owningControl.GetNextNodeIndexAndIncrement();
            }
            this.InternalSetOwningControl(owningControl, parent);
        }
        /// <summary>
        /// Every node points its PrimaryCollection at the control's root Nodes collection, whatever
        /// its depth. An existing child collection and override get the same control, so a whole
        /// subtree follows its root into a control. With a null control, only the two fields are
        /// assigned.
        /// </summary>
        internal void InternalSetOwningControl(UltraTree owningControl, UltraTreeNode parentNode)
        {
            this.owningControl = owningControl;
            this.parent = parentNode;
            if (this.owningControl != null)
            {
                this.PrimaryCollection = this.owningControl.Nodes;
                if (this.nodes != null)
                {
                    this.nodes.InternalSetOwningControl(owningControl, this);
                }
                if (this.HasOverride)
                {
                    this.overrideObj.InternalSetOwningControl(owningControl);
                }
            }
        }

        /// <summary>
        /// Reads back whatever entries GetObjectData wrote. Entries are matched by name, unknown
        /// names are ignored, and missing names keep the field defaults, such as visible true and
        /// enabled true. No owning control is set here; InitControl does that after
        /// deserialization.
        /// </summary>
        protected UltraTreeNode(SerializationInfo info, StreamingContext context)
        {
            foreach (SerializationEntry entry in info)
            {
                switch (entry.Name)
                {
                    case "CheckedState":
                        this.checkState = (System.Windows.Forms.CheckState)Utils.DeserializeProperty(entry, typeof(System.Windows.Forms.CheckState), this.checkState);
                        break;
                    case "Enabled":
                        this.enabled = (bool)Utils.DeserializeProperty(entry, typeof(bool), this.enabled);
                        break;
                    case "LeftImages":
                        this.leftImages = (ImagesCollection)Utils.DeserializeProperty(entry, typeof(ImagesCollection), this.leftImages);
                        break;
                    case "LeftImagesAlignment":
                        this.leftImagesAlignment = (VAlign)Utils.DeserializeProperty(entry, typeof(VAlign), this.leftImagesAlignment);
                        break;
                    case "RightImages":
                        this.rightImages = (ImagesCollection)Utils.DeserializeProperty(entry, typeof(ImagesCollection), this.rightImages);
                        break;
                    case "RightImagesAlignment":
                        this.rightImagesAlignment = (VAlign)Utils.DeserializeProperty(entry, typeof(VAlign), this.rightImagesAlignment);
                        break;
                    case "Key":
                        // Key is assigned through the property, unlike the other entries, which
                        // are written straight to their fields.
                        this.Key = (string)Utils.DeserializeProperty(entry, typeof(string), this.Key);
                        break;
                    case "Nodes":
                        this.nodes = (TreeNodesCollection)Utils.DeserializeProperty(entry, typeof(TreeNodesCollection), this.nodes);
                        break;
                    case "Override":
                        this.overrideObj = (Override)Utils.DeserializeProperty(entry, typeof(Override), this.Override);
                        break;
                    case TagSerializationName:
                        this.DeserializeTag(entry);
                        break;
                    case "Text":
                        this.text = (string)Utils.DeserializeProperty(entry, typeof(string), this.text);
                        break;
                    case "DataKey":
                        this.dataKey = Utils.DeserializeObjectProperty(entry);
                        break;
                    case "Expanded":
                        this.expanded = (bool)Utils.DeserializeProperty(entry, typeof(bool), this.expanded);
                        break;
                    case "ForceSuppressionOfExpansionIndicator":
                        this.forceSuppresionOfExpansionIndicator = (bool)Utils.DeserializeProperty(entry, typeof(bool), this.forceSuppresionOfExpansionIndicator);
                        break;
                    case "Visible":
                        this.visible = (bool)Utils.DeserializeProperty(entry, typeof(bool), this.visible);
                        break;
                    case "AllowCellEdit":
                        this.allowCellEdit = (AllowCellEdit)Utils.DeserializeProperty(entry, typeof(AllowCellEdit), this.allowCellEdit);
                        break;
                    case "CellValues":
                        this.cellValues = (System.Collections.Hashtable)Utils.DeserializeProperty(entry, typeof(System.Collections.Hashtable), this.cellValues);
                        break;
                    case "Cells":
                        this.cellsCollection = (TreeNodeCellsCollection)Utils.DeserializeProperty(entry, typeof(TreeNodeCellsCollection), this.cellsCollection);
                        break;
                }
            }
        }
        /// <summary>
        /// Orders nodes by Text, case-sensitively, using the current culture. The argument is cast
        /// to UltraTreeNode, so it must be a node.
        /// </summary>
        int IComparable.CompareTo(object obj)
        {
            return string.Compare(this.Text, ((UltraTreeNode)obj).Text, false, System.Globalization.CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Each value is written only when it differs from what the deserialization constructor
        /// would otherwise leave. Expanded is written only when true, Visible only when false, and
        /// the suppression flag only when true, so a missing entry restores the default.
        /// SerializeTag is always called and decides for itself what to write.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, SerializationFormatter=true)]
        protected virtual void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (this.ShouldSerializeCheckedState())
            {
                Utils.SerializeProperty(info, "CheckedState", this.CheckedState);
            }
            if (this.ShouldSerializeEnabled())
            {
                Utils.SerializeProperty(info, "Enabled", this.Enabled);
            }
            if (this.ShouldSerializeLeftImages())
            {
                Utils.SerializeProperty(info, "LeftImages", this.LeftImages);
            }
            if (this.ShouldSerializeLeftImagesAlignment())
            {
                Utils.SerializeProperty(info, "LeftImagesAlignment", this.LeftImagesAlignment);
            }
            if (this.ShouldSerializeRightImages())
            {
                Utils.SerializeProperty(info, "RightImages", this.RightImages);
            }
            if (this.ShouldSerializeRightImagesAlignment())
            {
                Utils.SerializeProperty(info, "RightImagesAlignment", this.RightImagesAlignment);
            }
            if (this.ShouldSerializeNodes())
            {
                Utils.SerializeProperty(info, "Nodes", this.nodes);
            }
            if (this.ShouldSerializeKey())
            {
                Utils.SerializeProperty(info, "Key", this.Key);
            }
            if (this.ShouldSerializeOverride())
            {
                Utils.SerializeProperty(info, "Override", this.Override);
            }
            this.SerializeTag(info);
            if (this.ShouldSerializeDataKey())
            {
                Utils.SerializeObjectProperty(info, "DataKey", this.DataKey);
            }
            if (this.ShouldSerializeText())
            {
                Utils.SerializeProperty(info, "Text", this.Text);
            }
            if (this.Expanded)
            {
                Utils.SerializeProperty(info, "Expanded", this.Expanded);
            }
            if (this.forceSuppresionOfExpansionIndicator)
            {
                Utils.SerializeProperty(info, "ForceSuppressionOfExpansionIndicator", this.forceSuppresionOfExpansionIndicator);
            }
            if (!this.Visible)
            {
                Utils.SerializeProperty(info, "Visible", this.Visible);
            }
            if (this.ShouldSerializeAllowCellEdit())
            {
                Utils.SerializeProperty(info, "AllowCellEdit", this.AllowCellEdit);
            }
            if (this.ShouldSerializeCellValues())
            {
                Utils.SerializeProperty(info, "CellValues", this.cellValues);
            }
            if (this.ShouldSerializeCells())
            {
                Utils.SerializeProperty(info, "Cells", this.cellsCollection);
            }
        }
         
        /// <summary>
        /// Forwards to the protected virtual overload, so subclasses that override GetObjectData
        /// are used by formatters too.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags=SecurityPermissionFlag.SerializationFormatter)]
        void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
        {
            this.GetObjectData(info, context);
        }

        /// <summary>
        /// Attaches a deserialized node to a control as a root (no parent). Cached cell values are
        /// verified only after the control is set. A deserialized Cells collection is bound to this
        /// node and its property changes are routed to SubObjectPropChangeHandler.
        /// </summary>
        internal void InitControl(UltraTree control)
        {
            this.InternalSetOwningControl(control, null);
            if (this.cellValues != null)
            {
                this.VerifyCachedCellValues();
            }
            if (this.cellsCollection != null)
            {
                this.cellsCollection.InitNode(this);
                this.cellsCollection.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
            }
        }

        /// <summary>
        /// True as soon as any listed property differs from its default; the || chain stops at the
        /// first hit. The list includes Selected and Tag, but not Expanded, CellValues or Cells, so
        /// a node whose only difference is one of those returns false here.
        /// </summary>
        internal bool ShouldSerialize()
        {
            return this.ShouldSerializeKey() ||
                this.ShouldSerializeText() ||
                this.ShouldSerializeNodes() ||
                this.ShouldSerializeCheckedState() ||
                this.ShouldSerializeEnabled() ||
                this.ShouldSerializeSelected() ||
                this.ShouldSerializeTag() ||
                this.ShouldSerializeDataKey() ||
                this.ShouldSerializeLeftImages() ||
                this.ShouldSerializeRightImages() ||
                this.ShouldSerializeOverride() ||
                this.ShouldSerializeLeftImagesAlignment() ||
                this.ShouldSerializeRightImagesAlignment() ||
                this.ShouldSerializeVisible() ||
                this.ShouldSerializeAllowCellEdit();
        }

        /// <summary>
        /// Restores every property to its default. ResetText goes through the Text setter, so it
        /// can re-sort the containing collection and raise notifications.
        /// </summary>
        internal void Reset()
        {
            this.ResetText();
            this.ResetCheckedState();
            this.ResetEnabled();
            this.ResetSelected();
            this.ResetTag();
            this.ResetDataKey();
            this.ResetLeftImages();
            this.ResetLeftImagesAlignment();
            this.ResetRightImages();
            this.ResetRightImagesAlignment();
            this.ResetNodes();
            this.ResetOverride();
            this.ResetKey();
            this.ResetVisible();
            this.ResetAllowCellEdit();
        }

        /// <summary>
        /// Unhooks the change handler before disposing the children, so the disposed collection no
        /// longer reports to this node. Clearing the field means a later Nodes access builds a
        /// fresh, empty collection.
        /// </summary>
        protected override void OnDispose()
        {
            if (this.nodes != null)
            {
                this.nodes.SubObjectPropChanged -= new PropChangeEventHandler(this.SubObjectPropChangeHandler);
                this.nodes.Dispose();
                this.nodes = null;
            }
        }

        /// <summary>
        /// Caches the node's position among its siblings. The cache is reused only if it is in
        /// range and the collection still holds this node at that slot. For example, after an
        /// earlier sibling is removed, slot 3 may hold another node, so IndexOf is run again and
        /// the result cached. With no parent collection, the property returns 0.
        /// </summary>
        [LocalizedDescription("LD_UltraTreeNode_P_Index"), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedCategory("LC_Data")]
        public int Index
        {
            get
            {
                TreeNodesCollection parentNodes = this.ParentNodesCollection;
                if (parentNodes == null)
                {
                    return 0;
                }
                if (this.index < 0 || this.index >= parentNodes.Count || this != parentNodes.GetNodeWithoutVerification(this.index))
                {
                    this.index = parentNodes.IndexOf((IKeyedSubObject)this);
                }
                return this.index;
            }
        }

        [LocalizedCategory("LC_Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Browsable(false), LocalizedDescription("LD_UltraTreeNode_P_Nodes")]
        public TreeNodesCollection Nodes
        {
            // Creates the child collection on first access and subscribes to its changes. It also
            // re-syncs the control with the parent's control when the two differ, so a node
            // reached under a parent in another tree adopts that tree before its children are
            // returned.
            get
            {
                if (this.nodes == null)
                {
                    this.nodes = new TreeNodesCollection(this.owningControl, this);
                    this.nodes.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
                }
                if (this.parent != null && this.owningControl != this.parent.Control)
                {
                    this.InternalSetOwningControl(this.parent.Control, this.parent);
                }
                return this.nodes;
            }
        }

        /// <summary>
        /// Serialized only if the collection exists and reports something worth saving itself.
        /// </summary>
        private bool ShouldSerializeNodes()
        {
            if (this.nodes != null)
            {
                return this.nodes.ShouldSerialize();
            }
            return false;
        }

        /// <summary>
        /// Drops the collection reference so the next Nodes access creates an empty one, then
        /// raises the Nodes change.
        /// </summary>
        private void ResetNodes()
        {
            this.nodes = null;
            this.NotifyPropChange(PropertyIds.Nodes);
        }

        [LocalizedDescription("LD_UltraTreeNode_P_Control"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false), LocalizedCategory("LC_Data")]
        public UltraTree Control
        {
            get { return this.owningControl; }
        }

        [Editor(typeof(MultiLineTextEditor), typeof(UITypeEditor)), LocalizedDescription("LD_UltraTreeNode_P_Text"), LocalizedCategory("LC_Data"), Localizable(true)]
        public virtual string Text
        {
            // In a control that has a text column and does not use the Text property, the text
            // comes from the cell value of that column. A null or DBNull value yields the column's
            // NullText; anything else is formatted by the column's editor. Detached nodes always
            // return the stored field.
            get
            {
                if (this.owningControl != null)
                {
                    UltraTreeColumnSet columnSet = this.DataColumnSetResolved;
                    UltraTreeNodeColumn textColumn = columnSet != null ? columnSet.SettingsResolved.NodeTextColumn : null;
                    if (!this.ShouldUseTextProperty && textColumn != null)
                    {
                        object cellValue = this.GetCellValue(textColumn);
                        if (cellValue == null || cellValue == DBNull.Value)
                        {
                            return textColumn.SettingsResolved.NullText;
                        }
                        EmbeddableEditorBase editor = textColumn.SettingsResolved.Editor;
                        return editor.DataValueToText(cellValue, (EmbeddableEditorOwnerBase)textColumn.EditorOwner, textColumn);
                    }
                }
                return this.text;
            }
            set
            {
                // Compares against the resolved Text, so on a bound node assigning the text the
                // cell currently shows does nothing. A null value is stored as an empty string,
                // and the cached single-line text is cleared because it derives from the stored
                // text.
                if (value != this.Text)
                {
                    this.text = value != null ? value : string.Empty;
                    this.singleLineText = null;
                    this.NotifyPropChange(PropertyIds.Text);
                    // Re-sorts whichever collection holds this node: the parent's children, or the
                    // control's root nodes. A text change can move the node under a text-based
                    // sort.
                    if (this.parent != null)
                    {
                        this.parent.Nodes.ApplySort();
                    }
                    else if (this.owningControl != null)
                    {
                        this.owningControl.Nodes.ApplySort();
                    }
                    // The text width affects the node's measured size, so the size is marked stale
                    // and the horizontal scroll range is rechecked.
                    this.RecalcSize = true;
                    this.VerifyHScrollbar();
                }
            }
        }

        /// <summary>
        /// Acts only when the horizontal scrollbar is showing. A change in width can then change
        /// the scroll range, so it is recalculated.
        /// </summary>
        private void VerifyHScrollbar()
        {
            if (this.owningControl == null)
            {
                return;
            }
            if (this.owningControl.IsHorizontalScrollShown)
            {
                this.RecalcSize = true;
                this.owningControl.ScrollbarControl.RecalcHScroll();
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public virtual bool ShouldSerializeText()
        {
            // Uses the resolved Text, so bound nodes are judged by the cell text they display.
            return !this.Text.Equals(defaultText);
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetText()
        {
            // Goes through the setter, so resetting raises notifications and re-sorts just like an
            // ordinary assignment.
            this.Text = defaultText;
        }

        public override string ToString()
        {
            return this.Text;
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedDescription("LD_UltraTreeNode_P_IsActive"), LocalizedCategory("LC_Data")]
        public bool IsActive
        {
            get
            {
                return this.owningControl != null && this.owningControl.ActiveNode == this;
            }
        }

        [LocalizedDescription("LD_UltraTreeNode_P_Bounds"), LocalizedCategory("LC_Appearance"), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public System.Drawing.Rectangle Bounds
        {
            // Left and top are in control coordinates, taken from HorizontalPosition and
            // VerticalPosition. The width is the measured width, while the height is replaced by
            // ItemHeightResolved, so override heights apply.
            get
            {
                int top = this.VerticalPosition;
                int left = this.HorizontalPosition;
                int width = 0;
                int height = 0;
                this.CalcItemSizeInternal(out height, out width);
                height = this.ItemHeightResolved;
                return new System.Drawing.Rectangle(left, top, width, height);
            }
        }

        internal System.Drawing.Size Size
        {
            // A detached node measures every time. An attached node reuses the stored size while
            // its metricsVersion matches the control's.
            get
            {
                if (this.owningControl == null || this.metricsVersion != this.owningControl.MetricsVersion)
                {
                    int width = 0;
                    int height = 0;
                    this.CalcItemSizeInternal(out height, out width);
                    this.size = new System.Drawing.Size(width, height);
                }
                return this.size;
            }
        }

        internal int HorizontalPosition
        {
            // Converts OverallLeft into control coordinates by removing the horizontal scroll
            // offset and adding the viewable area's left edge. For example, OverallLeft 40, scroll
            // 15 and area left 2 give 27.
            get
            {
                if (this.owningControl == null)
                {
                    return 0;
                }
                int position = this.OverallLeft - this.owningControl.GetScrollPosition(ScrollBarType.horizontal);
                return position + this.owningControl.ViewableArea.Left;
            }
        }

        internal int VerticalPosition
        {
            // Measured relative to the control's top node. The top node itself sits at the top of
            // the inner area plus its spacing-before. Any other node is offset by the difference
            // of the two overall tops. For example, tops of 150 and 110, area top 1 and
            // spacing-before 4 give 150 - 110 + 1 + 4 = 45, which is 40 below the top node's 5. A
            // missing top node or an invisible node (-1) gives 0.
            get
            {
                if (this.owningControl == null)
                {
                    return 0;
                }
                int areaTop = this.owningControl.UIElement.RectInsideBorders.Top;
                UltraTreeNode topNode = this.owningControl.TopNode;
                if (topNode == null)
                {
                    return 0;
                }
                if (this == topNode)
                {
                    return areaTop + this.NodeSpacingBeforeResolved;
                }
                int overallTop = this.OverallTop;
                if (overallTop == -1)
                {
                    return 0;
                }
                return overallTop - topNode.OverallTop + areaTop + topNode.NodeSpacingBeforeResolved;
            }
        }

        internal int OverallLeft
        {
            // Indents by level, and drops one indent step when the root level is not indented. For
            // example, level 3 with Indent 19 gives 57, or 38 without root indentation; level 0
            // always gives 0. Outlook Express view style lays every node at 0.
            get
            {
                if (this.owningControl == null)
                {
                    return 0;
                }
                if (this.owningControl.IsViewStyleOutlookExpress)
                {
                    return 0;
                }
                int left = this.level * this.owningControl.Indent;
                if (!this.owningControl.ShouldIndentRootLevel && this.level >= 1)
                {
                    left -= this.owningControl.Indent;
                }
                return left;
            }
        }

        internal int OverallTop
        {
            // Gives the top in whole-tree coordinates as a running sum over the visible list. Each
            // node's top is the previous node's top, plus its item height and spacing-after, plus
            // this node's spacing-before. For example, 20 + 18 + 2 + 3 = 43. The recursion stops
            // at a cached value or at visible index 0, whose top is only its own spacing-before.
            get
            {
                if (this.owningControl == null)
                {
                    return 0;
                }
                if (this.VerticalPositionVersion == this.owningControl.VerticalPositionVersion && this.cachedOverallTop > -1)
                {
                    return this.cachedOverallTop;
                }
                if (this.VisibleIndex == -1)
                {
                    return -1;
                }
                // Stamps the version before computing, so the cachedOverallTop assigned below
                // counts as current for this layout pass.
                this.VerticalPositionVersion = this.owningControl.VerticalPositionVersion;
                if (this.VisibleIndex == 0)
                {
                    this.cachedOverallTop = this.NodeSpacingBeforeResolved;
                    return this.cachedOverallTop;
                }
                // For deep indexes whose window start is stale, the batch recalculation runs from
                // 1000 nodes back, and the field is returned afterwards instead of recursing.
                if (this.VisibleIndex > largeArraySize)
                {
                    int startIndex = this.VisibleIndex - largeArraySize;
                    UltraTreeNode startNode = this.owningControl.VisibleNodesArray[startIndex] as UltraTreeNode;
                    if (startNode.VerticalPositionVersion != this.owningControl.VerticalPositionVersion)
                    {
                        this.owningControl.CalculateOverallTops(startIndex, this.VisibleIndex);
                        return this.cachedOverallTop;
                    }
                }
                var visibleNodes = this.owningControl.VisibleNodesArray;
                int nodeIndex = this.VisibleIndex;
                if (nodeIndex == 0)
                {
                    this.cachedOverallTop = this.NodeSpacingBeforeResolved;
                    return this.cachedOverallTop;
                }
                if (this.visibleIndex == -1)
                {
                    return -1;
                }
                UltraTreeNode previousNode = visibleNodes[nodeIndex - 1] as UltraTreeNode;
                this.cachedOverallTop = previousNode.OverallTop + previousNode.ItemHeightResolved + previousNode.NodeSpacingAfterResolved + this.NodeSpacingBeforeResolved;
                return this.cachedOverallTop;
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedDescription("LD_UltraTreeNode_P_ItemHeightResolved"), LocalizedCategory("LC_Data")]
        public int ItemHeightResolved
        {
            // Resolves the height in order of precedence: the node's own override, then the
            // override of its collection, then the control's override for this level, then the
            // control-wide value. A control value of -1, or no control, falls back to the measured
            // Size height.
            get
            {
                if (this.HasOverride && this.overrideObj.ShouldSerializeItemHeight())
                {
                    return this.overrideObj.ItemHeight;
                }
                Override nodesOverride = this.GetNodesOverride();
                if (nodesOverride != null && nodesOverride.ShouldSerializeItemHeight())
                {
                    return nodesOverride.ItemHeight;
                }
                if (this.owningControl != null && this.owningControl.HasNodeLevelOverride(this.level) && this.owningControl.NodeLevelOverrides[this.level].ShouldSerializeItemHeight())
                {
                    return this.owningControl.NodeLevelOverrides[this.level].ItemHeight;
                }
                int height = -1;
                if (this.owningControl != null)
                {
                    height = this.owningControl.ItemHeightResolved;
                }
                if (height == -1)
                {
                    height = this.Size.Height;
                }
                return height;
            }
        }

        internal int Indentation
        {
            // Gives one Indent step for child nodes, and for root nodes only when the control
            // indents its root level. It gives 0 when detached or in Outlook Express view style.
            get
            {
                int indentation = 0;
                if (!this.IsRootLevelNode || (this.owningControl != null && this.owningControl.ShouldIndentRootLevel))
                {
                    if (this.owningControl != null && !this.owningControl.IsViewStyleOutlookExpress)
                    {
                        indentation = this.owningControl.Indent;
                    }
                }
                return indentation;
            }
        }

        [Obsolete("Use Bounds property instead.", false), EditorBrowsable(EditorBrowsableState.Never)]
        public void CalcItemSize(out int height, out int width)
        {
            this.CalcItemSizeInternal(out height, out width);
        }
    }
}
