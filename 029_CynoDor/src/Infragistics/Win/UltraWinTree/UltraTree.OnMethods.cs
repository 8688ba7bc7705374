using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Configuration;
using System.Xml.Serialization;

using Infragistics.Shared;

using Infragistics.Win;
using Infragistics.Win.UltraWinTree.Design;
using Infragistics.Win.UltraWinScrollBar;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinMaskedEdit;
using Infragistics.Win.Layout;

namespace Infragistics.Win.UltraWinTree
{
	public partial class UltraTree : UltraControlBase,Infragistics.Shared.IUltraLicensedComponent, ISelectionManager, System.ComponentModel.ISupportInitialize, IScrollableControl, ISilentTextBoxOwner, IImageListProvider, Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo
#if !TargetFrameworkIsCompact
		, System.Configuration.IPersistComponentSettings
#endif
	{
		private int imagePadding = 3;
		private int indent = 19;
		private Scrollbar scrollable = Scrollbar.ShowIfNeeded;
		private System.Drawing.Color nodeConnectorColor = System.Drawing.Color.Empty;
		private System.Drawing.Color expansionIndicatorColor = System.Drawing.Color.Empty;
		
		private bool showLines = true;
		private bool showRootLines = true;
		private bool hideSelection = true;
		private System.Drawing.Size leftImagesSize = new System.Drawing.Size(16,16);
		private System.Drawing.Size rightImagesSize = new System.Drawing.Size(16,16);
		
		private string pathSeparator = "\\";
		private bool recalcVScrollbars = true;
		private bool recalcHScrollbars = true;
		private bool allowKeyboardSearch = true;
		private string keyboardSearchString = "";
		private int timerCount = Environment.TickCount;

		private bool allowAutoDragScrolling = true;
		private int autoDragExpandDelay = 2000;

		private System.Drawing.Color imageTransparentColor = System.Drawing.Color.Empty;
		private int	metricsVersion = 1;
		private string settingsKey = "";

		private UpdateMode updateMode = UpdateMode.OnActiveNodeChangeOrLostFocus;
		private ScrollBounds scrollBounds = ScrollBounds.ScrollToLastItem;

		#region Constructor

		/// <summary>
		/// Initializes a new instance of the tree control.
		/// </summary>
		public UltraTree()
		{
			try
			{
				this.license = LicenseManager.Validate( typeof(UltraTree), this ) as Infragistics.Shared.UltraLicense;
			}
			catch ( System.IO.FileNotFoundException )
			{
			}

			this.SetStyle( ControlStyles.AllPaintingInWmPaint, true );
			this.SetStyle( ControlStyles.ResizeRedraw, true );
			this.SetStyle( ControlStyles.Selectable, true );
			this.SetStyle( ControlStyles.OptimizedDoubleBuffer, false );
			this.SetStyle( ControlStyles.StandardClick, true );
			this.SetStyle( ControlStyles.StandardDoubleClick, true );
			this.SetStyle( ControlStyles.SupportsTransparentBackColor, true );

			if ( this.nodes != null && this.nodes.Count > 0 )
				this.InternalTopNode = this.nodes[0];
		}

		#endregion //Constructor

		#region About

		/// <summary>
		/// Displays the About dialog at design time.
		/// </summary>
		[ParenthesizePropertyName(true)]
		[DesignOnly(true)]
		[Infragistics.Shared.LocalizedDescription("LD_UltraTree_P_About")]
		[Infragistics.Shared.LocalizedCategory("LC_Design")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Editor(typeof(Infragistics.Shared.AboutDialogEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public object About
		{
			get
			{
				return null;
			}
		}

		#endregion //About

		#region License

		Infragistics.Shared.UltraLicense Infragistics.Shared.IUltraLicensedComponent.License
		{
			get
			{
				return this.license;
			}
		}

		#endregion //License

		#region SubObjectPropChangeHandler

		/// <summary>
		/// Returns the handler used to listen to property changes of sub objects.
		/// </summary>
		protected SubObjectPropChangeEventHandler SubObjectPropChangeHandler
		{
			get
			{
				if ( this.subObjectPropChangeHandler == null )
					this.subObjectPropChangeHandler = new SubObjectPropChangeEventHandler( this.OnSubObjectPropChanged );

				return this.subObjectPropChangeHandler;
			}
		}

		#endregion //SubObjectPropChangeHandler

		#region OnSubObjectPropChanged

		/// <summary>
		/// Called when a property of a sub object has changed.
		/// </summary>
		/// <param name="propChangeInfo">Information about the property change.</param>
		protected void OnSubObjectPropChanged( PropChangeInfo propChangeInfo )
		{
			if ( this.initializing )
				return;

			if ( propChangeInfo.PropId is PropertyIds )
			{
				// If any change in the chain concerns the columns, process it as a column settings change.
				//
				for ( PropChangeInfo trigger = propChangeInfo; trigger != null; trigger = trigger.Trigger )
				{
					if ( trigger.PropId is PropertyIds )
					{
						PropertyIds triggerId = (PropertyIds)trigger.PropId;
						if ( PropertyIds.Columns == triggerId
							|| PropertyIds.ColumnSet == triggerId
							|| PropertyIds.ColumnSets == triggerId
							|| PropertyIds.ShowColumns == triggerId )
						{
							this.OnColumnSettingsChanged( propChangeInfo );
							break;
						}
					}
				}

				switch ( (PropertyIds)propChangeInfo.PropId )
				{
					case PropertyIds.NodeAppearance:
					case PropertyIds.ExpandedNodeAppearance:
					case PropertyIds.ActiveNodeAppearance:
					case PropertyIds.SelectedNodeAppearance:
					case PropertyIds.HotTrackingNodeAppearance:
					case PropertyIds.NodeSpacingBefore:
					case PropertyIds.NodeSpacingAfter:
					case PropertyIds.NodeBorderStyle:
					case PropertyIds.ItemHeight:
					case PropertyIds.NodeStyle:
					case PropertyIds.Multiline:
					case PropertyIds.LabelPadding:
					case PropertyIds.ShowExpansionIndicator:
					case PropertyIds.RightImages:
					case PropertyIds.LeftImages:
					case PropertyIds.ExpansionIndicatorSize:
					case PropertyIds.ImagePadding:
					case PropertyIds.NodeConnectorStyle:
					case PropertyIds.MaxLabelWidth:
					case PropertyIds.ShowEditorButtons:
						this.BumpMetricsVersion( );
						break;
					case PropertyIds.Sort:
					case PropertyIds.SortComparer:
						this.OnSortCriteriaChanged( );
						break;
					case PropertyIds.ShowBandNodes:
						this.Nodes.RefreshShowBandNode( );
						break;
				}
			}

			if ( propChangeInfo.Source == this.overrideObj )
			{
				this.NotifyPropChange( PropertyIds.Override, propChangeInfo );
				return;
			}

			if ( this.HasAppearance && propChangeInfo.Source == this.appearanceHolder.RootAppearance )
			{
				if ( (AppearancePropIds)propChangeInfo.PropId == AppearancePropIds.BackColor )
					this.SynchBackColor( );

				this.NotifyPropChange( PropertyIds.Appearance, propChangeInfo );
				return;
			}

			if ( propChangeInfo.Source == this.appearances )
			{
				this.NotifyPropChange( PropertyIds.Appearances, propChangeInfo );
				return;
			}

			if ( propChangeInfo.Source == this.nodes )
			{
				// Changes that can affect the sort order bump the sort version.
				//
				bool sortAffected = false;
				PropChangeInfo trigger = propChangeInfo.FindTrigger( null );

				if ( trigger != null && trigger.PropId is SubObjectBase.NotifyId 
					&& (SubObjectBase.NotifyId)trigger.PropId == SubObjectBase.NotifyId.Key )
				{
					sortAffected = true;
				}
				else if ( trigger != null && trigger.PropId is PropertyIds )
				{
					PropertyIds triggerId = (PropertyIds)trigger.PropId;
					if ( PropertyIds.Text == triggerId
						|| PropertyIds.Nodes == triggerId
						|| PropertyIds.Sort == triggerId
						|| PropertyIds.SortComparer == triggerId )
						sortAffected = true;
				}

				if ( sortAffected )
					this.sortVersion++;

				this.NotifyPropChange( PropertyIds.Nodes, propChangeInfo );
				return;
			}

			if ( propChangeInfo.Source == this.nodeLevelOverrides )
			{
				PropChangeInfo trigger = propChangeInfo.Trigger;
				if ( trigger != null && trigger.Source is Override )
				{
					switch ( (PropertyIds)trigger.PropId )
					{
						case PropertyIds.NodeAppearance:
						case PropertyIds.ExpandedNodeAppearance:
						case PropertyIds.ActiveNodeAppearance:
						case PropertyIds.SelectedNodeAppearance:
						case PropertyIds.HotTrackingNodeAppearance:
						case PropertyIds.NodeSpacingBefore:
						case PropertyIds.NodeSpacingAfter:
						case PropertyIds.ItemHeight:
						case PropertyIds.NodeStyle:
						case PropertyIds.Multiline:
						case PropertyIds.LabelPadding:
						case PropertyIds.ShowExpansionIndicator:
						case PropertyIds.LeftImages:
						case PropertyIds.ExpansionIndicatorSize:
						case PropertyIds.ImagePadding:
						case PropertyIds.NodeConnectorStyle:
						case PropertyIds.MaxLabelWidth:
						case PropertyIds.ShowEditorButtons:
							this.BumpMetricsVersion( );
							this.UIElement.DirtyChildElements( );
							break;
						case PropertyIds.Sort:
						case PropertyIds.SortComparer:
							if ( this.nodes != null && this.nodes.Count > 0 )
								this.OnSortCriteriaChanged( );
							break;
					}
				}

				this.NotifyPropChange( PropertyIds.NodeLevelOverrides, propChangeInfo );
				return;
			}

			if ( propChangeInfo.Source == this.scrollbarLook )
			{
				this.NotifyPropChange( PropertyIds.ScrollBarLook, propChangeInfo );
				return;
			}

			if ( propChangeInfo.Source == this.columnSettings )
				this.OnColumnSettingsChanged( propChangeInfo );
		}

		#endregion //OnSubObjectPropChanged

		#region OnColumnSettingsChanged

		private void OnColumnSettingsChanged( PropChangeInfo propChangeInfo )
		{
			this.VisibleNodesManager.IsScrollSizeDirty = true;

			bool sortTypeChanged = null != propChangeInfo.FindPropId( PropertyIds.SortType );

			if ( null != propChangeInfo.FindPropId( PropertyIds.AllowCellEdit ) )
				this.VerifyActiveCell( );

			this.BumpMetricsVersion( sortTypeChanged );

			if ( null != this.UIElement )
				this.UIElement.DirtyChildElements( true );

			this.NotifyPropChange( PropertyIds.ColumnSettings, propChangeInfo );
		}

		#endregion //OnColumnSettingsChanged

		#region VerifyActiveCell

		/// <summary>
		/// Clears the active cell if it can no longer be activated.
		/// </summary>
		internal void VerifyActiveCell( )
		{
			if ( null != this.activeCellColumn && null != this.ActiveNode 
				&& ! this.activeCellColumn.SettingsResolved.CanActivateCell( this.ActiveNode ) )
				this.ActiveCell = null;
		}

		#endregion //VerifyActiveCell

		/// <summary>
		/// Raises the AfterCopy event
		/// </summary>
		protected virtual void OnAfterCopy(AfterCopyEventArgs e)
		{
			// Call the event delegate if it exists
			AfterCopyEventHandler onAfterCopy = (AfterCopyEventHandler)Events[UltraTree.EVENT_AFTERCOPY];
			if ( onAfterCopy != null )
				onAfterCopy( this, e );	
		}



		/// <summary>
		/// Raises the AfterCut event
		/// </summary>
		protected virtual void OnAfterCut(AfterCutEventArgs e)
		{
			// Call the event delegate if it exists
			AfterCutEventHandler onAfterCut = (AfterCutEventHandler)Events[UltraTree.EVENT_AFTERCUT];
			if ( onAfterCut != null )
				onAfterCut( this, e );			
		}




		/// <summary>
		/// Raises the AfterDelete event
		/// </summary>
		protected virtual void OnAfterDelete(System.EventArgs e)
		{
			ChangedEventHandler onAfterDelete = (ChangedEventHandler)Events[UltraTree.EVENT_AFTERDELETE];
			if ( onAfterDelete != null )
				onAfterDelete(this, e);	
		}


		/// <summary>
		/// Raises the AfterExpand event
		/// </summary>
		protected virtual void OnAfterExpand(NodeEventArgs e)
		{
			// Call the event delegate if it exists
			AfterNodeChangedEventHandler onAfterExpand = (AfterNodeChangedEventHandler)Events[UltraTree.EVENT_AFTEREXPAND];
			if ( onAfterExpand != null )
				onAfterExpand( this, e );	
		}


		/// <summary>
		/// Raises the AfterLabelEdit event
		/// </summary>
		protected virtual void OnAfterLabelEdit(NodeEventArgs e)
		{
			// Call the event delegate if it exists
			AfterNodeChangedEventHandler onAfterLabelEdit = (AfterNodeChangedEventHandler)Events[UltraTree.EVENT_AFTERLABELEDIT];
			if ( onAfterLabelEdit != null )
				onAfterLabelEdit( this, e );	
		}



		/// <summary>
		/// Raises the AfterPaste event
		/// </summary>
		protected virtual void OnAfterPaste(AfterPasteEventArgs e)
		{
			// Call the event delegate if it exists
			AfterPasteEventHandler onAfterPaste = (AfterPasteEventHandler)Events[UltraTree.EVENT_AFTERPASTE];
			if ( onAfterPaste != null )
				onAfterPaste( this, e );	
		}




		/// <summary>
		/// Raises the AfterSelect event
		/// </summary>
		protected virtual void OnAfterSelect(SelectEventArgs e)
		{
			// Call the event delegate if it exists
			AfterNodeSelectEventHandler onAfterSelect = (AfterNodeSelectEventHandler)Events[UltraTree.EVENT_AFTERSELECT];
			if ( onAfterSelect != null )
				onAfterSelect( this, e );			

			// Dirty the newly selected nodes that have a selected node appearance.
			//
			if ( e.NewSelections.Count > 0 )
			{
				bool needToDirtyMetrics = false;
				foreach ( UltraTreeNode dirtyNode in e.NewSelections )
				{
					if ( dirtyNode.HasSelectedNodeAppearance )
					{
						needToDirtyMetrics = true;
						dirtyNode.RecalcSize = true;
					}
				}

				if ( needToDirtyMetrics && null != this.UIElement )
					this.UIElement.DirtyChildElements( );
			}
		}



		/// <summary>
		/// Raises the BeforeActivate event
		/// </summary>
		protected virtual void OnBeforeActivate(CancelableNodeEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeNodeChangedEventHandler onBeforeActivate = (BeforeNodeChangedEventHandler)Events[UltraTree.EVENT_BEFOREACTIVATE];
			if ( onBeforeActivate != null )
				onBeforeActivate( this, e );


		}


		/// <summary>
		/// Raises the BeforeCheck event
		/// </summary>
		protected virtual void OnBeforeCheck(BeforeCheckEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeCheckEventHandler onBeforeCheck = (BeforeCheckEventHandler)Events[UltraTree.EVENT_BEFORECHECK];
			if ( onBeforeCheck != null )
				onBeforeCheck( this, e );	
		}



		/// <summary>
		/// Raises the BeforeCollapse event
		/// </summary>
		protected virtual void OnBeforeCollapse(CancelableNodeEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeNodeChangedEventHandler onBeforeCollapse = (BeforeNodeChangedEventHandler)Events[UltraTree.EVENT_BEFORECOLLAPSE];
			if ( onBeforeCollapse != null )
				onBeforeCollapse( this, e );	
		}



		/// <summary>
		/// Raises the BeforeCopy event
		/// </summary>
		protected virtual void OnBeforeCopy(BeforeCopyEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeCopyEventHandler onBeforeCopy = (BeforeCopyEventHandler)Events[UltraTree.EVENT_BEFORECOPY];
			if ( onBeforeCopy != null )
				onBeforeCopy( this, e );	
		}



		/// <summary>
		/// Raises the BeforeCut event
		/// </summary>
		protected virtual void OnBeforeCut(BeforeCutEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeCutEventHandler onBeforeCut = (BeforeCutEventHandler)Events[UltraTree.EVENT_BEFORECUT];
			if ( onBeforeCut != null )
				onBeforeCut( this, e );	
		}



		/// <summary>
		/// Raises the BeforeDelete event
		/// </summary>
		protected virtual void OnBeforeDelete(BeforeNodesDeletedEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeNodeDeleteChangedEventHandler onBeforeDelete = (BeforeNodeDeleteChangedEventHandler)Events[UltraTree.EVENT_BEFOREDELETE];
			if ( onBeforeDelete != null )
				onBeforeDelete( this, e );	
		}


		/// <summary>
		/// Raises the BeforeExpand event
		/// </summary>
		protected virtual void OnBeforeExpand(CancelableNodeEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeNodeChangedEventHandler onBeforeExpand = (BeforeNodeChangedEventHandler)Events[UltraTree.EVENT_BEFOREEXPAND];
			if ( onBeforeExpand != null )
				onBeforeExpand( this, e );	
		}




		/// <summary>
		/// Raises the BeforeLabelEdit event
		/// </summary>
		protected virtual void OnBeforeLabelEdit(CancelableNodeEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeNodeChangedEventHandler onBeforeLabelEdit = (BeforeNodeChangedEventHandler)Events[UltraTree.EVENT_BEFORELABELEDIT];
			if ( onBeforeLabelEdit != null )
				onBeforeLabelEdit( this, e );	
		}


		/// <summary>
		/// Raises the BeforePaste event
		/// </summary>
		protected virtual void OnBeforePaste(BeforePasteEventArgs e)
		{
			// Call the event delegate if it exists
			BeforePasteEventHandler onBeforePaste = (BeforePasteEventHandler)Events[UltraTree.EVENT_BEFOREPASTE];
			if ( onBeforePaste != null )
				onBeforePaste( this, e );	
		}


		/// <summary>
		/// Raises the BeforeSelect event
		/// </summary>
		protected virtual void OnBeforeSelect(BeforeSelectEventArgs e)
		{
			// Call the event delegate if it exists
			BeforeNodeSelectEventHandler onBeforeSelect = (BeforeNodeSelectEventHandler)Events[UltraTree.EVENT_BEFORESELECT];
			
			if ( onBeforeSelect != null )
				onBeforeSelect( this, e );	
		}



		/// <summary>
		/// Raises the PasteError event
		/// </summary>
		protected virtual void OnPasteError(PasteErrorEventArgs e)
		{
			// Call the event delegate if it exists
			PasteErrorEventHandler onPasteError = (PasteErrorEventHandler)Events[UltraTree.EVENT_PASTEERROR];
			if ( onPasteError != null )
				onPasteError( this, e );	
		}


		


		/// <summary>
		/// Raises the Scroll event
		/// </summary>
		protected virtual void OnScroll(TreeScrollEventArgs e)
		{
			// Call the event delegate if it exists
			TreeScrollEventHandler onScroll = (TreeScrollEventHandler)Events[UltraTree.EVENT_SCROLL];			
			if ( onScroll != null )
				onScroll( this, e );	
		}


		/// <summary>
		/// Raises the SelectionDragStart event
		/// </summary>
		protected virtual void OnSelectionDragStart()
		{
			// Call the event delegate if it exists
			EventHandler onSelectionDragStart = (EventHandler)Events[UltraTree.EVENT_SELECTIONDRAGSTART];
			if ( onSelectionDragStart != null )
				onSelectionDragStart( this, new System.EventArgs());	
		}



		/// <summary>
		/// Raises the ValidateLabelEdit event
		/// </summary>
		protected virtual void OnValidateLabelEdit(ValidateLabelEditEventArgs e)
		{
			// Call the event delegate if it exists
			ValidateLabelEditEventHandler onValidateLabelEdit = (ValidateLabelEditEventHandler)Events[UltraTree.EVENT_VALIDATELABELEDIT];
			if ( onValidateLabelEdit != null )
				onValidateLabelEdit( this, e );	
		}


		/// <summary>
		/// Raises the AfterNodeLayoutItemResize event
		/// </summary>
		protected virtual void OnAfterNodeLayoutItemResize(AfterNodeLayoutItemResizeEventArgs e)
		{ 
			AfterNodeLayoutItemResizeEventHandler onAfterNodeLayoutItemResize = (AfterNodeLayoutItemResizeEventHandler)Events[UltraTree.EVENT_AFTERNODELAYOUTITEMRESIZE];
			if ( onAfterNodeLayoutItemResize != null )
				onAfterNodeLayoutItemResize( this, e );		
		}

		/// <summary>
		/// Raises the AfterSortChange event
		/// </summary>
		protected virtual void OnAfterSortChange(AfterSortChangeEventArgs e)
		{ 
			AfterSortChangeEventHandler onAfterSortChange = (AfterSortChangeEventHandler)Events[UltraTree.EVENT_AFTERSORTCHANGE];
			if ( onAfterSortChange != null )
				onAfterSortChange( this, e );		
		}

		/// <summary>
		/// Raises the BeforeNodeLayoutItemResize event
		/// </summary>
		protected virtual void OnBeforeNodeLayoutItemResize(BeforeNodeLayoutItemResizeEventArgs e)
		{ 
			BeforeNodeLayoutItemResizeEventHandler onBeforeNodeLayoutItemResize = (BeforeNodeLayoutItemResizeEventHandler)Events[UltraTree.EVENT_BEFORENODELAYOUTITEMRESIZE];
			if ( onBeforeNodeLayoutItemResize != null )
				onBeforeNodeLayoutItemResize( this, e );		
		}

		/// <summary>
		/// Raises the BeforeSortChange event
		/// </summary>
		protected virtual void OnBeforeSortChange(BeforeSortChangeEventArgs e)
		{ 
			BeforeSortChangeEventHandler onBeforeSortChange = (BeforeSortChangeEventHandler)Events[UltraTree.EVENT_BEFORESORTCHANGE];
			if ( onBeforeSortChange != null )
				onBeforeSortChange( this, e );		
		}


		/// <summary>
		/// Raises the InitializeDataNode event
		/// </summary>
		protected virtual void OnInitializeDataNode(InitializeDataNodeEventArgs e)
		{ 
			InitializeDataNodeEventHandler onInitializeNode = (InitializeDataNodeEventHandler)Events[UltraTree.EVENT_INITIALIZEDATANODE];
			if ( onInitializeNode != null )
				onInitializeNode( this, e );		
		}

		/// <summary>
		/// Raises the BeforeDataNodesCollectionPopulated event
		/// </summary>
		protected virtual void OnBeforeDataNodesCollectionPopulated(BeforeDataNodesCollectionPopulatedEventArgs e)
		{ 
			BeforeDataNodesCollectionPopulatedEventHandler onBeforeDataNodesCollectionPopulated = (BeforeDataNodesCollectionPopulatedEventHandler)Events[UltraTree.EVENT_BEFORENODESCOLLECTIONPOPULATED];
			if ( onBeforeDataNodesCollectionPopulated != null )
				onBeforeDataNodesCollectionPopulated( this, e );		
		}

		/// <summary>
		/// Raises the AfterDataNodesCollectionPopulated event
		/// </summary>
		protected virtual void OnAfterDataNodesCollectionPopulated(AfterDataNodesCollectionPopulatedEventArgs e)
		{
			AfterDataNodesCollectionPopulatedEventHandler onAfterDataNodesCollectionPopulated = (AfterDataNodesCollectionPopulatedEventHandler)Events[UltraTree.EVENT_AFTERNODESCOLLECTIONPOPULATED];
			if ( onAfterDataNodesCollectionPopulated != null )
				onAfterDataNodesCollectionPopulated( this, e );		
		}

		/// <summary>
		/// Raises the ColumnSetGenerated event
		/// </summary>
		protected virtual void OnColumnSetGenerated(ColumnSetGeneratedEventArgs e)
		{
			ColumnSetGeneratedEventHandler onColumnSetGenerated = (ColumnSetGeneratedEventHandler)Events[UltraTree.EVENT_COLUMNSETGENERATED];
			if 	( onColumnSetGenerated != null )
				onColumnSetGenerated( this, e );
		}

		/// <summary>
		/// Called to raise the BeforeDataSourceChanged event.
		/// </summary>
		/// <param name="e">Additional event information.</param>
		internal void OnBeforeDataSourceChanged(System.EventArgs e)
		{
			EventHandler onBeforeDataSourceChanged = (EventHandler)Events[UltraTree.EVENT_BEFOREDATASOURCECHANGED];
			if ( onBeforeDataSourceChanged != null )
				onBeforeDataSourceChanged( this, e );
		}
		


		/// <summary>
		/// Raises the BeforeColumnMoved event.
		/// </summary>
		protected virtual void OnBeforeColumnMoved(BeforeColumnMovedEventArgs e)
		{
			BeforeColumnMovedEventHandler onBeforeColumnMoved = (BeforeColumnMovedEventHandler)this.Events[UltraTree.EVENT_BEFORECOLUMNMOVED];
			if ( onBeforeColumnMoved != null )
				onBeforeColumnMoved( this, e );
		}


		/// <summary>
		/// Raises the AfterColumnMoved event.
		/// </summary>
		protected virtual void OnAfterColumnMoved(AfterColumnMovedEventArgs e)
		{
			AfterColumnMovedEventHandler onAfterColumnMoved = (AfterColumnMovedEventHandler)this.Events[UltraTree.EVENT_AFTERCOLUMNMOVED];
			if ( onAfterColumnMoved != null )
				onAfterColumnMoved( this, e );
		}


		

		/// <summary>
		/// Raises the BeforeNodeLayoutItemSpanResize event
		/// </summary>
		protected virtual void OnBeforeNodeLayoutItemSpanResize(BeforeNodeLayoutItemSpanResizeEventArgs e)
		{ 
			BeforeNodeLayoutItemSpanResizeEventHandler onBeforeNodeLayoutItemSpanResize = (BeforeNodeLayoutItemSpanResizeEventHandler)Events[UltraTree.EVENT_BEFORENODELAYOUTITEMSPANRESIZE];
			if ( onBeforeNodeLayoutItemSpanResize != null )
				onBeforeNodeLayoutItemSpanResize( this, e );		
		}

		/// <summary>
		/// Raises the AfterNodeLayoutItemSpanResize event
		/// </summary>
		protected virtual void OnAfterNodeLayoutItemSpanResize(AfterNodeLayoutItemSpanResizeEventArgs e)
		{ 
			AfterNodeLayoutItemSpanResizeEventHandler onAfterNodeLayoutItemSpanResize = (AfterNodeLayoutItemSpanResizeEventHandler)Events[UltraTree.EVENT_AFTERNODELAYOUTITEMSPANRESIZE];
			if ( onAfterNodeLayoutItemSpanResize != null )
				onAfterNodeLayoutItemSpanResize( this, e );		
		}

		/// <summary>
		/// Raises the BeforeCellActivate event.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnBeforeCellActivate( BeforeCellActivateEventArgs e )
		{
			BeforeCellActivateEventHandler onBeforeCellActivate = (BeforeCellActivateEventHandler)Events[UltraTree.EVENT_BEFORECELLACTIVATE];
			if ( onBeforeCellActivate != null )
				onBeforeCellActivate( this, e );
		}

		/// <summary>
		/// Raises the BeforeCellDeactivate event.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnBeforeCellDeactivate( BeforeCellDeactivateEventArgs e )
		{
			BeforeCellDeactivateEventHandler onBeforeCellDeactivate = (BeforeCellDeactivateEventHandler)Events[UltraTree.EVENT_BEFORECELLDEACTIVATE];
			if ( onBeforeCellDeactivate != null )
				onBeforeCellDeactivate( this, e );
		}

		/// <summary>
		/// Raises the AfterCellActivate event.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnAfterCellActivate( System.EventArgs e )
		{
			EventHandler onAfterCellActivate = (EventHandler)Events[UltraTree.EVENT_AFTERCELLACTIVATE];
			if ( onAfterCellActivate != null )
				onAfterCellActivate( this, e );
		}

		/// <summary>
		/// Called when a cell is about to enter edit mode.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnBeforeCellEnterEditMode( BeforeCellEnterEditModeEventArgs e )
		{
			BeforeCellEnterEditModeEventHandler onBeforeCellEnterEditMode = (BeforeCellEnterEditModeEventHandler)Events[UltraTree.EVENT_BEFORECELLENTEREDITMODE];
			if ( onBeforeCellEnterEditMode != null )
				onBeforeCellEnterEditMode( this, e );
		}

		/// <summary>
		/// Called after a cell enters edit mode.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnAfterCellEnterEditMode( AfterCellEnterEditModeEventArgs e )
		{
			AfterCellEnterEditModeEventHandler onAfterCellEnterEditMode = (AfterCellEnterEditModeEventHandler)Events[UltraTree.EVENT_AFTERCELLENTEREDITMODE];
			if ( onAfterCellEnterEditMode != null )
				onAfterCellEnterEditMode( this, e );
		}

		/// <summary>
		/// Called when a cell is about to exit edit mode.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnBeforeCellExitEditMode( BeforeCellExitEditModeEventArgs e )
		{
			BeforeCellExitEditModeEventHandler onBeforeCellExitEditMode = (BeforeCellExitEditModeEventHandler)Events[UltraTree.EVENT_BEFORECELLEXITEDITMODE];
			if ( onBeforeCellExitEditMode != null )
				onBeforeCellExitEditMode( this, e );
		}

		/// <summary>
		/// Called after a cell exits edit mode.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnAfterCellExitEditMode( AfterCellExitEditModeEventArgs e )
		{
			AfterCellExitEditModeEventHandler onAfterCellExitEditMode = (AfterCellExitEditModeEventHandler)Events[UltraTree.EVENT_AFTERCELLEXITEDITMODE];
			if ( onAfterCellExitEditMode != null )
				onAfterCellExitEditMode( this, e );
		}

		/// <summary>
		/// Called after the value of cell changes.
		/// </summary>
		/// <param name="e">Event parameter</param>
		protected virtual void OnCellValueChanged( CellValueChangedEventArgs e )
		{
			CellValueChangedEventHandler onCellValueChanged = (CellValueChangedEventHandler)Events[UltraTree.EVENT_CELLVALUECHANGED];

			if ( onCellValueChanged != null )
				onCellValueChanged( this, e );
		}


		/// <summary>
		/// Called after a data error happens.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnDataError( DataErrorEventArgs e )
		{
			DataErrorEventHandler onDataError = (DataErrorEventHandler)Events[UltraTree.EVENT_DATAERROR];

			if ( onDataError != null )
				onDataError( this, e );
		}


		/// <summary>
		/// Raised when cell validation fails.
		/// </summary>
		/// <param name="e"></param>
		protected virtual void OnCellValidationError( CellValidationErrorEventArgs e )
		{
			CellValidationErrorEventHandler onCellValidationError = (CellValidationErrorEventHandler)Events[UltraTree.EVENT_CELLVALIDATIONERROR];

			if ( onCellValidationError != null )
				onCellValidationError( this, e );
		}

		/// <summary>
		/// Called when a node is about to be updated.
		/// </summary>
		protected virtual void OnBeforeNodeUpdate( CancelableNodeEventArgs e )
		{
			BeforeNodeUpdateEventHandler onBeforeNodeUpdate = (BeforeNodeUpdateEventHandler)Events[UltraTree.EVENT_BEFORENODEUPDATE];

			if ( onBeforeNodeUpdate != null )
				onBeforeNodeUpdate( this, e );
		}

		/// <summary>
		/// Called after a node has been updated.
		/// </summary>
		protected virtual void OnAfterNodeUpdate( NodeEventArgs e )
		{
			AfterNodeUpdateEventHandler onAfterNodeUpdate = (AfterNodeUpdateEventHandler)Events[UltraTree.EVENT_AFTERNODEUPDATE];

			if ( onAfterNodeUpdate != null )
				onAfterNodeUpdate( this, e );
		}

		/// <summary>
		/// Called before the update of a node is cancelled.
		/// </summary>
		protected virtual void OnBeforeNodeCancelUpdate( CancelableNodeEventArgs e )
		{
			BeforeNodeCancelUpdateEventHandler onBeforeNodeCancelUpdate = (BeforeNodeCancelUpdateEventHandler)Events[UltraTree.EVENT_BEFORENODECANCELUPDATE];

			if ( onBeforeNodeCancelUpdate != null )
				onBeforeNodeCancelUpdate( this, e );
		}

		/// <summary>
		/// Called after the update of a node has been cancelled.
		/// </summary>
		protected virtual void OnAfterNodeCancelUpdate( NodeEventArgs e )
		{
			AfterNodeCancelUpdateEventHandler onAfterNodeCancelUpdate = (AfterNodeCancelUpdateEventHandler)Events[UltraTree.EVENT_AFTERNODECANCELUPDATE];

			if ( onAfterNodeCancelUpdate != null )
				onAfterNodeCancelUpdate( this, e );
		}
	}
}
