using System;
using System.Collections.Specialized;
using System.Xml.Serialization;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Configuration;
using System.Drawing;
using System.Reflection;
using System.Reflection.Emit;

using System.Windows.Forms;
using System.Windows.Forms.ComponentModel;
using System.Data.Common;
using System.Security.Permissions;

using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraWinToolTip;
using Infragistics.Win.UltraWinTree.Design;
using Infragistics.Win.UltraWinScrollBar;
using Infragistics.Shared.Serialization;
using Infragistics.Win.Printing;
using Infragistics.Win.Collections;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTabs;
using System.Runtime.InteropServices.ComTypes;
using Infragistics.Win.UltraWinDataSource;
using System.Linq;
using Infragistics.Security.Permissions;

using KeyActionType = Infragistics.Win.UltraWinTree.KeyActionType;

namespace Infragistics.Win.UltraWinTree
{
	#region ** UltraTree **

	/// <summary>
	/// Provides a tree control for class ui displays that allows control of the tree structure and contents.
	/// </summary>
	[ LicenseProvider( typeof(Infragistics.Shared.UltraLicenseProvider) ) ]	
	[Designer("Infragistics.Win.UltraWinTree.Design.UltraTreeDesigner, Infragistics2.Win.v7.3.Design, Version=7.3.20073.38, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb")]
	[System.ComponentModel.Design.Serialization.DesignerSerializer(typeof(UltraTree.TreeCodeDomSerializer), typeof(System.ComponentModel.Design.Serialization.CodeDomSerializer))]
	[DefaultProperty("Nodes")]
	[ToolboxBitmapAttribute(typeof(UltraTree), "ToolboxBitmaps.CLR2.UltraTree.bmp")]
	[ UltraLicense( "UltraTree" ) ]
	[ ComplexBindingProperties("DataSource", "DataMember") ]
	[DefaultEvent("AfterSelect")]
	[LocalizedDescription("LD_UltraTree")]
	public partial class UltraTree : Infragistics.Win.UltraWinTree.UltraControlBase, Infragistics.Shared.IUltraLicensedComponent, 
		Infragistics.Win.UltraWinTree.ISelectionManager,
		System.ComponentModel.ISupportInitialize,
		Infragistics.Win.UltraWinTree.IScrollableControl,
		Infragistics.Win.UltraWinTree.ISilentTextBoxOwner,
		Infragistics.Win.UltraWinTree.IImageListProvider,
		Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo,		
		System.Configuration.IPersistComponentSettings		
	{
		#region Private Variables
		/// <summary>
		/// The default image width and height, in pixels.
		/// </summary>
		internal const int DEFAULT_IMAGES_SIZE = 16;
		/// <summary>
		/// The number of pixels one small horizontal scroll step moves.
		/// </summary>
		internal const int HORIZONTAL_SCROLL_SMALL_CHANGE = 16;
		/// <summary>
		/// The longest interval, in milliseconds, between ticks of the horizontal auto-scroll
		/// timer.
		/// </summary>
		internal const int HORIZONTAL_SCROLL_TIMER_MAX_INTERVAL = 250; 

		/// <summary>
		/// The default indent, in pixels, per node level.
		/// </summary>
		internal const int DEFAULT_INDENT = 19;
		internal const int DEFAULT_IMAGE_PADDING = 3; 

		/// <summary>
		/// Keystrokes that arrive within this many milliseconds of each other are treated as one
		/// incremental search string.
		/// </summary>
		internal const int KEYBOARD_SEARCH_INTERVAL = 500;

		/// <summary>
		/// The distance, in pixels, from the edge of the control within which a drag starts
		/// auto-scrolling.
		/// </summary>
		private const int autoDragScrollThreshold = 15;

		internal const bool defaultSynchronizeCurrencyManager = false;

		internal const ShowBandNodes defaultShowBandNodes = ShowBandNodes.OnlyForSiblingBands;

		/// <summary>
		/// How long, in milliseconds, the pointer must hover over a node during a drag before the
		/// hover timer acts.
		/// </summary>
		internal const int AUTO_DRAG_HOVER_INTERVAL_DEFAULT = 2000;

		Infragistics.Shared.UltraLicense license = null;


		private UltraTreeUIElement element = null;
		private UIElementBorderStyle borderStyle = UIElementBorderStyle.Inset;



		private TreeNodesCollection nodes;
		private Override overrideObj;

		private Infragistics.Shared.SubObjectPropChangeEventHandler subObjectPropChangeHandler;

		// keep track of next available node index
		// to save having to search for it
		// when a node is added
		private int nextNodeIndex;

		/// <summary>
		/// The node that currently has focus; it can be null when no node is active.
		/// </summary>
		private UltraTreeNode activeNode = null;
		private UltraTreeNode hotTrackingNode = null;

		private SelectedNodesCollection initialSelection = null;
		private SelectedNodesCollection selectedNodes = null;
		/// <summary>
		/// The anchor node used when a range of nodes is selected.
		/// </summary>
		private UltraTreeNode pivotItem = null;
			
		private ISelectionStrategyFilter selectionStrategyFilter = null;
		private ISelectionStrategy defaultSelectionStrategy = null;
			
		private NodeConnectorStyle nodeConnectorStyle;

		private System.Windows.Forms.ImageList imageList;

		private NodeLevelOverridesCollection nodeLevelOverrides;

		private AppearanceHolder appearanceHolder;
		private AppearancesCollection appearances;

		private ScrollbarControl scrollbarControl;

		TreeKeyActionMappings keyActionMappings = null;

		/// <summary>
		/// The first node shown at the top of the visible area; it can be null.
		/// </summary>
		private UltraTreeNode topNode = null;

		internal LabelEditNodeBase labelEditNode;

		private TreeEventManager eventManager;

		// cache a Hybriddictionary of our nodes by key
		//
		private System.Collections.Specialized.HybridDictionary treeNodeKeys = null;

		private bool initializing = false;

		private Infragistics.Win.UltraWinScrollBar.ScrollBarLook scrollbarLook = new Infragistics.Win.UltraWinScrollBar.ScrollBarLook();

		internal System.EventHandler keyboardTimerTickHandler;
		internal System.Windows.Forms.Timer keyboardTimer;
		internal System.EventHandler dragHoverTimerTickHandler;
		internal System.Windows.Forms.Timer dragHoverTimer;
		private UltraTreeNode lastHoverNode;
		internal bool dragInProgress;
		internal ToolTip toolTip;
		private bool fullRowSelect;
		/// <summary>
		/// The label text before editing began, kept so an edit can be rolled back.
		/// </summary>
		private string oldLabelEditText;
		private VisibleNodesManager visibleNodesManager;
		/// <summary>
		/// A version counter for the vertical scroll position. It is unsigned, so incrementing it
		/// past its maximum wraps to zero rather than throwing, unless the code runs in a checked
		/// context.
		/// </summary>
		private uint verticalPositionVersion;
		private bool isScrollingVertically;
		private bool isOnNodePropertyEditor;
		private bool isInExternalDragDropOperation;
		private EditorWithText defaultEditor;
		private UltraTree.UltraTreeEditorOwner editorOwner;
		private System.Windows.Forms.Keys lastEditorKeyDownKeyData;
		private bool inBeginEdit;
		private bool inEndEdit;
		private UltraTreeNode showingTipForNode;
		private bool isDeserializing;
		/// <summary>
		/// A timer that runs while the mouse button is held down.
		/// </summary>
		private System.Windows.Forms.Timer mouseDownTimer;
		/// <summary>
		/// A weak reference, so holding on to the editor control's form does not keep that form
		/// alive after it has been closed.
		/// </summary>
		private System.WeakReference editorControlForm;
		/// <summary>
		/// Records whether the control has painted at least once.
		/// </summary>
		private bool hasPainted;
		private bool saveSettings;
		private UltraTree.UltraTreeApplicationSettings settings;
		private SaveSettingsFormat saveSettingsFormat;
		private UltraTreeColumnSettings columnSettings;
		private UltraTreeNodeColumn selectedColumn;
		private UltraTree.UltraTreeGridBagLayoutDragManager gridBagLayoutDragManager;
		private System.Windows.Forms.Cursor spanResizeCursorVert;
		private System.Windows.Forms.Cursor spanResizeCursorHorz;
		private bool synchronizeCurrencyManager;
		private ViewStyle viewStyle;
		private EditorWithText defaultCellEditor;
		private PropertyDescriptorManager propertyDescriptorManager;
		/// <summary>
		/// A counter rather than a flag, so that calls which disable designer change notifications
		/// can nest.
		/// </summary>
		private int internalDesignerChangeNotificationsDisabled;
		internal bool inSetBindingManagerPosition;
		private int boundRootDescendantCount;
		/// <summary>
		/// A version counter for the column structure, raised when the column layout changes so
		/// that cached layout data can tell whether it is stale.
		/// </summary>
		private int columnStructureVersion;
		private bool forceSpanResizeMode;
		private bool preventColumnOverlap;
		private UltraTreeNodeColumn activeCellColumn;
		private bool activeCellEditValueChanged;
		private bool isEditorInputKey;
		private bool cancelNextActivation;
		/// <summary>
		/// A version counter that is raised when sorting changes.
		/// </summary>
		private int sortVersion;
		internal bool preventPropChangeNotification;
		#endregion //Private Variables

		#region FireEvent

		/// <summary>
		/// Raises one of the tree's events by id. The args object is cast to the type that event
		/// expects, so a caller must pass an EventArgs of the matching type or an
		/// InvalidCastException is thrown. Nothing is raised while the control is initializing,
		/// when the event manager disallows the id, or when the id is not a defined TreeEventIds
		/// value.
		/// </summary>
		internal void FireEvent( TreeEventIds id, EventArgs e )
		{
			// Events are suppressed while the control is between BeginInit and EndInit, so
			// handlers never see a partly initialized tree.
			if( this.Initializing )
				return;

			// The event manager can block an id, for example while it is disabled or already in
			// progress. In that case the call returns before any handler runs and before the
			// in-progress count is touched.
			if ( ! this.EventManager.CanFireEvent( id ) )
				return;

			// Make sure the id is valid. It's possible that the event id is no longer
			// applicable but there is an event handler attached.
			// 
			if ( ! Enum.IsDefined( typeof(TreeEventIds), id ) )
				return;

			// The in-progress count is raised before dispatch and lowered in the finally block.
			// That keeps the count balanced even when a handler throws, so the event is never left
			// marked as in progress.
			this.EventManager.IncrementInProgress( id );

			// The switch covers only the listed ids. A defined id with no case here still raises
			// and lowers the in-progress count but calls no handler.
			try
			{
				switch ( id )
				{
					case TreeEventIds.AFTERCHECK:
						// The check, activate, collapse, expand, label-edit and node-update events
						// all share NodeEventArgs, either directly or through a derived cancelable
						// type.
						this.OnAfterCheck((NodeEventArgs)e);
						break;
					case TreeEventIds.AFTERACTIVATE:
						this.OnAfterActivate( (NodeEventArgs)e );
						break;
					case TreeEventIds.AFTERCOLLAPSE:
						this.OnAfterCollapse((NodeEventArgs)e);
						break;
					case TreeEventIds.AFTERDELETE:
						// AfterDelete and AfterCellActivate pass the args through as plain
						// EventArgs, so any EventArgs instance is accepted for these two ids.
						this.OnAfterDelete(e);
						break;
					case TreeEventIds.AFTEREXPAND:
						this.OnAfterExpand((NodeEventArgs)e);
						break;
					case TreeEventIds.AFTERLABELEDIT:
						this.OnAfterLabelEdit((NodeEventArgs)e);
						break;
					case TreeEventIds.AFTERSELECT:
						this.OnAfterSelect((SelectEventArgs)e);
						break;
					case TreeEventIds.BEFOREACTIVATE:
						this.OnBeforeActivate((CancelableNodeEventArgs)e);
						break;
					case TreeEventIds.BEFORECHECK:
						this.OnBeforeCheck((BeforeCheckEventArgs)e);
						break;
					case TreeEventIds.BEFORECOLLAPSE:
						this.OnBeforeCollapse((CancelableNodeEventArgs)e);
						break;
					case TreeEventIds.BEFOREDELETE:
						this.OnBeforeDelete((BeforeNodesDeletedEventArgs)e);
						break;
					case TreeEventIds.BEFOREEXPAND:
						this.OnBeforeExpand((CancelableNodeEventArgs)e);
						break;
					case TreeEventIds.BEFORELABELEDIT:
						this.OnBeforeLabelEdit( (CancelableNodeEventArgs)e );
						break;
					case TreeEventIds.BEFORESELECT:
						this.OnBeforeSelect((BeforeSelectEventArgs)e);
						break;
					case TreeEventIds.SELECTIONDRAGSTART:
						// SelectionDragStart ignores the args it is given. Its
						// OnSelectionDragStart overload takes no parameters.
						this.OnSelectionDragStart();
						break;
					case TreeEventIds.VALIDATELABELEDIT:
						this.OnValidateLabelEdit((ValidateLabelEditEventArgs)e);
						break;
					case TreeEventIds.SCROLL:
						this.OnScroll((TreeScrollEventArgs)e);
						break;
					case TreeEventIds.AFTERCUT:
						this.OnAfterCut((AfterCutEventArgs)e);
						break;
					case TreeEventIds.AFTERCOPY:
						this.OnAfterCopy((AfterCopyEventArgs)e);
						break;
					case TreeEventIds.AFTERPASTE:
						this.OnAfterPaste((AfterPasteEventArgs)e);
						break;
					case TreeEventIds.BEFORECUT:
						this.OnBeforeCut((BeforeCutEventArgs)e);
						break;
					case TreeEventIds.BEFORECOPY:
						this.OnBeforeCopy((BeforeCopyEventArgs)e);
						break;
					case TreeEventIds.BEFOREPASTE:
						this.OnBeforePaste((BeforePasteEventArgs)e);
						break;
					case TreeEventIds.PASTEERROR:
						this.OnPasteError((PasteErrorEventArgs)e);
						break;
					case TreeEventIds.AFTERNODELAYOUTITEMRESIZE:
						this.OnAfterNodeLayoutItemResize( (AfterNodeLayoutItemResizeEventArgs)e );
						break;
					case TreeEventIds.AFTERSORTCHANGE:
						this.OnAfterSortChange( (AfterSortChangeEventArgs)e );
						break;
					case TreeEventIds.BEFORENODELAYOUTITEMRESIZE:
						this.OnBeforeNodeLayoutItemResize( (BeforeNodeLayoutItemResizeEventArgs)e );
						break;
					case TreeEventIds.BEFORESORTCHANGE:
						this.OnBeforeSortChange( (BeforeSortChangeEventArgs)e );
						break;
					case TreeEventIds.INITIALIZEDATANODE:
						this.OnInitializeDataNode( (InitializeDataNodeEventArgs)e );
						break;
					case TreeEventIds.BEFORENODESCOLLECTIONPOPULATED:
						this.OnBeforeDataNodesCollectionPopulated( (BeforeDataNodesCollectionPopulatedEventArgs)e );
						break;
					case TreeEventIds.AFTERNODESCOLLECTIONPOPULATED:
						this.OnAfterDataNodesCollectionPopulated( (AfterDataNodesCollectionPopulatedEventArgs)e );
						break;
					case TreeEventIds.COLUMNSETGENERATED:
						this.OnColumnSetGenerated( (ColumnSetGeneratedEventArgs)e );
						break;
					case TreeEventIds.BEFORECOLUMNMOVED:
						this.OnBeforeColumnMoved( (BeforeColumnMovedEventArgs)e );
						break;
					case TreeEventIds.AFTERCOLUMNMOVED:
						this.OnAfterColumnMoved( (AfterColumnMovedEventArgs)e );
						break;
					case TreeEventIds.BEFORENODELAYOUTITEMSPANRESIZE:
						this.OnBeforeNodeLayoutItemSpanResize( (BeforeNodeLayoutItemSpanResizeEventArgs)e );
						break;
					case TreeEventIds.AFTERNODELAYOUTITEMSPANRESIZE:
						this.OnAfterNodeLayoutItemSpanResize( (AfterNodeLayoutItemSpanResizeEventArgs)e );
						break;
					case TreeEventIds.BEFORECELLACTIVATE:
						this.OnBeforeCellActivate( (BeforeCellActivateEventArgs)e );
						break;
					case TreeEventIds.BEFORECELLDEACTIVATE:
						this.OnBeforeCellDeactivate( (BeforeCellDeactivateEventArgs)e );
						break;
					case TreeEventIds.BEFORECELLENTEREDITMODE:
						this.OnBeforeCellEnterEditMode( (BeforeCellEnterEditModeEventArgs)e );
						break;
					case TreeEventIds.BEFORECELLEXITEDITMODE:
						this.OnBeforeCellExitEditMode( (BeforeCellExitEditModeEventArgs)e );
						break;
					case TreeEventIds.AFTERCELLACTIVATE:
						this.OnAfterCellActivate( e );
						break;
					case TreeEventIds.AFTERCELLENTEREDITMODE:
						this.OnAfterCellEnterEditMode( (AfterCellEnterEditModeEventArgs)e );
						break;
					case TreeEventIds.AFTERCELLEXITEDITMODE:
						this.OnAfterCellExitEditMode( (AfterCellExitEditModeEventArgs)e );
						break;
					case TreeEventIds.CELLVALUECHANGED:
						this.OnCellValueChanged( (CellValueChangedEventArgs)e );
						break;
					case TreeEventIds.DATAERROR:
						this.OnDataError( (DataErrorEventArgs)e );
						break;
					case TreeEventIds.CELLVALIDATIONERROR:
						this.OnCellValidationError( (CellValidationErrorEventArgs)e );
						break;
					case TreeEventIds.AFTERNODEUPDATE:
						this.OnAfterNodeUpdate( (NodeEventArgs)e );
						break;
					case TreeEventIds.AFTERNODECANCELUPDATE:
						this.OnAfterNodeCancelUpdate( (NodeEventArgs)e );
						break;
					case TreeEventIds.BEFORENODEUPDATE:
						this.OnBeforeNodeUpdate( (CancelableNodeEventArgs)e );
						break;
					case TreeEventIds.BEFORENODECANCELUPDATE:
						this.OnBeforeNodeCancelUpdate( (CancelableNodeEventArgs)e );
						break;			
				}
			}
			finally
			{
				// This runs even if a handler throws, so the matching IncrementInProgress is
				// always undone.
				this.EventManager.DecrementInProgress( id );
			}
		}

		#endregion //FireEvent

		#region PublicEvents

		/// <summary>
		/// Occurs after a node has been activated.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterActivate")]
		public event AfterNodeChangedEventHandler AfterActivate
		{
			// Handlers are stored in the component's Events list under a per-event key rather than
			// in a delegate field, so no storage is used for events that have no subscribers.
			add
			{
				this.Events.AddHandler( EVENT_AFTERACTIVATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERACTIVATE, value );
			}
		}
		/// <summary>
		/// Occurs after the state of a the check box associated with a node has changed and the check box was manually clicked. 
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterCheck")]
		public event AfterNodeChangedEventHandler AfterCheck
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCHECK, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCHECK, value );
			}
		}
		/// <summary>
		/// Occurs after an expanded node has been collapsed.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterCollapse")]
		public event AfterNodeChangedEventHandler AfterCollapse
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCOLLAPSE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCOLLAPSE, value );
			}
		}
		/// <summary>
		/// Occurs after a copy operation.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterCopy")]
		public event AfterCopyEventHandler AfterCopy
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCOPY, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCOPY, value );
			}
		}
		/// <summary>
		/// Occurs after a cut operation.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterCut")]
		public event AfterCutEventHandler AfterCut
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCUT, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCUT, value );
			}
		}
		/// <summary>
		/// Occurs after one or more nodes have been deleted from the tree.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterDelete")]
		public event ChangedEventHandler AfterDelete
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERDELETE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERDELETE, value );
			}
		}
		/// <summary>
		/// Occurs after a collapsed node has been expanded.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterExpand")]
		public event AfterNodeChangedEventHandler AfterExpand
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTEREXPAND, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTEREXPAND, value );
			}
		}
		/// <summary>
		/// Occurs after a node's label has been set to a new value or, if the node is in edit mode, after the node's edit mode has been exited.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterLabelEdit")]
		public event AfterNodeChangedEventHandler AfterLabelEdit
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERLABELEDIT, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERLABELEDIT, value );
			}
		}
		/// <summary>
		/// Occurs after a paste operation.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterPaste")]
		public event AfterPasteEventHandler AfterPaste
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERPASTE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERPASTE, value );
			}
		}
		/// <summary>
		/// Occurs after a node has been selected or unselected, either by the end user or because the program set the Selected property.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterSelect")]
		public event AfterNodeSelectEventHandler AfterSelect
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERSELECT, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERSELECT, value );
			}
		}
		/// <summary>
		/// Occurs before a node is activated.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeActivate")]
		public event BeforeNodeChangedEventHandler BeforeActivate
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFOREACTIVATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFOREACTIVATE, value );
			}
		}
		/// <summary>
		/// Occurs before the state of the check box associated with a node has been changed and the check box was manually clicked.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeCheck")]
		public event BeforeCheckEventHandler BeforeCheck
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECHECK, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECHECK, value );
			}
		}
		/// <summary>
		/// Occurs before an expanded node is collapsed.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeCollapse")]
		public event BeforeNodeChangedEventHandler BeforeCollapse
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECOLLAPSE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECOLLAPSE, value );
			}
		}
		/// <summary>
		/// Occurs before a copy operation.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeCopy")]
		public event BeforeCopyEventHandler BeforeCopy
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECOPY, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECOPY, value );
			}
		}
		/// <summary>
		/// Occurs before a cut operation.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeCut")]
		public event BeforeCutEventHandler BeforeCut
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECUT, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECUT, value );
			}
		}
		/// <summary>
		/// Occurs before a node is removed from its parent node or from the tree if the node is a root node.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeDelete")]
		public event BeforeNodeDeleteChangedEventHandler BeforeDelete
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFOREDELETE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFOREDELETE, value );
			}
		}
		/// <summary>
		/// Occurs before a node goes into edit mode.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeLabelEdit")]
		public event BeforeNodeChangedEventHandler BeforeLabelEdit
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORELABELEDIT, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORELABELEDIT, value );
			}
		}
		/// <summary>
		/// Occurs before a node is expanded.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeExpand")]
		public event BeforeNodeChangedEventHandler BeforeExpand
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFOREEXPAND, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFOREEXPAND, value );
			}
		}
		/// <summary>
		/// Occurs before a paste operation.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforePaste")]
		public event BeforePasteEventHandler BeforePaste
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFOREPASTE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFOREPASTE, value );
			}
		}
		/// <summary>
		/// Occurs before a node has been selected or unselected, either by the end user or because the program set the Selected property.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeSelect")]
		public event BeforeNodeSelectEventHandler BeforeSelect
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORESELECT, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORESELECT, value );
			}
		}
		/// <summary>
		/// Occurs when an error occurs while pasting a set of nodes.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_PasteError")]
		public event PasteErrorEventHandler PasteError
		{
			add
			{
				this.Events.AddHandler( EVENT_PASTEERROR, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_PASTEERROR, value );
			}
		}
		/// <summary>
		/// Fires while scrolling the UltraTree.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_Scroll")]
		public event TreeScrollEventHandler Scroll
		{
			add
			{
				this.Events.AddHandler( EVENT_SCROLL, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_SCROLL, value );
			}
		}
		/// <summary>
		/// Fires when (a) at least one node has been selected and (b) the end user has started to drag the selected nodes.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_SelectionDragStart")]
		public event System.EventHandler SelectionDragStart
		{
			add
			{
				this.Events.AddHandler( EVENT_SELECTIONDRAGSTART, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_SELECTIONDRAGSTART, value );
			}
		}
		/// <summary>
		/// Occurs when the edited label of a node is validated.
		/// </summary>
		[ LocalizedDescription("LD_UltraTree_E_event") ]
		public event ValidateLabelEditEventHandler ValidateLabelEdit
		{
			add
			{
				this.Events.AddHandler( EVENT_VALIDATELABELEDIT, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_VALIDATELABELEDIT, value );
			}
		}

		/// <summary>
		/// Fires after a node's layout item is resized.
		/// </summary>
		[ LocalizedDescription("LD_UltraTree_E_AfterNodeLayoutItemResize")]
		public event AfterNodeLayoutItemResizeEventHandler AfterNodeLayoutItemResize
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERNODELAYOUTITEMRESIZE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERNODELAYOUTITEMRESIZE, value );
			}
		}

		/// <summary>
		/// Fires after nodes are sorted.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterSortChange")]
		[LocalizedCategory("LC_Behavior")]
		public event AfterSortChangeEventHandler AfterSortChange
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERSORTCHANGE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERSORTCHANGE, value );
			}
		}

		/// <summary>
		/// Fires before a node's layout item is resized.
		/// </summary>
		[ LocalizedDescription("LD_UltraTree_E_BeforeNodeLayoutItemResize")]
		[LocalizedCategory("LC_Behavior")]
		public event BeforeNodeLayoutItemResizeEventHandler BeforeNodeLayoutItemResize
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORENODELAYOUTITEMRESIZE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORENODELAYOUTITEMRESIZE, value );
			}
		}

		/// <summary>
		/// Fires before the node(s) are sorted.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeSortChange")]
		[LocalizedCategory("LC_Behavior")]
		public event BeforeSortChangeEventHandler BeforeSortChange
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORESORTCHANGE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORESORTCHANGE, value );
			}
		}


		/// <summary>
		/// This event is fired in databinding environment. When databinding nodes through a datasource, the UltraTreeNode objects are created on the fly. The InitializeDataNode event provides a way for you to initialize the node objects.
		/// </summary>
		[ LocalizedDescription("LD_UltraTree_E_InitializeDataNode") ]
		[LocalizedCategory("LC_Behavior")]
		public event InitializeDataNodeEventHandler InitializeDataNode
		{
			add
			{
				this.Events.AddHandler( EVENT_INITIALIZEDATANODE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_INITIALIZEDATANODE, value );
			}
		}


		/// <summary>
		/// Occurs before the node is populated with the nodes/columns collection from the corresponding record in the data component's currency manager.
		/// </summary>
		[ LocalizedDescription("LD_UltraTree_E_BeforeDataNodesCollectionPopulated") ]
		[LocalizedCategory("LC_Behavior")]
		public event BeforeDataNodesCollectionPopulatedEventHandler BeforeDataNodesCollectionPopulated
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORENODESCOLLECTIONPOPULATED, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORENODESCOLLECTIONPOPULATED, value );
			}
		}

		/// <summary>
		/// Occurs after the node is populated with the nodes/columns collection from the corresponding record in the data component's currency manager.
		/// </summary>
		[ LocalizedDescription("LD_UltraTree_E_AfterDataNodesCollectionPopulated") ]
		[LocalizedCategory("LC_Behavior")]
		public event AfterDataNodesCollectionPopulatedEventHandler AfterDataNodesCollectionPopulated
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERNODESCOLLECTIONPOPULATED, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERNODESCOLLECTIONPOPULATED, value );
			}
		}

		/// <summary>
		/// Occurs after the columns collection have been auto-generated or when any change has been made to the DataSource or DataMember.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_ColumnSetGenerated")]
		[LocalizedCategory("LC_Behavior")]
		public event ColumnSetGeneratedEventHandler ColumnSetGenerated
		{
			add
			{
				this.Events.AddHandler( EVENT_COLUMNSETGENERATED, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_COLUMNSETGENERATED, value );
			}
		}
		/// <summary>
		/// Occurs before a column is moved.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_BeforeColumnMoved")]
		[LocalizedCategory("LC_Behavior")]
		public event BeforeColumnMovedEventHandler BeforeColumnMoved
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECOLUMNMOVED, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECOLUMNMOVED, value );
			}
		}
		/// <summary>
		/// Occurs after a column is moved.
		/// </summary>
		[LocalizedDescription("LD_UltraTree_E_AfterColumnMoved")]
		[LocalizedCategory("LC_Behavior")]
		public event AfterColumnMovedEventHandler AfterColumnMoved
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCOLUMNMOVED, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCOLUMNMOVED, value );
			}
		}

		/// <summary>
		/// Occurs before a node's layout item is span-resized.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_UltraTree_E_BeforeNodeLayoutItemSpanResize")]
		public event BeforeNodeLayoutItemSpanResizeEventHandler BeforeNodeLayoutItemSpanResize
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORENODELAYOUTITEMSPANRESIZE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORENODELAYOUTITEMSPANRESIZE, value );
			}
		}

		/// <summary>
		/// Occurs after a node's layout item is span-resized.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_UltraTree_E_AfterNodeLayoutItemSpanResize")]
		public event AfterNodeLayoutItemSpanResizeEventHandler AfterNodeLayoutItemSpanResize
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERNODELAYOUTITEMSPANRESIZE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERNODELAYOUTITEMSPANRESIZE, value );
			}
		}

		/// <summary>
		/// Fires before a cell gets activated.
		/// </summary>
		[ LocalizedDescription( "LD_UltraTree_E_BeforeCellActivate" ) ]
		[LocalizedCategory("LC_Behavior")]
		public event BeforeCellActivateEventHandler BeforeCellActivate
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECELLACTIVATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECELLACTIVATE, value );
			}
		}

		/// <summary>
		/// Fires before a cell gets deactivated.
		/// </summary>
		[ LocalizedDescription( "LD_UltraTree_E_BeforeCellDeactivate" ) ]
		[LocalizedCategory("LC_Behavior")]
		public event BeforeCellDeactivateEventHandler BeforeCellDeactivate
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECELLDEACTIVATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECELLDEACTIVATE, value );
			}
		}

		/// <summary>
		/// Fires after a cell was activated.
		/// </summary>
		[ LocalizedDescription( "LD_UltraTree_E_AfterCellActivate" ) ]
		[LocalizedCategory("LC_Behavior")]
		public event System.EventHandler AfterCellActivate
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCELLACTIVATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCELLACTIVATE, value );
			}
		}

		/// <summary>
		/// Fires before a cell is put into edit mode.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[ LocalizedDescription("LD_E_UltraTree_BeforeCellEnterEditMode") ]
		public event BeforeCellEnterEditModeEventHandler BeforeCellEnterEditMode
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECELLENTEREDITMODE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECELLENTEREDITMODE, value );
			}
		}

		/// <summary>
		/// Fires after a cell is put into edit mode.
		/// </summary>
		[ LocalizedDescription("LD_E_UltraTree_AfterCellEnterEditMode") ]
		[LocalizedCategory("LC_Behavior")]
		public event AfterCellEnterEditModeEventHandler AfterCellEnterEditMode
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCELLENTEREDITMODE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCELLENTEREDITMODE, value );
			}
		}

		/// <summary>
		/// Fires before a cell exits edit mode.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[ LocalizedDescription("LD_E_UltraTree_BeforeCellExitEditMode") ]
		public event BeforeCellExitEditModeEventHandler BeforeCellExitEditMode
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORECELLEXITEDITMODE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORECELLEXITEDITMODE, value );
			}
		}

		/// <summary>
		/// Fires after a cell exits edit mode.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[ LocalizedDescription("LD_E_UltraTree_AfterCellExitEditMode") ]
		public event AfterCellExitEditModeEventHandler AfterCellExitEditMode
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERCELLEXITEDITMODE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERCELLEXITEDITMODE, value );
			}
		}
		
		/// <summary>
		/// Fires when a cell value has changed.
		/// </summary>
		[LocalizedCategory("LC_Data")]
		[ LocalizedDescription("LD_E_UltraTree_CellValueChanged") ]
		public event CellValueChangedEventHandler CellValueChanged
		{
			add
			{
				this.Events.AddHandler( EVENT_CELLVALUECHANGED, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_CELLVALUECHANGED, value );
			}
		}
		/// <summary>
		/// Fires when an error occurs in a cell.
		/// </summary>
		[LocalizedCategory("LC_Data")]
		[ LocalizedDescription("LD_E_UltraTree_DataError") ]
		public event DataErrorEventHandler DataError
		{
			add
			{
				this.Events.AddHandler( EVENT_DATAERROR, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_DATAERROR, value );
			}
		}
		/// <summary>
		/// Fires when a cell validation error occurs.
		/// </summary>
		[ LocalizedDescription("LD_E_UltraTree_CellValidationError") ]
		[LocalizedCategory("LC_Data")]
		public event CellValidationErrorEventHandler CellValidationError
		{
			add
			{
				this.Events.AddHandler( EVENT_CELLVALIDATIONERROR, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_CELLVALIDATIONERROR, value );
			}
		}
		/// <summary>
		/// Fires before a node is updated.
		/// </summary>
		[ LocalizedDescription("LD_E_UltraTree_BeforeNodeUpdate") ]
		[LocalizedCategory("LC_Data")]
		public event BeforeNodeUpdateEventHandler BeforeNodeUpdate
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORENODEUPDATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORENODEUPDATE, value );
			}
		}

		/// <summary>
		/// Fires after a node is updated after editing.
		/// </summary>
		[LocalizedCategory("LC_Data")]
		[ LocalizedDescription("LD_E_UltraTree_AfterNodeUpdate") ]
		public event AfterNodeUpdateEventHandler AfterNodeUpdate
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERNODEUPDATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERNODEUPDATE, value );
			}
		}

		/// <summary>
		/// Fires before the update in progress for a node is canceled.
		/// </summary>
		[ LocalizedDescription("LD_E_UltraTree_BeforeNodeUpdate") ]
		[LocalizedCategory("LC_Data")]
		public event BeforeNodeCancelUpdateEventHandler BeforeNodeCancelUpdate
		{
			add
			{
				this.Events.AddHandler( EVENT_BEFORENODECANCELUPDATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_BEFORENODECANCELUPDATE, value );
			}
		}

		/// <summary>
		/// Fires after the update in progress for a node has been canceled.
		/// </summary>
		[ LocalizedDescription("LD_E_UltraTree_AfterNodeCancelUpdate") ]
		[LocalizedCategory("LC_Data")]
		public event AfterNodeCancelUpdateEventHandler AfterNodeCancelUpdate
		{
			add
			{
				this.Events.AddHandler( EVENT_AFTERNODECANCELUPDATE, value );
			}
			remove
			{
				this.Events.RemoveHandler( EVENT_AFTERNODECANCELUPDATE, value );
			}
		}
		#endregion //PublicEvents

		#region OnMethods

		/// <summary>
		/// Raises AfterActivate. The handler is looked up in the Events list and invoked only when
		/// one is registered, so overriding this method without calling the base implementation
		/// stops the event from reaching subscribers.
		/// </summary>
		protected virtual void OnAfterActivate( NodeEventArgs e )
		{
			// The "as" cast yields null when nothing is subscribed under this key, and the null
			// check below then skips the call.
			AfterNodeChangedEventHandler eh = this.Events[EVENT_AFTERACTIVATE] as AfterNodeChangedEventHandler;

			if (eh != null)
				eh(this, e);
		}

		/// <summary>
		/// Raises AfterCheck. Subscribers are called only when this base implementation runs.
		/// </summary>
		protected virtual void OnAfterCheck( NodeEventArgs e )
		{
			AfterNodeChangedEventHandler eh = this.Events[EVENT_AFTERCHECK] as AfterNodeChangedEventHandler;

			if (eh != null)
				eh(this, e);
		}

		/// <summary>
		/// Raises AfterCollapse. Subscribers are called only when this base implementation runs.
		/// </summary>
		protected virtual void OnAfterCollapse( NodeEventArgs e )
		{
			AfterNodeChangedEventHandler eh = this.Events[EVENT_AFTERCOLLAPSE] as AfterNodeChangedEventHandler;

			if (eh != null)
				eh(this, e);
		}
		#endregion //OnMethods
	}

	#endregion //UltraTree
}
