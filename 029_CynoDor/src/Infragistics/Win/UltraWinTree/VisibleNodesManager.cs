using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree 
{
	/// <summary>
	/// Keeps visibleNodes in display order so that each viewable node's VisibleIndex equals its
	/// position in the list, and every node outside it has VisibleIndex -1. Reinitialize rebuilds
	/// the list in full, and ProcessExpandedStateChanged patches it in place when a single node
	/// expands or collapses.
	/// </summary>
	internal class VisibleNodesManager
	{

		// We'll keep a list of all of the nodes that are visible on the surface
		// of the current tree at all times. This is an ArrayList
		//
		private UltraTree				treeControl;
		/// <summary>
		/// Built lazily by the VisibleNodes getter. Reinitialize clears and refills this same
		/// instance, so a reference a caller already holds stays the live list.
		/// </summary>
		private ArrayList visibleNodes;	

		// This is how we mark our list as dirty in order for it to reinitialize
		// during the next request for the VisibleNodes property
		// 
		private bool isDirty;

		// This is used by the RecalulateScrollSize method to
		// check if scrollbar size is dirty
		//
		private bool isScrollSizeDirty;

		// Flag used to prevent reentrancy
		//
		private bool isInReinitialize = false;

		// This is the calculated maximum scroll index (in count of nodes) currently
		// visible on the tree
		private int maxTopNodeVisibleIndex = -1;

		// Cached scrollable area
		//
		private Size scrollSize = new Size(0,0);

		// Flag used to prevent reentrancy while recalculating the scroll size
		//
		private bool isInRecalculateScrollSize = false;
		
		// Constructor
		//
		internal VisibleNodesManager( UltraTree treeControl )
		{
			this.treeControl = treeControl;
		}

		// Rebuilds the entire visible list from scratch
		//
		internal void Reinitialize(	)
		{
			// Prevent reentrancy
			//
			if ( this.isInReinitialize )
				return;

			// This is set before VisibleNodes is read on purpose. If isDirty is set, that getter
			// calls Reinitialize again, and the guard above makes that nested call return at once.
			this.isInReinitialize = true;

			// Reading the property can create the list. Reinitialize also gets here when the
			// getter runs while the dirty flag is still set.
			ArrayList visibleNodesList = this.VisibleNodes;
			try
			{
				// Clear our list
				//
				visibleNodesList.Clear();

				// Every path through the inner try pairs this call with EndGraphicsCaching, even
				// when a node property throws.
				DrawUtility.BeginGraphicsCaching();

				try
				{
					
					// The current placement on the list
					//
					int topNodeVisibleIndex			= (treeControl.TopNode == null ) ? 0 : treeControl.TopNode.VisibleIndex;

					// Get our list of root nodes
					//
					TreeNodesCollection rootNodes = treeControl.Nodes;
					int rootNodeCount			  = rootNodes.Count;

					// These results are discarded. Only the getters run, so any side effect they
					// have still happens.
					_ = treeControl.IsViewStyleStandard;
					_ = treeControl.IsViewStyleOutlookExpress;

					// process all root nodes
					//
					for ( int i = 0; i < rootNodeCount; i++ )
					{
						// Get a reference to the root node
						//
						UltraTreeNode rootNode = rootNodes.GetNodeWithoutVerification(i);

						// Root nodes have no parent to collapse them, so only VisibleResolved
						// decides whether they get a slot.
						if ( !rootNode.VisibleResolved )
						{
							// Null out the visible index
							//
							rootNode.VisibleIndex = -1;
						}
						else
						{
							// Add this node to the visible list
							//
							rootNode.VisibleIndex = visibleNodesList.Add( rootNode );
						}

						// If this node has child nodes, recurse thru all descendant
						// nodes of this node
						//
						if ( rootNode.HasNodes )
						{
							// The recursion runs even when the root is hidden. Descendants are
							// still visited so each one gets an index of -1, and none keeps a
							// stale value.
							this.ProcessDescendantNodes( rootNode );
						}
					}

					// DirtyScrollbars also resets the cached max top index before VerifyTopNode
					// uses it.
					this.DirtyScrollbars();

					// Prevent the TopNode for being out of bounds
					//
					this.treeControl.VerifyTopNode( topNodeVisibleIndex );

                    // Notify that there has been a significant reordering of the nodes. Note: we need to
                    // send this notification after the visible indices have been established
                    //
                    this.treeControl.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1); 
				}
				finally
				{
					// Release the graphics we cached
					//
					DrawUtility.EndGraphicsCaching();
				}
			}
			finally
			{
				// Turn off reentrancy test flag
				//
				this.isInReinitialize		= false;

				// This runs in the finally block, so a rebuild that fails still leaves the cached
				// top index and scroll size marked dirty.
				this.DirtyMaxTopNodeVisibleIndex( );
				
				// Since we are rebuilding the visible node list the scrollsize can be dirty.
				//
				this.isScrollSizeDirty		= true;
			}
		}

		// Recurses thru the descendants for a given node and adds the viewable
		// ones to our list
		//
		private void ProcessDescendantNodes( UltraTreeNode node )
		{
			// Bail if this node has no descendants
			//
			if ( !node.HasNodes )
				return ;

			// Get the collection of child nodes for the given node
			//
			TreeNodesCollection		nodes		= node.Nodes;
			// The count is taken once, so nodes added during the walk are not visited.
			int						count		= nodes.Count;

			_ = treeControl.IsViewStyleStandard;
			_ = treeControl.IsViewStyleOutlookExpress;

			// Iterate thru all nodes at this level
			//
			for ( int i = 0; i < count; i++ )
			{
				// Get a reference to the node
				//
				UltraTreeNode childNode = nodes.GetNodeWithoutVerification(i);

				// IsNodeViewable walks the whole parent chain for each child. A deep tree
				// therefore costs depth times node count.
				if ( this.IsNodeViewable( childNode ) )
				{
					// Appending in depth-first order gives the display order. A node's index is
					// its position in the list at the moment it is added.
					childNode.VisibleIndex = this.VisibleNodes.Add( childNode );
				}
				else
					childNode.VisibleIndex		= -1;

				// If we have child nodes, recurse thru all of their child nodes
				//
				if ( childNode.HasNodes )
				{
					// The recursion runs even under a collapsed child, so hidden descendants are
					// reset to -1.
					ProcessDescendantNodes( childNode );
				}
			}
		}

		// The list of visible nodes, ordered by their visible index
		//
		internal ArrayList VisibleNodes
		{
			get
			{
				// The first time through, create the list with enough space
				// for all of the nodes plus some extra room
				//
				if ( this.visibleNodes == null )
				{
					// The list is sized for every node plus 500 spare slots, so it rarely has to
					// grow as nodes are added. Even a collapsed tree walks the whole tree once to
					// get this count.
					this.visibleNodes = new ArrayList( this.TotalNodeCount + 500 );
				}

				// If we are dirty, revalidate
				//
				if ( this.isDirty )
				{
					// The flag is cleared before the rebuild, so the VisibleNodes read inside
					// Reinitialize does not start a second rebuild.
					this.isDirty = false;
					this.Reinitialize(  );

					// Bump the vertical position version since the visible node list has changed
					// 
					unchecked { this.treeControl.VerticalPositionVersion++; }
				}

				return this.visibleNodes;
			}
		}

		// Indicates whether the visible node list needs to be rebuilt
		//
		internal bool IsDirty
		{
			get
			{
				return this.isDirty;
			}
			set
			{
				this.isDirty = value;
			}
		}

		// Indicates whether the scroll size needs to be recalculated
		//
		internal bool IsScrollSizeDirty
		{
			get
			{
				return this.isScrollSizeDirty;
			}
			set
			{
				this.isScrollSizeDirty = value;
			}
		}

		// Normally, a call to ScrollSize would make the dirty version of the
		// value go away, but if we want to refresh it we can also call this
		// method directly
		//
		private void RecalulateScrollSize( )
		{
			// This method gets called from ScrollSize property getter during 
			// reentrancy. If this is not guarded, the scroll size gets
			// recalulated each time.
			//
			if ( this.isInRecalculateScrollSize )
				return;

			// Also, don't recalculate scroll size while we are intializing
			// the tree. Since the scroll size is marked dirty upon completion
			// of the reinitializing process, that will take care of the calculation
			// for us.
			//
			if ( this.isInReinitialize )
				return;

			// The two guards above return early and leave the dirty flag set, so the size is
			// computed on a later read.
			if ( !this.isScrollSizeDirty )
				return;

			try
			{
				// Set the reentrancy guard flag
				//
				this.isInRecalculateScrollSize = true;

				// Clear out the dirty flag
				//
				this.isScrollSizeDirty = false;

				
				// Get a reference to the visible nodes
				//
				ArrayList								nodes = this.VisibleNodes;

				// First, clear everything out
				//
				this.isScrollSizeDirty  = false;

				// Reset the cached scroll size so that it resyncs itself with the
				// current node list instead of adding to the previous values
				//
				this.scrollSize = Size.Empty;

				// Check to make sure that if we are in display mode, that we don't show
				// scrollbars for the extraneous column set
				//
				bool displayModeStandard		= this.treeControl.IsViewStyleStandard;
				bool displayModeOutlookExpress	= this.treeControl.IsViewStyleOutlookExpress;

				// Iterate thru all nodes and calculate the widest one for
				// the scroll minima
				//
				UltraTreeNode node = null;
				for ( int i = 0; i < nodes.Count; ++i )
				{
					// Get a reference to the node
					//
					node = nodes[i] as UltraTreeNode;

					// Update the final scroll size
					//
					// Base size on the rightmost piece of the node
					//
					scrollSize.Height += node.ItemHeightResolvedWithSpacing;
					// Width is the rightmost edge of any node. For example, a node 120 wide at
					// OverallLeft 40 gives a width of at least 160.
					scrollSize.Width  = Math.Max( scrollSize.Width, node.Size.Width + node.OverallLeft );

					// Make room for header if applicable
					//
					if ( ! displayModeStandard && ! displayModeOutlookExpress && node.DisplaysHeaderArea )
						this.scrollSize.Height += node.DisplayColumnSetResolved.LayoutManager.HeaderAreaSize.Height;
				}

				// The scrollbars are marked dirty and recalculated only after scrollSize is
				// complete, so they read the final extents.
				this.treeControl.ScrollbarControl.SetHScrollbarDirty( true );
				this.treeControl.ScrollbarControl.SetVScrollbarDirty( true );

				this.treeControl.ScrollbarControl.RecalcHScroll();
				this.treeControl.ScrollbarControl.RecalcVScroll();
			}
			finally
			{
				// Clear the reentrancy guard flag
				//
				this.isInRecalculateScrollSize = false;
				// The flag is cleared again in finally, so an exception partway through leaves the
				// flag false. The stale size is then not recomputed until something marks it dirty
				// again.
				this.isScrollSizeDirty = false;
			}
		}

		// Calculates the total number of nodes underneath the root nodes.
		// This is used in determining the count of visible nodes at any given
		// time
		//
		internal int TotalNodeCount
		{
			get
			{
				int						rootNodeCount = 0;
				TreeNodesCollection		rootNodes     = treeControl.Nodes;
				int						count		  = rootNodes.Count;
				// The loop body is empty. The increment adds each root's descendant count, and the
				// return adds the roots themselves. For example, 2 roots with 3 and 0 descendants
				// give 5.
				for ( int i = 0; i < count; rootNodeCount += GetNumberOfDescendants(rootNodes.GetNodeWithoutVerification(i++)) );

				return rootNodeCount + count;
			}
		}

		// This method gets the number of descendant nodes for a specified node
		//
		private int GetNumberOfDescendants( UltraTreeNode node )
		{
			// If the node has no subnodes, return zero
			//
			if ( !node.HasNodes )
				return 0;

			
			// Get the number of child nodes
			//
			int						childNodeCount = node.Nodes.Count;

			// Keep track of the descendants of this node
			//
			int						descendantCount = 0;

			// Iterate thru all child nodes at this level and total up
			// the number of children which they have as well
			//
			for ( int i = 0; i < childNodeCount; descendantCount += GetNumberOfDescendants(node.Nodes.GetNodeWithoutVerification(i++)) );
 
			// Return the number of descendants this node has
			//
			return descendantCount + childNodeCount;
		}

		/// <summary>
		/// A node is viewable only if it and every ancestor are VisibleResolved and every ancestor
		/// is expanded. A null node is not viewable.
		/// </summary>
		internal bool IsNodeViewable( UltraTreeNode node )
		{
			// Make sure this node can be visible first of all
			// 
			if ( null == node || !node.VisibleResolved )
				return false;
			
			// Mark this condition right now TO avoid extra calculations
			//
			if ( null == node.Parent )
				return node.VisibleResolved;

			// Check to see if this node has any collapsed branches up
			// the parent chain
			//
			UltraTreeNode upperNode = node.Parent;
			while ( null != upperNode )
			{
				// One collapsed or hidden ancestor at any level hides the whole subtree below it.
				if ( !upperNode.Expanded || !upperNode.VisibleResolved )
					return false;
			
				// Iterate to the parent
				//
				upperNode = upperNode.Parent;
			}

			// This node is viewable
			//
			return true;
		}

		// Checks to see if we need to update the cached size
		// the first time
		//
		internal Size ScrollSize
		{
			// The getter can trigger a full recalculation, which can in turn rebuild the visible
			// list through VisibleNodes.
			get
			{
				// Only recalculate the cached scroll area if it
				// has been marked dirty
				//
				if ( this.isScrollSizeDirty )
					this.RecalulateScrollSize();

				return this.scrollSize;
			}
		}

		// This is the recursive function which collects the viewable
		// descendant nodes
		//
		private void GetViewableDescendantNodes( UltraTreeNode node, ref ArrayList list )
		{
			// Bail if this node has no descendants
			//
			if ( !node.HasNodes )
				return ;

			// Get the collection of child nodes for the given node
			//
			TreeNodesCollection		nodes		= node.Nodes;
			int						count		= nodes.Count;

			// Iterate thru all nodes at this level
			//
			for ( int i = 0; i < count; i++ )
			{
				// Get a reference to the node
				//
				UltraTreeNode childNode = nodes.GetNodeWithoutVerification(i);

				// Only add the node if it is viewable
				//
				if ( this.IsNodeViewable( childNode ) )
				{
					// Update our list of visible nodes
					//
					list.Add( childNode );

					// Update our scroll extents as well
					//
					this.scrollSize.Height += childNode.ItemHeightResolvedWithSpacing;
					// Both extents are adjusted during the walk. The caller then widens Width
					// further over the whole list after inserting.
					this.scrollSize.Width  = Math.Max( this.scrollSize.Width, childNode.Size.Width + childNode.OverallLeft );
				}
				else
					childNode.VisibleIndex = -1;

				// Recurse thru all of this node's children
				//
				if ( childNode.HasNodes )
				{
					GetViewableDescendantNodes( childNode, ref list );
				}
			}
		}

		// Makes necessary visible list updates
		//
		internal void ProcessExpandedStateChanged( UltraTreeNode node, bool expand )
		{
			// The finally block always clears the cached max top index, even if the list update
			// throws. The top node is re-checked only on collapse.
			try
			{
				// The count of nodes processed
				//
				int numProcessed = 0;

				// The node currently being processed
				//
				UltraTreeNode processedNode = null;


				// The node has been collapsed, we need to remove all of its
				// descendant nodes which are still viewable from the list
				//
				if ( !expand )
				{
					// Set the flag to a sensible initial value
					//
					bool rebuildScrollExtents = false;

					// Starting with the node after the collapsed node, iterate thru all
					// of the visible nodes immediately following this node
					//
					for ( int i = node.VisibleIndex + 1; i < this.VisibleNodes.Count; i++ )
					{
						// Get a reference to the node
						//
						processedNode = this.VisibleNodes[ i ] as UltraTreeNode;

						// If this node is a descendant of the specified node,
						// mark it as no longer viewable
						//
						if ( processedNode.Level > node.Level )
						{
							// Mark this node as no longer having a visible index
							//
							processedNode.VisibleIndex = -1;

							// Update the scroll height
							//
							this.scrollSize.Height -= processedNode.ItemHeightResolvedWithSpacing;

							// Increment our counter
							//
							numProcessed++;

							// Check to see if we need to rebuild the scrollable area
							//
							if ( processedNode.Size.Width + processedNode.OverallLeft == this.scrollSize.Width )
								rebuildScrollExtents = true;
						}

						// If the sibling level changes, jump out of the loop
						//
						if ( processedNode.Level <= node.Level  )
							break;
					}

					// Remove all the nodes which this node affects
					//
					this.VisibleNodes.RemoveRange( node.VisibleIndex + 1, numProcessed );

					// Update the indexes of nodes which have been affected
					//
					if ( rebuildScrollExtents )
					{
						this.scrollSize.Width = 0;

						// Since the scroll extents may have changed, go thru the full
						// visible node list and update all of the visible indices as well
						//
						for ( int i = 0; i < this.VisibleNodes.Count; i++ )
						{
							// Get a reference to the node
							//
							processedNode = this.VisibleNodes[ i ] as UltraTreeNode;

							// Update it's visible index
							//
							processedNode.VisibleIndex = i;

							// Update the node's scroll size
							//
							this.scrollSize.Width = Math.Max( this.scrollSize.Width, processedNode.Size.Width + processedNode.OverallLeft );
						}
					}
					else
					{
						// Starting with the first node after the removed range, update
						// the indexes
						for ( int i = node.VisibleIndex + 1; i < this.VisibleNodes.Count; i++ )
						{
							// Get a reference to the node
							//
							processedNode = this.VisibleNodes[ i ] as UltraTreeNode;

							// Update it's visible index
							//
							processedNode.VisibleIndex = i;
						}
					}

					// Clearing maxTopNodeVisibleIndex here, after the list changes, matters
					// because the finally block calls VerifyScrollBoundsForTopNode, which reads
					// MaxTopNodeVisibleIndex.
					this.DirtyScrollbars();
				}
					
					// The node has been expanded. We need to insert all of its viewable descendants
					//
				else
				{
					// Get the number of descendant nodes to size the list
					//
					numProcessed = numProcessed + this.GetNumberOfDescendants( node );

					// The capacity counts every descendant, including hidden ones, so it is only
					// an upper bound on what gets inserted.
					ArrayList expandedNodes = null;

					// Create the list for the descendants of this node
					// 
					expandedNodes = new ArrayList( numProcessed );

					// Recursively get a list of all viewable nodes
					//
					this.GetViewableDescendantNodes( node,  ref expandedNodes );

					// Insert all of the visible nodes into the existing list at once
					// to avoid expanding the list buffer multiple times
					//
					this.VisibleNodes.InsertRange( node.VisibleIndex + 1, expandedNodes );

					// Update the visible indexes of the nodes following the
					// expanded node
					//
					for( int i = node.VisibleIndex + 1; i < this.VisibleNodes.Count; i++ )
					{
						// Get a reference to the node
						//
						processedNode = this.VisibleNodes[ i ] as UltraTreeNode;

						// Update it's visible index
						//
						processedNode.VisibleIndex = i;

						// Update the node's scroll size
						//
						this.scrollSize.Width = Math.Max( this.scrollSize.Width, processedNode.Size.Width + processedNode.OverallLeft );
					}

					this.DirtyScrollbars();
				}
			}
			finally
			{
				this.DirtyMaxTopNodeVisibleIndex( );

				// Only verify the top node against the scroll bounds when a node
				// has been collapsed.
				//
				if ( ! expand )
					this.VerifyScrollBoundsForTopNode( );
			}
		}

		// Sets the dirty flags for the scrollbars to force them to recalc themselves
		// upon next being uesd
		//
		private void DirtyScrollbars( )
		{
			// Also dirty the cached max. top node visible index.
			//
			this.maxTopNodeVisibleIndex = -1;

			this.treeControl.ScrollbarControl.SetHScrollbarDirty( true );
			this.treeControl.ScrollbarControl.SetVScrollbarDirty( true );

			this.treeControl.ScrollbarControl.RecalcHScroll();
			this.treeControl.ScrollbarControl.RecalcVScroll();
		}

		// The maximum visible index a top node can have
		//
		internal int MaxTopNodeVisibleIndex
		{
			get
			{
				if ( this.VisibleNodes.Count == 0 )
					return 0;

				// Take into account the scroll bounds property.
				//
				if ( ScrollBounds.ScrollToLastItem == this.treeControl.ScrollBounds )
					return this.VisibleNodes.Count - 1;

				if( this.maxTopNodeVisibleIndex == -1 )
					this.maxTopNodeVisibleIndex = this.CalculateMaxTopNodeVisibleIndex( );

				return this.maxTopNodeVisibleIndex;
			}
		}

		/// <summary>
		/// Returns the largest index the top node can have while the rest of the list still fills
		/// the viewable area. For example, with 10 nodes 20 high and a height of 100, the last 5
		/// fit and the result is 5.
		/// </summary>
		private int CalculateMaxTopNodeVisibleIndex( )
		{
			ArrayList nodes = this.VisibleNodes;
			int numNodes = nodes.Count;
			Rectangle viewableArea = this.treeControl.ViewableArea;
			int	height = viewableArea.Height;

			int maxTopNodeIndex = numNodes;

			// Step 1: Find how many nodes at the end of the list fit into the viewable area
			int usedSpace = 0;
			// The walk goes backward from the last node and moves the candidate up for each node
			// that still fits in the height.
			for( int i = numNodes - 1; i >= 0; i-- )
			{
				UltraTreeNode node = nodes[i] as UltraTreeNode;
				int height2 = node.ItemHeightResolvedWithSpacing;
				usedSpace += height2;
				if( usedSpace <= height )
				{
					maxTopNodeIndex--;
					continue;
				}

				if( usedSpace > height )
					break;
			}

			// If every node fits, the loop leaves 0. An empty list leaves -1 here, which the next
			// line raises to 0.
			maxTopNodeIndex = Math.Min( maxTopNodeIndex, numNodes - 1 ); // Don't exceed the end of the list
			maxTopNodeIndex = Math.Max( maxTopNodeIndex, 0 ); // 0 is the smallest index allowable

			// Step 2: In the Grid and FreeForm view styles the header areas take up space
			// as well, so move the top node down until the nodes from it on fit
			if( this.treeControl.ViewStyleResolved == ViewStyle.Grid ||
				this.treeControl.ViewStyleResolved == ViewStyle.FreeForm )
			{
				// Header areas depend on which node is at the top, so fitting is re-checked
				// forward from each candidate. That can cost quadratic time in the number of nodes
				// that are close to fitting.
				while( maxTopNodeIndex < numNodes )
				{
					// Start at the top node and add the height of the nodes until we exceed the page
					usedSpace = 0;
					for( int i = maxTopNodeIndex; i < numNodes; i++ )
					{
						UltraTreeNode node = nodes[i] as UltraTreeNode;
						int height2 = node.ItemHeightResolvedWithSpacing;
						// DisplaysHeaderAreaHelper receives the candidate top index, because
						// whether a header shows can depend on what is at the top.
						height2 += node.DisplaysHeaderAreaHelper(maxTopNodeIndex) ? node.DisplayColumnSetResolved.LayoutManager.HeaderAreaSize.Height : 0;
						usedSpace += height2;
						if( usedSpace > height )
							break;
					}

					// The nodes from this top node on fit into the viewable area, we are done
					if( usedSpace <= height )
						break;

					// The nodes exceed the viewable area, try the next node
					maxTopNodeIndex++;
				}
			}

			maxTopNodeIndex = Math.Min( maxTopNodeIndex, numNodes - 1 ); // Don't exceed the end of the list
			maxTopNodeIndex = Math.Max( maxTopNodeIndex, 0 ); // 0 is the smallest index allowable

			return maxTopNodeIndex;
		}

		/// <summary>
		/// -1 means unknown. The next read of MaxTopNodeVisibleIndex recomputes it.
		/// </summary>
		internal void DirtyMaxTopNodeVisibleIndex( )
		{
			this.maxTopNodeVisibleIndex = -1;
		}

		// When a node is collapsed, we have to verify that the top node doesn't
		// exceed the new scroll bounds
		//
		internal void VerifyScrollBoundsForTopNode( )
		{
			// This only applies when ScrollBounds is ScrollToFill. Under ScrollToLastItem, any
			// node may be at the top.
			if( ( ScrollBounds.ScrollToFill == this.treeControl.ScrollBounds ) &&
				this.VisibleNodes.Count > 0 )
			{
				int maxIndex = this.MaxTopNodeVisibleIndex;

				int currTopNodeIndex = null != this.treeControl.TopNode ? this.treeControl.TopNode.VisibleIndex : -1;
				
				// A missing top node gives -1 and is never moved.
				if( currTopNodeIndex > maxIndex )
					this.treeControl.TopNode = this.VisibleNodes[ maxIndex ] as UltraTreeNode;
			}
		}

		internal bool IsInitializing
		{
			get
			{
				return this.isInReinitialize; 
			}
		}
	}
}
