#pragma warning disable 1591

namespace Infragistics.Win.UltraWinTree
{
	
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using Infragistics.Shared;
	using System.Windows.Forms;

	public partial class UltraTree : UltraControlBase, IUltraLicensedComponent, ISelectionManager, System.ComponentModel.ISupportInitialize, IScrollableControl, ISilentTextBoxOwner, IImageListProvider, Infragistics.Win.UltraWinTree.Design.ITreeDesignInfo, System.Configuration.IPersistComponentSettings
	{
		#region Override

		/// <summary>
		/// Returns or sets an object that determines the appearance of the control's various elements.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_Override")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible )]
		public Override Override
		{
			get
			{
                if ( null == this.overrideObj )
				{
					this.overrideObj = new Override( this );
                    this.overrideObj.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}
			
				return this.overrideObj;            
			}

			set
			{
				if ( value != this.overrideObj )
				{
                    if ( null != this.overrideObj )
                    {
						this.overrideObj.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
                    }

					this.overrideObj = value;

					if ( null != this.overrideObj )
					{
						this.overrideObj.SubObjectPropChanged += this.SubObjectPropChangeHandler;
						this.overrideObj.InitControl( this );
					}
				
					this.NotifyPropChange( PropertyIds.Override );
				}
			}
		}

        /// <summary>
        /// Specifies whether Override object was allocated for this control.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool HasOverride 
        { 
            get 
            {
                return null != this.overrideObj; 
            } 
        }

		/// <summary>
		/// Returns true if the Override object has non-default settings.
		/// </summary>
		/// <returns>True if a non-default value has been specified</returns>
		protected bool ShouldSerializeOverride( )
		{
            if ( this.HasOverride )
                return this.overrideObj.ShouldSerialize( );
            else
                return false;
		}

		/// <summary>
		/// Resets the Override to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetOverride()
		{
            if ( this.HasOverride )
            {
			    this.overrideObj.Reset();
				this.NotifyPropChange( PropertyIds.Override );
            }
		}

        #endregion Override

        #region OverrideResolved

        /// <summary>
		/// Returns a Resolved height for the ItemHeight property.
		/// </summary>
		/// <remarks>
		/// <p class="body">Returns a resolved value based on the following check:
		/// <ol>
		/// <li>Check the "Override"."ItemHeight" value if specified</li>
		/// </ol></p>
		/// </remarks>
		[Browsable(false)]                
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		internal int ItemHeightResolved
		{ 
			get
			{
				if ( this.HasOverride && this.Override.ShouldSerializeItemHeight() )
					return this.Override.ItemHeight;

				return -1;
			}
		}
		
		/// <summary>
		/// Returns a Resolved value for the "Override"."BorderStyleNode" setting
		/// </summary>
		[Browsable(false)]        
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UIElementBorderStyle BorderStyleNodeResolved
		{
			get 
			{
				if ( this.HasOverride && this.Override.ShouldSerializeBorderStyleNode() )
					return this.Override.BorderStyleNode;

				return UIElementBorderStyle.Default;
			}
		}

		#endregion //OverrideResolved

		#region DefaultSelectionStrategy
		internal ISelectionStrategy DefaultSelectionStrategy
		{
			get
			{
				if (null == this.defaultSelectionStrategy)
					this.defaultSelectionStrategy = new SelectionStrategySingle(this.GetSelectionManagerInternal());

				return this.defaultSelectionStrategy;
			}
		}
		#endregion DefaultSelectionStrategy

		#region GetSelectionManagerInternal

		internal ISelectionManager GetSelectionManagerInternal()
		{
			return this.GetSelectionManager();
		}
		#endregion GetSelectionManagerInternal

		#region ISelectionManager implementation

		#region ActivateItem
		bool ISelectionManager.ActivateItem(Infragistics.Shared.ISelectableItem item)
		{

			UltraTreeNode node = item as UltraTreeNode;
			if ( null != node )
			{
				if ( this != node.Control )
					return true;

				if (this.cancelNextActivation)
				{
					this.cancelNextActivation = false;
					return true;
				}
			
				if (null == this.pivotItem && null != this.ActiveNode)
				{
					ISelectionManager selMgr = (ISelectionManager)this;

					// we don't know at this point if it's going to be a range select.
					// cal the code path here and then we'll reset it in the SelectRange 
					// snippet below
					selMgr.SetPivotItem(this.ActiveNode, false);
				}
				
				return this.SetActiveNode(node, true, false );
			}

			return false;
		}
		#endregion ActivateItem

		void ISelectionManager.ClearInitialSelection()
		{
			this.initialSelection = null;
		}

		#region DoDragScrollVertical

		void ISelectionManager.DoDragScrollVertical( int timerInterval )
		{
			System.Drawing.Point mouseLoc = new Point(0, 0);
			if ( this.ContinueScrolling( out mouseLoc ) )
				this.DoDragScroll(mouseLoc, timerInterval);			
		}

		private bool ContinueScrolling( out System.Drawing.Point mouseLoc )
		{
			mouseLoc = new Point(0,0);

			if ( this.AllVisibleNodesAreInView )
				return false;

			if ( ( Control.MouseButtons & MouseButtons.Left ) 
				!= MouseButtons.Left )				
				return false;

			mouseLoc = this.PointToClient ( Cursor.Position );
			
			return true;
		}

		internal void DoDragScroll(System.Drawing.Point MouseLoc, int nTimerInterval)
		{
			ScrollEventType scrollEventType = ScrollEventType.SmallDecrement;

			if ( MouseLoc.Y < this.ViewableArea.Top )
			{
				scrollEventType = ScrollEventType.SmallDecrement;
			}
			else if ( MouseLoc.Y > this.ViewableArea.Bottom ) 
			{
				scrollEventType = ScrollEventType.SmallIncrement;
			}
			else
				return;


			int nPos = 0;
			if ( scrollEventType == ScrollEventType.SmallIncrement )
			{
				nPos= this.TopNode.VisibleIndex + 1;
				if ( nPos > this.VisibleNodesArray.Count - 1 )
					nPos = this.VisibleNodesArray.Count - 1;
			}
			else if ( scrollEventType == ScrollEventType.SmallDecrement )
			{
				nPos= this.TopNode.VisibleIndex -1;
				if ( nPos < 0 )
					nPos = 0;
			}
			
			ScrollEventArgs scrollEventArgs = new ScrollEventArgs( scrollEventType, nPos);
			
			this.ScrollbarControl.OnVerticalScroll(null, scrollEventArgs);			
		}
		#endregion //DoDragScrollVertical

		void ISelectionManager.EnterSnakingMode(Infragistics.Shared.ISelectableItem item)
		{
		}


		#region DoesDragNeedScrollHorizontal
		bool ISelectionManager.DoesDragNeedScrollHorizontal(System.Drawing.Point MouseLoc, ref int nTimerInterval)
		{
			if ( null != this.selectedColumn )
			{
				// check if the mouse is in view
				if ( MouseLoc.X >= this.ViewableArea.Left &&
					MouseLoc.X <= this.ViewableArea.Right )
					return false;

				System.Drawing.Size scrollSize =
					this.VisibleNodesManager.ScrollSize;

				if ( scrollSize.Width <= this.ViewableArea.Width )
					return false;

				int mousePtDist;

				if (MouseLoc.X >= this.ViewableArea.Left )
					mousePtDist = MouseLoc.X - this.ViewableArea.Right;
				else
					mousePtDist = this.ViewableArea.Left - MouseLoc.X;

				nTimerInterval = this.GetDragScrollTimerIntervalHorz( mousePtDist );

				return true;
			}

			return false;
		}
		#endregion //DoesDragNeedScrollHorizontal

		#region DoDragScrollHorizontal
		void ISelectionManager.DoDragScrollHorizontal(int timerInterval)
		{
			System.Drawing.Point MouseLoc = this.PointToClient( Control.MousePosition );
			int IncDec = ( MouseLoc.X >= this.ViewableArea.Left ) ? 1 : -1;
			ScrollbarControl scr = this.ScrollbarControl;
			scr.HScrollPosition = scr.HScrollPosition + IncDec * 16;			
		}
		#endregion //DoDragScrollHorizontal

		#region DoesDragNeedScrollVertical
		bool ISelectionManager.DoesDragNeedScrollVertical(System.Drawing.Point MouseLoc, ref int nTimerInterval)
		{
			if ( this.Nodes.Count == 0 )
				return false;

			int nTop = this.ViewableArea.Top;
			int nBottom = this.ViewableArea.Bottom;
			if ( MouseLoc.Y >= nTop && MouseLoc.Y <= nBottom ) // no need to scroll
				return false;

			if ( (MouseLoc.Y > nBottom) && (this.TopNode.VisibleIndex == 
				this.VisibleNodesArray.Count - 1) )
				return false;

			if ( (MouseLoc.Y < nTop) && (this.TopNode.VisibleIndex == 0) )
				return false;

			int nDist = 0;

			if ( MouseLoc.Y < nTop )
				nDist = nTop - MouseLoc.Y;
			else if ( MouseLoc.Y > nBottom )
				nDist = MouseLoc.Y - nBottom;

			nTimerInterval = this.GetVerticalDragScrollTimerInterval( nDist );

			return true;
		}

		private int GetVerticalDragScrollTimerInterval(int distanceFromOrigin)
		{
			int lNumerator = KEYBOARD_SEARCH_INTERVAL;
			int lDenominator = 5;
			
			int height = this.ViewableArea.Height;
			height = (int)((float)height*.4f);

			// calculate the constant
			double cnst = Math.Log(lNumerator/lDenominator);

			
			double exponent = distanceFromOrigin / (double)height;
			exponent = Math.Abs(exponent * cnst);

			int ni = (int)(lNumerator / Math.Pow(Math.E, exponent));
			if( ni < 1)
				ni = 1;

			return ni;
		}
		#endregion DoesDragNeedScrollVertical

		#region OnMouseUp
		void ISelectionManager.OnMouseUp(ref MouseMessageInfo msginfo)
		{						
			if ( null != this.selectedColumn )
			{
				// check if the column will be sorted after the drag is finished.
				if ( this.selectedColumn.SettingsResolved.AllowSorting )
				{
					Keys multiSortModifierKey = this.ColumnSettings.MultiSortModifierKey;
					bool sortSingle = ( Keys.None != multiSortModifierKey ) &&
						( multiSortModifierKey != ( ModifierKeys & multiSortModifierKey ) );
					SortType sortType = this.selectedColumn.SettingsResolved.SortType;
					SortType toggledSortOrder = 
						( SortType.Ascending == sortType ? SortType.Descending : SortType.Ascending );
					selectedColumn.ColumnSet.Sort( this.selectedColumn, toggledSortOrder,
						this, sortSingle );
				}

				this.selectedColumn = null;
				return;
			}

			dragInProgress = false;

			UltraTreeNode node = this.GetNodeFromPoint(msginfo.X, msginfo.Y);
			if (null != node)
			{
				node.StartMouseTimer();
			}
		}
		#endregion //OnMouseUp

		Control ISelectionManager.GetControl()
		{
			return this;
		}

		#region GetPivotItem
		Infragistics.Shared.ISelectableItem ISelectionManager.GetPivotItem(Infragistics.Shared.ISelectableItem item)
		{
			return this.pivotItem;
		}
		#endregion GetPivotItem

		#region GetSelectionStrategy
		ISelectionStrategy ISelectionManager.GetSelectionStrategy(Infragistics.Shared.ISelectableItem item)
		{
			ISelectionStrategy strategy = null;
            if (this.DesignMode)
                return new SelectionStrategySingle(this.GetSelectionManager());

			// first see if the SelectionStrategyFilter is set.
			if (null != this.SelectionStrategyFilter)
				strategy = this.SelectionStrategyFilter.GetSelectionStrategy(item);

			// return non-null from filter
			if (null != strategy)
				return strategy;

			UltraTreeNodeColumn column =  item as UltraTreeNodeColumn;
			if ( null != column )
			{
				return this.DefaultSelectionStrategy;
			}
			
			// Look at the nodes collection containing this item.
			UltraTreeNode node = item as UltraTreeNode;

			if (null == strategy && null != node)
			{
				TreeNodesCollection nodes = null;

				if (null == node.Parent)
					nodes = this.Nodes;
				else
					nodes = node.Parent.Nodes;

				if (nodes.HasOverride)
					strategy = nodes.Override.SelectionStrategy;
			}

			if ( null == strategy && null != node && this.HasNodeLevelOverride(node.Level))
			{
				// there is no per node-area strategy. Now check for 
				// a per level strategy
				strategy = this.NodeLevelOverrides[node.Level].SelectionStrategy;
			}

			// If the node level override doesn't have the strategy then check with the control
			// level override instead of returning the default strategy.
			//
			if ( null == strategy )
				strategy = this.Override.SelectionStrategy;

			if (null == strategy)
				strategy = this.DefaultSelectionStrategy;

			return strategy;
		}
		#endregion GetSelectionStrategy

		#region IsItemSelectableWithCurrentSelection
		bool ISelectionManager.IsItemSelectableWithCurrentSelection(Infragistics.Shared.ISelectableItem item)
		{
			if (null == this.pivotItem)
				return true;

			UltraTreeNode node = item as UltraTreeNode;
			if (null == node)
				return false;

			if (node.Parent == this.pivotItem.Parent)
				return true;

			return false;

		}
		#endregion IsItemSelectableWithCurrentSelection

		#region IsMaxSelectedItemsExceeded
		/// <summary>
		/// Called each time selected node is added to the selection, to make sure the
		/// item count doesn't exceed any maximum.
		/// </summary>
		/// <param name="item">The item to be selected</param>
		/// <returns>True if item selection would
		/// cause the item count to exceed any maximum set</returns>
		bool ISelectionManager.IsMaxSelectedItemsExceeded(Infragistics.Shared.ISelectableItem item)
		{
			return false;
		}
		#endregion IsMaxSelectedItemsExceeded

		#region ItemNearestPoint
		Infragistics.Shared.ISelectableItem ISelectionManager.ItemNearestPoint(Point point, Infragistics.Shared.ISelectableItem lastItem)
		{
			if ( lastItem is UltraTreeNodeColumn )
				return null;

			if ( null == lastItem )
				return null;

            if (!this.IsViewStyleStandard &&
                this.UIElement != null)
            {
                NodeClientAreaUIElement clientAreaElement = this.UIElement.GetDescendant(typeof(NodeClientAreaUIElement)) as NodeClientAreaUIElement;
                if (null != clientAreaElement)
                {
                    UIElementsCollection childElements = clientAreaElement.ChildElements;
                    for (int i = 0; i < childElements.Count; i++)
                    {
                        TreeNodeUIElement treeNodeElem = childElements[i] as TreeNodeUIElement;

                        if (null != treeNodeElem)
                        {
                            Rectangle rect = treeNodeElem.Rect;
                            if (point.Y >= rect.Top &&
                                point.Y <= rect.Bottom)
                                return treeNodeElem.Node;
                        }
                    }
                }

                return null;
            }

			// Assume the last item is a node
			UltraTreeNode node = lastItem as UltraTreeNode;
			TreeNodesCollection nodes;

			// get the nodes collection
			if (null == node.Parent)
				nodes = this.Nodes;
			else
				nodes = node.Parent.Nodes;

			// where is the nearesest sibling?
			if (point.Y < node.Bounds.Top)
			{
				// search options in an upward position
				for (int i = node.Index - 1; i >= 0; i-- )
				{
					if (nodes[i].Bounds.Top <= point.Y &&
						nodes[i].Bounds.Bottom >= point.Y)
						return nodes[i];
				}
			}
			else if (point.Y > node.Bounds.Bottom)
			{
				// search options in a downward position
				for (int i = node.Index + 1; i < nodes.Count; i++)
				{
					if (nodes[i].Bounds.Top <= point.Y &&
						nodes[i].Bounds.Bottom >= point.Y)
						return nodes[i];
				}
			}

			
			// didn't find the item
			return null;
		}
		#endregion ItemNearestPoint		

		#region OnDragStart
		/// <summary>
		/// Starts repositioning a column when a column is dragged, otherwise marks a selection drag as in progress.
		/// </summary>
		/// <param name="item">The item being dragged</param>
		/// <param name="mousePosition">The mouse position at the start of the drag</param>
		/// <returns>True if a column drag was started</returns>
		bool ISelectionManager.OnDragStart(Infragistics.Shared.ISelectableItem item, Point mousePosition)
		{
			if ( item is UltraTreeNodeColumn )
			{
				UltraTreeNodeColumn column = item as UltraTreeNodeColumn;

				BeforeColumnMovedEventArgs eBeforeColumnMoved = 
					new BeforeColumnMovedEventArgs( column );
				
				this.FireEvent( TreeEventIds.BeforeColumnMoved, eBeforeColumnMoved );

				if ( ! eBeforeColumnMoved.Cancel )
				{
					this.selectedColumn = item as UltraTreeNodeColumn;
				
					this.GridBagLayoutDragManager.ColumnRepositionDragStart( this.selectedColumn, mousePosition );
				
					if ( this.IsHandleCreated )
						this.Invalidate( );

					return true;
				}
				else
					return false;
			}

			// flag used to determine if the control should
			// handle the mouse move and mouse up events
			//
			this.dragInProgress = true;
            
            this.FireEvent( TreeEventIds.SelectionDragStart, null );

			return false;
		}
		#endregion OnDragStart

		#region OnDragMove
		void ISelectionManager.OnDragMove( ref MouseMessageInfo msginfo )
		{

			if ( null != this.selectedColumn )
			{
                Point mouseElemPoss = new Point(msginfo.X, msginfo.Y);

				GridBagLayoutDragManager.ColumnRepositionDragMove( mouseElemPoss );
			}
		}
		#endregion OnDragMove

		#region OnDragEnd
		void ISelectionManager.OnDragEnd(bool cancelled)
		{

			if ( null != this.selectedColumn )
			{
				// save the reference of the column in a local variable
				// before we set the selectedColumn to null.
				UltraTreeNodeColumn thisColumn = this.selectedColumn;

				// clear the selectedColumn flag
				this.selectedColumn = null;

				// validate the cursor's position to check if it's outside the bounds of the
				// tree.
				Point cursorScreenPos = this.PointToClient( System.Windows.Forms.Control.MousePosition );
				Rectangle bounds = this.ViewableArea;
				if ( cursorScreenPos.X < bounds.Left || cursorScreenPos.X > bounds.Right ||
					cursorScreenPos.Y < bounds.Top || cursorScreenPos.Y > bounds.Bottom )
					cancelled = true;

				if ( !cancelled )
				{
					bool successfulRepos = this.GridBagLayoutDragManager.ColumnRepositionDragEnd( cursorScreenPos );
					if ( successfulRepos )
					{
						// Unless we bump the metrics version, the change in the position of the
						// column might not take effect immediately.
						BumpMetricsVersion( );

						if ( this.IsHandleCreated )
							this.Invalidate( );
						
						AfterColumnMovedEventArgs eAfterColumnMoved = 
							new AfterColumnMovedEventArgs( thisColumn );

						this.FireEvent( TreeEventIds.AfterColumnMoved, eAfterColumnMoved );
					}
				}
				else
				{
					this.GridBagLayoutDragManager.ColumnRepositionDragAbort( );
				}

				return;
			}

			// flag used to determine if the control should
			// handle the mouse move and mouse up events
			//
			this.dragInProgress = false;
		}
		#endregion OnDragEnd

		#region SelectItem

		bool ISelectionManager.SelectItem(Infragistics.Shared.ISelectableItem item, bool clearExistingSelection)
		{
			// Don't include column selection in the SelectionStrategies
			//
			if ( item is UltraTreeNodeColumn )
				return false;

			if ( item.IsSelected && ! clearExistingSelection )
				return false;

			if ( item.IsSelected && clearExistingSelection && this.SelectedNodes.Count == 1 )
				return false;

			bool wasSelected;
			try
			{
				wasSelected = this.InternalSelectItem(item, clearExistingSelection, true);
			}
			finally
			{
				if ( clearExistingSelection )
					this.AccessibilityNotifyClientsInternal(
						System.Windows.Forms.AccessibleEvents.Selection,
						((UltraTreeNode)item).VisibleIndex);
				else
					this.AccessibilityNotifyClientsInternal(
						System.Windows.Forms.AccessibleEvents.SelectionAdd,
						((UltraTreeNode)item).VisibleIndex);
			}

			return wasSelected;
		}

        bool ISelectionManager.UnselectItem(Infragistics.Shared.ISelectableItem item, bool clearExistingSelection)
		{
			// Don't include column selection in the SelectionStrategies
			//
			if ( item is UltraTreeNodeColumn )
				return false;

			if ( !item.IsSelected && !clearExistingSelection )
				return false;
			
			bool wasSelected;
			try
			{
				wasSelected = this.InternalSelectItem(item, clearExistingSelection, false);
			}
			finally
			{
                this.AccessibilityNotifyClientsInternal(
                    System.Windows.Forms.AccessibleEvents.SelectionRemove,
                    ((UltraTreeNode)item).VisibleIndex);
			}

			return wasSelected;
		}

		/// <summary>
		/// Internal selection routine allows for
		/// different selection strategies to be executed via the sender object.
		/// </summary>
		/// <param name="item">The item to be selected</param>
		/// <param name="clearExistingSelection">Indicates whether the new selection will clear all previous selected items</param>
		/// <param name="select">Determines whether the item should be selected or unselected.</param>
		/// <returns>True if the selection was cancelled</returns>
		internal bool InternalSelectItem(Infragistics.Shared.ISelectableItem item, bool clearExistingSelection, bool select)
		{
			UltraTreeNode node = item as UltraTreeNode;
			if ( ! node.EnabledResolved )
				return false;

			if ( ! node.CanBeSelected(clearExistingSelection) )
				return false;

			SelectedNodesCollection newSelection = this.CalcNewSelection( node, clearExistingSelection, select );
	
			bool canceled = this.SelectNewSelection( newSelection );

			if ( canceled )
				return true;

			return false;
		}

		internal SelectedNodesCollection CalcNewSelection( UltraTreeNode node, bool clearExistingSelection, bool select )
		{
			// Create a new collection of selected nodes using the new selection.
			//
			SelectedNodesCollection newSelection = new SelectedNodesCollection( true );
			
			// Add the currently selected nodes.
			//
			if ( ! clearExistingSelection && this.selectedNodes.Count > 0 )
			{
				foreach ( UltraTreeNode existing in this.selectedNodes )
					newSelection.InternalAdd( existing );
			}

			if ( select )
				newSelection.InternalAdd( node );
			else
				newSelection.Remove( node );

			return newSelection;
		}

		internal SelectedNodesCollection CalcNewSelectionRange( UltraTreeNode item, bool clearExistingSelection, bool select )
		{
			// Create a new collection of selected nodes using the new selection.
			//
			SelectedNodesCollection newSelection = new SelectedNodesCollection( true );
			
			this.CalcSelectionRange( item, ref newSelection, clearExistingSelection, select );

			return newSelection;
		}

		internal void CalcSelectionRange( UltraTreeNode item, ref SelectedNodesCollection newSelection,
			bool clearExistingSelection, bool select )
		{
			int itemIndex = item.Index;
			int pivotIndex = this.pivotItem.Index;
			int i;
			int indexTo;

			if ( item.Index != pivotItem.Index )
			{
				if ( item.Index > pivotItem.Index )
				{
					i = pivotIndex + 1;
					indexTo  = itemIndex;
				}
				else
				{
					i = itemIndex;
					indexTo  = pivotIndex - 1;
				}
				// Use the SelectableItem objects in the 
				// new selection to build a collection
				if ( select )
				{
					TreeNodesCollection nodes;

					// get the nodes collection
					if (null == item.Parent)
						nodes = this.Nodes;
					else
						nodes = item.Parent.Nodes;

					// add the items
					for ( ; i <= indexTo ; i++ )
					{
						if ( nodes[ i ].Enabled )	// don't add disabled nodes
							newSelection.InternalAdd( nodes[ i ] );
					}
				}
			}
			else
				indexTo = i = itemIndex;

			// If the pivot items selected state will change within this snake process	
			// add the pivot to the front of the selection

			if ( pivotItem.Selected 
				&& select )
                newSelection.InternalInsert(0, pivotItem);

			// add the itemsFromInitialSelection in reverse order
			if ( !clearExistingSelection && this.initialSelection != null )
			{
				for ( int j = initialSelection.Count - 1; j >= 0; j-- )	
				{
					UltraTreeNode n = initialSelection[ j ];

					if ( select || n.Index != pivotIndex )
                        newSelection.InternalInsert(0, n);
				}
			}

			if ( this.initialSelection == null || this.initialSelection.Count == 0 )			
			{
				if ( newSelection.Count == 0 && ! item.Selected )
				{
					// For some reason no strategy has added the item to the
					// selected items.  Add it to the final collection
					newSelection.InternalAdd( item );                    
				}
			}
		}

		internal bool SelectNewSelection( SelectedNodesCollection selected )
		{			
			// Remember the selected collection.
			SelectedNodesCollection currentSelection = 
				this.SelectedNodes.Clone() as SelectedNodesCollection;

			// Fire BeforeSelectHandler
			BeforeSelectEventArgs e = new BeforeSelectEventArgs( selected );
			this.FireEvent( TreeEventIds.BeforeSelect, e );

            // If the Cancel flag was set (via a handler) then don't change the selection.
			if ( e.Cancel )
				return true;

			bool invalidateAll = false;

			// Unhighlight the currently selected nodes.
			// 
			if ( null != this.selectedNodes )
			{
				foreach ( UltraTreeNode node in this.selectedNodes )
				{
					if ( node.InternalSelect( false ) )
						invalidateAll = true;
				}
			}
			
			// Highlight the selected elements.
			// 
			foreach ( UltraTreeNode node in selected )
			{
				if ( node.InternalSelect( true ) )
					invalidateAll = true;
			}

			// Set the selection.
			//
			this.SelectedNodes.CloneContents( selected );

			if ( invalidateAll )
			{
				this.UIElement.DirtyChildElements( true );
			}
			else
			{
				this.Invalidate();
			}

			// Fire AfterSelectHandler
			SelectEventArgs eAfter = new SelectEventArgs( selected );
			this.FireEvent( TreeEventIds.AfterSelect, eAfter );

			// Refresh the selected appearance for the currently selected nodes
			// and the previously selected ones.
			// 
			SelectedNodesCollection curListNodes = this.SelectedNodes;
			int curListNodesCount = curListNodes.Count;
			int listsCount = currentSelection.Count;
			for ( int j = 0; j < 2; j++ )
			{
				SelectedNodesCollection nodes = 0 == j ? curListNodes : currentSelection;
				int count = 0 == j ? curListNodesCount : listsCount;

				for ( int i = 0; i < count; i++ )
				{
					UltraTreeNode node = nodes[ i ];

					if ( node.HasSelectedNodeAppearance )
					{
						node.RefreshMetrics( );

						UIElement elem = node.UIElement;

						if ( null != elem )
							elem.DirtyChildElements( );
					}
				}
			}

			return false;
		}


		#endregion SelectItem

		#region SetPivotItem
		void ISelectionManager.SetPivotItem(Infragistics.Shared.ISelectableItem item, bool IsRangeSelect)
		{
			// Don't include column selection in the SelectionStrategies
			//
			if ( item is UltraTreeNodeColumn )
				return;

			Infragistics.Shared.ISelectableItem priorPivot = this.pivotItem;
			
			if ( IsRangeSelect && null != priorPivot )
				return;

			this.pivotItem = item as UltraTreeNode;
		}
		#endregion SetPivotItem

		#region SetInitialSelection
		void ISelectionManager.SetInitialSelection(Infragistics.Shared.ISelectableItem item)
		{
            this.initialSelection = this.SelectedNodes.Clone() as SelectedNodesCollection;
        }
		#endregion SetInitialSelection

		#region TranslateItem
		void ISelectionManager.TranslateItem(ref Infragistics.Shared.ISelectableItem item)
		{
		}
		#endregion TranslateItem

		#region SelectRange
		bool ISelectionManager.SelectRange(Infragistics.Shared.ISelectableItem item, bool clearExistingSelection)
		{
			// Don't include column selection in the SelectionStrategies
			//
			if ( item is UltraTreeNodeColumn )
				return false;

            ISelectionManager selectionManager = this;
            if (!selectionManager.IsItemSelectableWithCurrentSelection(item))
                return false;

            bool wasSelected;
			try 
			{
				if (null == this.pivotItem)
                    pivotItem = this.ActiveNode;

                if (null != this.pivotItem)
					wasSelected = this.InternalSelectRange(item, clearExistingSelection, true);
				else
					wasSelected = true;
			}
			finally
			{
                this.AccessibilityNotifyClientsInternal(
                    System.Windows.Forms.AccessibleEvents.SelectionWithin, 0);
			}

			return wasSelected;
		}

		bool ISelectionManager.UnselectRange(Infragistics.Shared.ISelectableItem item, bool clearExistingSelection)
		{
			// Don't include column selection in the SelectionStrategies
			//
			if ( item is UltraTreeNodeColumn )
				return false;

			return this.InternalSelectRange(item, clearExistingSelection, false);
		}

		/// <summary>
		/// Internal selection routine allows for
		/// different selection strategies to be executed via the sender object.
		/// </summary>
		/// <param name="item">The item to be selected</param>
		/// <param name="clearExistingSelection">Indicates whether the new selection will clear all previous selected items</param>
		/// <param name="select">Determines whether the item should be selected or unselected.</param>
		/// <returns>True if the selection was cancelled</returns>
		internal bool InternalSelectRange(Infragistics.Shared.ISelectableItem item, bool clearExistingSelection, bool select)
		{
			UltraTreeNode node = item as UltraTreeNode;
			if ( ! node.EnabledResolved )
				return false;

			SelectedNodesCollection newSelection = this.CalcNewSelectionRange( node, clearExistingSelection, select );
	
			bool canceled = this.SelectNewSelection( newSelection );

			if ( canceled )
				return true;

			return false;
		}

		#endregion SelectRange

		#endregion ISelectionManager implementation

		#region ActiveNode

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeActiveNode()
		{
			return this.activeNode != null;
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ResetActiveNode()
		{
			this.activeNode = null;
		}
		#endregion ActiveNode

		#region Added Properties

		#region HideSelection
		/// <summary>
		/// Gets/sets a value indicating whether the 
		/// selected node remains highlighted even when the control loses focus.
		/// </summary> 
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_HideSelection")]
		public bool HideSelection
		{
			get { return this.hideSelection; }
			set
			{
				if ( this.hideSelection != value )
				{
					this.hideSelection = value;
					this.Refresh( );

					this.NotifyPropChange( PropertyIds.HideSelection );
				}
			}
		}
		#endregion HideSelection

		#region ImageList

		/// <summary>
		/// Gets/sets the ImageList used for "node" object's various images
		/// </summary>
		/// <remarks>
		/// <p class="body">Use this to set an image list which the control can use as it's source of images for icons such as the images displayed in one side or the 'collapsed' 
		/// 'expanded' as set via the NodeExpanderStyle property.</p>
		/// </remarks>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_ImageList")]
		public System.Windows.Forms.ImageList ImageList
		{
			get { return this.imageList; }

			set
			{
				if ( this.imageList != value )
				{
					this.imageList = value;
					this.NotifyPropChange( PropertyIds.ImageList );
				}
			}
		}
		#endregion ImageList

		#region LeftImagesSize
		/// <summary>
		/// Gets/sets the size of images that are in
		/// the ImageList corresponding to the nodes' LeftImages property. 
		/// </summary>
		/// <remarks>
		/// <p class="body">This is used by the control so it knows how to pull images out of the ImageList and or know how wide to make node icons.</p>
		/// </remarks>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_LeftImagesSize")]
		public System.Drawing.Size LeftImagesSize
		{
			get { return this.leftImagesSize; }

			set
			{
				if ( this.leftImagesSize != value )
				{
					this.leftImagesSize = value;
					this.BumpMetricsVersion( );

					this.NotifyPropChange( PropertyIds.LeftImagesSize );
				}
			}
		}
		#endregion LeftImagesSize

		#region ShouldSerializeLeftImagesSize

		/// <summary>
		/// Returns true if a non-default LeftImagesSize value has been modified.
		/// </summary>
		/// <returns>True if a non-default value has been set</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeLeftImagesSize()
		{
			return this.leftImagesSize.Height != 16 || leftImagesSize.Width != 16;
		}
		#endregion ShouldSerializeLeftImagesSize

		#region ResetLeftImagesSize
		/// <summary>
		/// Resets the size of images in Left images collection to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetLeftImagesSize()
		{
			this.leftImagesSize = new System.Drawing.Size( 16, 16 );
			this.NotifyPropChange( PropertyIds.LeftImagesSize );
		}

		#endregion ResetLeftImagesSize

		#region RightImagesSize
		/// <summary>
		/// Gets/sets the size of images that are in
		/// the ImageList corresponding to the nodes' RightImages property.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_RightImageSize")]
		public System.Drawing.Size RightImagesSize
		{
			get { return this.rightImagesSize; }

			set
			{
				if ( this.rightImagesSize != value )
				{
					this.rightImagesSize = value;
					this.BumpMetricsVersion( );

					this.NotifyPropChange( PropertyIds.RightImagesSize );
				}
			}
		}
		#endregion RightImagesSize

		#region ShouldSerializeRightImagesSize

		/// <summary>
		/// Returns true if a non-default RightImagesSize value has been modified.
		/// </summary>
		/// <returns>True if a non-default value has been set</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeRightImagesSize()
		{
			return this.rightImagesSize.Width != 16 || rightImagesSize.Height != 16;
		}
		#endregion ShouldSerializeRightImagesSize

		#region ResetRightImagesSize
		/// <summary>
		/// Resets the size of images in Right images collection to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetRightImagesSize()
		{
			this.rightImagesSize = new System.Drawing.Size( 16, 16 );
			this.NotifyPropChange( PropertyIds.RightImagesSize );
		}

		#endregion ResetRightImagesSize

		#region Indent
		/// <summary>
		/// Gets/sets the distance between a child node's bounds and its parent's bounds.
		/// </summary> 
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_Indent")]
		public int Indent
		{
			get{ return this.indent; }

			set
			{
				if ( value < 15 )
					value = 15;

				if ( this.indent != value )
				{
					this.indent = value;
					this.BumpMetricsVersion( );

					this.NotifyPropChange( PropertyIds.Indent );
				}
			}
		}

		/// <summary>
		/// Returns true if a non-default value for Indent has been modified.
		/// </summary>
		/// <returns>True if a non-default value has been set</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeIndent()
		{
			return this.indent != DEFAULT_INDENT;
		}
		
		/// <summary>
		/// Resets to the default indent value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetIndent()
		{
			this.indent = DEFAULT_INDENT;
			this.NotifyPropChange( PropertyIds.Indent );
		}
		#endregion Indent

		#region NodeLevelOverrides
		/// <summary>
		/// Returns a collection object which allows for
		/// specifying appearances governing a node based on its level.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_NodeLevelOverrides")]
		public NodeLevelOverridesCollection NodeLevelOverrides
		{
			get
			{
                if ( null == this.nodeLevelOverrides )
				{
					this.nodeLevelOverrides = new NodeLevelOverridesCollection( this );
                    this.nodeLevelOverrides.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}
			
				return this.nodeLevelOverrides;
			}
		}

		/// <summary>
		/// Returns true if a non-default NodeLevelOverrides value has been specified.
		/// </summary>
		/// <returns>True if a non-default value has been specified</returns>
		protected bool ShouldSerializeNodeLevelOverrides()
		{
			if ( null == this.nodeLevelOverrides  )
				return false;
			else
				return this.nodeLevelOverrides.ShouldSerialize();
		}

		/// <summary>
		/// Resets the NodeLevelOverrides collection - thus clearing all overrides specified
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetNodeLevelOverrides()
		{
			if ( null != this.nodeLevelOverrides  )
				this.nodeLevelOverrides.Clear();
		}

		#endregion NodeLevelOverrides

		#region PathSeparator
		/// <summary>
		/// Gets/sets the separator used to delimit names of nodes
		/// in fully qualified path to a node.
		/// </summary> 
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTree_P_PathSeparator")]
		public string PathSeparator
		{
			get { return this.pathSeparator;  }

			set
			{
				if ( this.pathSeparator != value )
				{
					this.pathSeparator = value;
					this.NotifyPropChange( PropertyIds.PathSeparator );
				}
			}
		}

		/// <summary>
		/// Returns true if a non-default PathSeparator value has been specified.
		/// </summary>
		/// <returns>True if a non-default value has been set</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializePathSeparator()
		{
			return this.pathSeparator != @"\";
		}

		/// <summary>
		/// Resets the PathSeparator to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetPathSeparator()
		{
			this.pathSeparator = @"\";
		}

		#endregion PathSeparator

		#endregion Added Properties
	}

}

#pragma warning restore 1591
