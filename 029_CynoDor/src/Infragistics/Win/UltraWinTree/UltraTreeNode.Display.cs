#region Using directives

using System;
using System.Runtime.Serialization;

using System.Windows.Forms;

using System.ComponentModel;
using System.Drawing;

using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.AppStyling;

#endregion // Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region UltraTreeNode Class 

	/// <summary>
	/// Represents a single node in an <see cref="UltraTree"/> object.
	/// </summary>
	/// <remarks>
	/// <para class="body">The UltraTreeNode class represents a single node in an UltraTree control. The top-most node, known as the <b>root</b> node, is displayed in a single row in the viewable area of the control. This root node, stored in the UltraTree.Nodes collection, may contain additional nodes (indicated by the +/- button to the left of its text). These nodes, known as <b>child</b> nodes, are therefore stored in the root node's UltraTreeNode.Nodes collection. In this manner, an UltraTree control may contain any number of nodes.</para>
	/// </remarks>
	/// <example>
	/// <para class="body">This example shows how to display the text of a selected node in a label.</para>
	/// <code>
	/// ' Make sure a node is selected.
	/// If Me.ultraTree1.ActiveNode Is Nothing Then
	///		Return
	/// End If
	/// Dim selectedNode As UltraTreeNode = Me.ultraTree1.ActiveNode
	/// 
	/// ' Show the text of the selected node.
	/// Me.label1.Text = selectedNode.Text()
	/// </code>
	/// <code>
	/// // Make sure a node is selected.
	/// if (this.ultraTree1.ActiveNode == null)
	///		return;
	/// UltraTreeNode selectedNode = this.ultraTree1.ActiveNode;
	/// 
	/// // Show the text of the selected node.
	/// this.label1.Text = selectedNode.Text;
	/// </code>
	/// </example>
	/// <seealso cref="UltraTree"/>
	/// <seealso cref="UltraTreeNode"/>
	/// <seealso cref="TreeNodesCollection"/>
	/// <seealso cref="NodeClickEventArgs"/>
	/// <seealso cref="CellEventArgs"/> 
	public partial class UltraTreeNode : 
		KeyedSubObjectBase,
		ISerializable,
		ICloneable, 
		IComparable,
		ISelectableItem,
		IDeserializationCallback 
	{
		#region Implementation Members
		
		#region CalcItemSizeInternal
		/// <summary>
		/// Returns the cached size when the control's MetricsVersion still matches the one stored
		/// at the last calculation. Any change that affects node metrics must bump the control's
		/// MetricsVersion, or a stale size is returned. With no owning control, the cached size is
		/// returned as is, and the method never recalculates.
		/// </summary>
		private void CalcItemSizeInternal( out int height, out int width ) 
		{
			width = height = 0;

			// check to see if we already know his size
			if ( this.owningControl == null || this.owningControl.MetricsVersion == this.metricsVersion ) 
			{
				// return cached size information
				height = this.size.Height;
				width = this.size.Width;
				return;
			}

			// When columns are shown, the column set's layout manager supplies the whole label
			// size. Only the indentation is added, and the result is cached under the current
			// metrics version.
			if ( this.ShowColumnsResolved )
			{
				UltraTreeColumnSet columnSet = this.DisplayColumnSetResolved;
				Size preferredLabelSize = columnSet.LayoutManager.PreferredNodeSize;
				width = preferredLabelSize.Width;
				height = preferredLabelSize.Height;
				width += this.Indentation;
				
				this.size = new Size( width, height );
				this.metricsVersion = this.owningControl.MetricsVersion;

				return;
			}

			// Take label edit control into consideration while calculating size.
			//
			if ( ! this.UseEditorResolved && this.IsEditing && null != this.owningControl
				&& this.owningControl.LabelEditNode.Active )
			{
				// While the label edit box is active, its height carries through as the floor for
				// the height below, so the node is never shorter than the edit box.
				height = this.owningControl.LabelEditNode.Height;
				width = this.owningControl.LabelEditNode.Width;

				// Account for the extra space needed for the checkbox.
				//
				if ( this.IsStyleCheckBox || this.IsTriStateCheckBox || this.IsStyleOptionButton )
				{
					// Only add the checkbox width when the text is short.
					//
					if ( this.Text.Length < 2 )
					{
						width += 16;
					}
				}
			}

			// get a reference to the graphics to use in the calculations
			Graphics gr = DrawUtility.GetCachedGraphics( this.owningControl );

			// Only font data is requested here, because font is the only appearance setting that
			// affects the measured size.
			AppearanceData appData = new AppearanceData();
			AppearancePropFlags requestedProps = AppearancePropFlags.FontData;

			// While editing with an editor, the label-edit appearance supplies the font. Otherwise
			// the normal state appearance is used.
			bool isEditing = this.IsEditing;
			EmbeddableEditorBase editor = this.EditorResolved; 
			if ( isEditing && null != editor )
			{
				ResolveLabelEditAppearance( ref appData, ref requestedProps );
			}
			else
			{
				ResolveAppearance( ref appData, ref requestedProps, this.IsHotTracking, this.IsActive, this.ShouldDrawSelected, this.Expanded );
			}

			Font font = this.owningControl.Font;
			Font localizedFont = null;

			// Any font created from the appearance must be disposed below, once measuring is done.
			// The control's own font is never disposed here.
			if ( appData.HasFontData ) 
			{
				localizedFont = appData.CreateFont( font );
				if ( null != localizedFont )
					font = localizedFont;
			}

			// The multiline setting is cached so that CalculateLabelSize and later layout read the
			// same value that was used for measuring.
			this.multilineCached = this.MultilineResolved;

			width = 0;

			// Calculate the image size.
			// 
			this.imageHeight = this.imageWidth = 0;

			// A fixed 16 pixels are reserved for a check box or option button, and also when
			// check-box space is reserved with no check box shown. This keeps the text of sibling
			// nodes aligned.
			if ( this.IsStyleCheckBox || this.ReserveCheckBoxSpaceResolved || this.IsStyleOptionButton )
			{
				width += 16;
			}
			
			// If the image is from the image list then use the image size from the image list,
			// otherwise use the ImageSizeResolved property.
			//
			if ( null != this.owningControl.ImageList && this.isImageFromImageList )
			{
				this.imageHeight = this.owningControl.ImageList.ImageSize.Height;
				this.imageWidth = this.owningControl.ImageList.ImageSize.Width;
			}
			else
			{
				this.imageHeight = this.ImageSizeResolved.Height;
				this.imageWidth = this.ImageSizeResolved.Width;
			}
			
			// add the horizontal space needed for the node's image
			if ( this.imageWidth > 0 )
				width += this.imageWidth + 3;			
			
			if ( this.imageHeight > height )
				height = this.imageHeight;		
			
			// account for the left images of this node after the regular image
			if ( null != this.LeftImages && this.LeftImages.Count > 0 )
				width += (this.owningControl.LeftImagesSize.Width + this.owningControl.ImagePadding) * this.LeftImages.Count;

			// account for the indentation of the node
			if ( ! this.IsRootLevelNode || this.owningControl.ShouldIndentRootLevel)			
				width += this.owningControl.Indent;

			// add space for node borders
			UIElementBorderStyle borderStyle = this.BorderStyleNodeResolved;
			UIElementBorderWidths borderWidths = DrawUtility.CalculateBorderWidths( 
				borderStyle, System.Windows.Forms.Border3DSide.All );
			width += borderWidths.Left;

			// textOffset records the x offset of the text from the node's left edge. It must be
			// set before CalculateLabelSize, which reads it while editing to find where the text
			// starts on screen.
			this.textOffset = width;

			// account for the node's text
			Size textSize = this.CalculateLabelSize( gr, font,
				this.TextToRender, this.multilineCached, null != editor, 0, 0, true );

			this.textWidth = textSize.Width;

			// Clearing unconstrainedTextSize marks it as not yet calculated for this metrics
			// version.
			this.unconstrainedTextSize = Size.Empty;

			// Example: a 16-pixel image with 15-pixel text gives a height of 16. Height is always
			// at least the 16-pixel minimum returned by CalculateLabelSize.
			height = Math.Max( height, textSize.Height );
			width += textSize.Width;

			// Dispose off the font if we created a localized font.
			//
			if ( null != localizedFont )
				localizedFont.Dispose( );


			// The cached graphics object is released once all measuring is done. It is not needed
			// for the image and border arithmetic that follows.
			DrawUtility.ReleaseCachedGraphics( gr );

			// add in the size of the node's left images
			if ( null != this.LeftImages && this.LeftImages.Count > 0 )
			{
				// Left images add width earlier but affect height only here, after the text is
				// measured.
				if ( this.owningControl.LeftImagesSize.Height > height )
					height = this.owningControl.LeftImagesSize.Height;
			}

			// add in the size of the node's right images
			if ( null != this.RightImages && this.RightImages.Count > 0 )
			{
				// if the right image is taller than the image, then we need
				// adjust the height to accomodate it
				if ( this.owningControl.RightImagesSize.Height > height )
					height = this.owningControl.RightImagesSize.Height;

				// add the width of the right images to the width
				width += ( this.owningControl.RightImagesSize.Width + this.owningControl.ImagePadding) * this.RightImages.Count;
			}

			// account for the borders of the node
			width += borderWidths.Right;

			// Border widths are added last, so the stored size covers the whole node including its
			// borders. Example: a 16-pixel-high label with 1-pixel borders stores a height of 18.
			height += borderWidths.Top + borderWidths.Bottom;

			// cache the metrics version in which we performed this calculation
			this.metricsVersion = this.owningControl.MetricsVersion;

			// save the calculation
			this.size = new Size( width, height );
		}
		#endregion // CalcItemSizeInternal
		
		/// <summary>
		/// Calculates the size of a rendered text given the appropriate parameters. 
		/// </summary>
		internal Size CalculateLabelSize( Graphics gr, Font font, string text,
			bool multiline, bool addExtraSpaceWhileEditing, int maxWidth, int maxHeight,
			bool constrained )
		{
			// Zero in either constraint means no limit.
			int constrainedLabelHeight = 0, constrainedLabelWidth = 0;
			
			// A configured maximum of 0 means the caller's limit applies. Otherwise the smaller of
			// the two wins. Example: MaxLabelWidthResolved 200 with maxWidth 150 gives 150. A
			// MaxLabelWidthResolved of 0 with maxWidth 150 also gives 150. A MaxLabelWidthResolved
			// of 200 with maxWidth 0 gives 200.
			if ( constrained )
			{
				constrainedLabelHeight = this.MaxLabelHeightResolved;
				constrainedLabelWidth = this.MaxLabelWidthResolved;

				if ( 0 == constrainedLabelWidth )
					constrainedLabelWidth = maxWidth;
				else if ( maxWidth > 0 )
					constrainedLabelWidth = Math.Min( constrainedLabelWidth, maxWidth );

				if ( 0 == constrainedLabelHeight )
					constrainedLabelHeight = maxHeight;
				else if ( maxHeight > 0 )
					constrainedLabelHeight = Math.Min( constrainedLabelHeight, maxHeight );
			}

			// When we are editing, there's no need to cap the label width based on
			// the maximum label width restriction as the node being edited is visible
			// to the user.
			// 
			string tempStr = null;
			if ( this.IsEditing )
			{
				if ( null != this.owningControl )
				{
					Rectangle viewableAreaRect = this.owningControl.ViewableArea;
					// The node's left position on screen is its overall left minus the horizontal
					// scroll position.
					int nodeLeft = this.OverallLeft - this.owningControl.GetScrollPosition( ScrollBarType.horizontal );
					
					// Add the viewable area left since the node's overall left coord
					// won't take into account any padding on the left.
					// 
					nodeLeft += viewableAreaRect.Left + this.textOffset;

					// A node scrolled partly off to the left is measured from the viewable area's
					// left edge. This stops the available width from exceeding the viewable area.
					nodeLeft = Math.Max( nodeLeft, viewableAreaRect.Left );

					// Since we are editing, let the width of the label be as wide as the current viewable area.
					// Otherwise the label can get clipped off while editing if text width is longer than the max
					// label width.
					// 
					if ( constrainedLabelWidth < 1 || constrainedLabelWidth > viewableAreaRect.Right - nodeLeft )
						constrainedLabelWidth = viewableAreaRect.Right - nodeLeft;
				}

				if ( addExtraSpaceWhileEditing )
				{
					// "Wj" is measured as slack so the edit area has room for the next typed
					// character and for ascenders and descenders. In multiline mode it is appended
					// to the text and measured with it. In single-line mode it is measured
					// separately, further down.
					tempStr = "Wj";
					if ( this.multilineCached )
					{
						if ( null == text || 0 == text.Length )
							text = tempStr;
						else
							text = text + tempStr;
						// Clearing tempStr marks that the slack has already been included in the
						// text.
						tempStr = null;
					}
				}
			}

			EmbeddableEditorBase editor = this.EditorResolved;
			Size textSize;

			if ( null != editor )
			{
				// An editor computes its own size. It receives the constrained width but is not
				// capped by it afterwards.
				textSize = editor.GetSize( this.owningControl.EditorOwner, this, false, true, this.IsEditing, constrainedLabelWidth );
			}
			else if ( null == text || 0 == text.Length )
				textSize = MINIMUM_SIZE;
			else if ( constrainedLabelWidth > 0 && this.multilineCached )
				textSize = Size.Ceiling( DrawUtility.MeasureString( gr, text, font, constrainedLabelWidth, 
				    DrawUtility.GetGdiDrawStringFlags( this.owningControl ) ) );
			else
				textSize = Size.Ceiling( DrawUtility.MeasureString( gr, text, font, 
				    DrawUtility.GetGdiDrawStringFlags( this.owningControl ) ) );

			// If bold then add 2 pixels to width to accomodate for the widening of the text.
			//
			if ( null != font && font.Bold )
				textSize = new Size( textSize.Width + 2, textSize.Height );

			// The result is never smaller than 4 by 16 pixels, whatever the text or editor
			// reports.
			textSize.Width = Math.Max( 4, textSize.Width );
			textSize.Height = Math.Max( 16, textSize.Height );

			if ( constrained )
			{
				// We should not be overwriting the constrained text size when editing
				if ( false == this.IsEditing || this.constrainedTextSize.IsEmpty )
					this.constrainedTextSize = textSize;
			}

			if ( this.IsEditing && addExtraSpaceWhileEditing )
			{
				if ( null == editor || editor is EditorWithText )
				{
					// This only happens in single-line mode, where tempStr survived. The slack's
					// width is added, and its height can raise the result.
					if ( null != tempStr )
					{
						Size extraSpacingSize = Size.Ceiling( DrawUtility.MeasureString( gr, tempStr, 
							font, DrawUtility.GetGdiDrawStringFlags( this.owningControl ) ) );
						textSize.Width += extraSpacingSize.Width;
						textSize.Height = Math.Max( textSize.Height, extraSpacingSize.Height );
					}
				}

				if ( this.multilineCached && null == editor )
				{
					// Multiline plain-text editing gets 4 extra pixels of height. This applies
					// before the text rectangle is first laid out, and whenever the slack was
					// measured inside the text.
					if ( this.textRectangle.IsEmpty || null == tempStr )
						textSize.Height += 4;
				}
			}

			if ( constrainedLabelWidth > 0 )
			{
				// Only text without an editor is capped to the constrained width. Editors keep the
				// width they reported.
				if ( null == editor )
					textSize.Width = Math.Min( textSize.Width, constrainedLabelWidth );

				// The 2 extra pixels while editing are added after the cap, so an edited label may
				// exceed the limit by 2.
				if ( this.IsEditing && addExtraSpaceWhileEditing )
					textSize.Width += 2;
			}

			// Constrain the size by the maximum height restiction.
			// 
			if ( constrainedLabelHeight > 0 )
				textSize.Height = Math.Min( textSize.Height, constrainedLabelHeight );

			return textSize;
		}

		#endregion // Implementation Members

		#region CheckBoxSpace

		#region ReserveCheckBoxSpaceResolved

		/// <summary>
		/// This flag is resolved from Override.ReserveCheckBoxSpace property, this.Level's NodeLevelOverride.ReserveCheckBoxSpace property, or UltraTree.ReserveCheckBoxSpace property in that order of precendence.
		/// </summary>
		/// <remarks>
		/// <para class="body">If this flag is true, then there is 16 pixel smaller on left when the check boxes are shown. If this flag is false, then the spacing for the check boxes is not reserved thus allowing for more space.</para>
		/// </remarks>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[ LocalizedDescription("LD_UltraTreeNode_P_ReserveCheckBoxSpaceResolved") ]
		[ LocalizedCategory("LC_Data") ]
		public bool ReserveCheckBoxSpaceResolved
		{
			get
			{
				// Precedence runs as follows: the node's own Override, then the override of its
				// nodes collection, then the NodeLevelOverride for its level, then the control. A
				// level only decides if its value is explicitly set, because ShouldSerialize
				// reports that. Any value other than True counts as false.
				if ( this.HasOverride && this.overrideObj.ShouldSerializeReserveCheckBoxSpace( ) )
				{
					if ( this.overrideObj.ReserveCheckBoxSpace == Infragistics.Win.DefaultableBoolean.True )
						return true;
					else
						return false;
				}
				else
				{
					Override resolvedNodeOverride = this.GetNodesOverride( );

					if ( null != resolvedNodeOverride && resolvedNodeOverride.ShouldSerializeReserveCheckBoxSpace( ) )
					{
						if ( resolvedNodeOverride.ReserveCheckBoxSpace != Infragistics.Win.DefaultableBoolean.True )
							return false;
						else
							return true;
					}
					else if ( null != this.owningControl && 
						this.owningControl.HasNodeLevelOverride( this.level ) &&
						this.owningControl.NodeLevelOverrides[this.level].ShouldSerializeReserveCheckBoxSpace( ) )
					{
						if ( this.owningControl.NodeLevelOverrides[this.level].ReserveCheckBoxSpace == 
							Infragistics.Win.DefaultableBoolean.True )
						{
							return true;
						}
						else
						{
							return false;
						}
					}
					else if ( null != this.owningControl )
						return this.owningControl.ReserveCheckBoxSpaceResolved;
				}

				// This is reached only when the node has no owning control and no override has set
				// the value.
				return false;
			}
		}

		#endregion

        #region ReserveImageSpaceResolved

        /// <summary>
        /// This flag is resolved from Override.ReserveImageSpace property, this.Level's NodeLevelOverride.ReserveImageSpace property, or UltraTree.ReserveImageSpace property in that order of precendence.
        /// </summary>
        /// <remarks>
        /// <para class="body">If this flag is true, then space is reserved on the left for the image.</para>
        /// </remarks>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [LocalizedDescription("LD_UltraTreeNode_P_ReserveImageSpaceResolved")]
        [LocalizedCategory("LC_Data")]
        public bool ReserveImageSpaceResolved
        {
            get
            {
                // Precedence is the same as for ReserveCheckBoxSpaceResolved: node Override, nodes
                // collection override, level override, then control. Only explicitly set values
                // decide, and the result is false when there is no control.
                if (this.HasOverride && this.overrideObj.ShouldSerializeReserveImageSpace())
                {
                    if (this.overrideObj.ReserveImageSpace == Infragistics.Win.DefaultableBoolean.True)
                        return true;
                    else
                        return false;
                }
                else
                {
                    Override resolvedNodeOverride = this.GetNodesOverride();

                    if (null != resolvedNodeOverride && resolvedNodeOverride.ShouldSerializeReserveImageSpace())
                    {
                        if (resolvedNodeOverride.ReserveImageSpace != Infragistics.Win.DefaultableBoolean.True)
                            return false;
                        else
                            return true;
                    }
                    else if (null != this.owningControl &&
                        this.owningControl.HasNodeLevelOverride(this.level) &&
                        this.owningControl.NodeLevelOverrides[this.level].ShouldSerializeReserveImageSpace())
                    {
                        if (this.owningControl.NodeLevelOverrides[this.level].ReserveImageSpace ==
                            Infragistics.Win.DefaultableBoolean.True)
                        {
                            return true;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    else if (null != this.owningControl)
                        return this.owningControl.ReserveImageSpaceResolved;
                }

                return false;
            }
        }

        #endregion
        
		#endregion // CheckBoxSpace

		#region Public Members

		#region FullPath

		/// <summary>
		/// Path to this node from the root node, such as "Music\CDs\1980s\MadeInJapan".
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[ LocalizedDescription("LD_UltraTreeNode_P_FullPath") ]
		[ LocalizedCategory("LC_Data") ]
		public string FullPath
		{
			get
			{
				return this.GetFullPathName( );
			}
		}
		#endregion // FullPath

		#region Handle

		/// <summary>
		/// Reference to internal handle that associates this node with it's counterpart in a <see cref="UltraTree"/>.
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[ LocalizedDescription("LD_UltraTreeNode_P_Handle") ]
		[ LocalizedCategory("LC_Data") ]
		public IntPtr Handle
		{
			get
			{
				// check to see if this node has been assigned a handle
				if ( this.handle == (IntPtr)0 && this.owningControl != null )
					this.handle = (IntPtr)owningControl.NextHandle; // if not get the next available key

				return this.handle;
			}
		}
		#endregion //Handle

		#region IsEditing
		/// <summary>
		/// Returns a boolean value indicating whether this node is currently in EditMode in the <see cref="UltraTree"/>.
		/// </summary>
		/// <remarks>
		/// <para class="body">This readonly property returns a boolean value indicating whether this node is currently in EditMode in the UltraTree. This property returns true when the node is being edited, and false when the user is not editing the node.</para>
		/// </remarks>
		/// <seealso cref="UltraTree.ActivationAllowEdit"/>
		/// <seealso cref="UltraTree.ExitEditMode"/>
		[ LocalizedDescription("LD_UltraTreeNode_P_IsEditing") ]
		[ LocalizedCategory("LC_Data") ]
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public bool IsEditing
		{
			get
			{
				return this.editing;
			}
		}
		#endregion // IsEditing

		#region Expanded
		
		/// <summary>
		/// Indicates whether or not this node's child nodes are displayed.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool Expanded
		{
			get
			{
				return this.expanded;
			}
			set
			{
				// internalExpand runs only on an actual change, so setting the current value
				// raises nothing.
				if (value != this.expanded)
				{
					this.internalExpand(value);		
				}
			}
		}
		#endregion // Expanded

		#region IsHotTracking

		/// <summary>
		/// Indicates whether or not the specified node is currently being Hot Tracked (as per the <see cref="UltraTree.HotTracking"/> property). The returned value is always false if hot tracking is disabled on the UltraTree control or if the node is not hot.
		/// </summary>
		[Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[ LocalizedDescription("LD_UltraTreeNode_P_IsHotTracking") ]
		[ LocalizedCategory("LC_Data") ]
		public bool IsHotTracking
		{
			get
			{
				// A node under the mouse does not count as hot-tracked while a drag is in
				// progress.
				if ( null != this.owningControl && 
					this.owningControl.HotTrackingNode == this &&
					! this.owningControl.dragInProgress )
				{
					return true;
				}

				return false;
			}
		}
		#endregion IsHotTracking

		#region Visible
		/// <summary>
		/// Indicates whether or not the UltraTreeNode is displayed.
		/// </summary>
		/// <remarks>
		/// <para class="body">When a node's Visible property is set to true it will be drawn, when it is set to false it won't.</para>
		/// </remarks>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_UltraTreeNode_P_Visible")]
		public virtual bool Visible
		{
			get
			{
				return visible;
			}
			set
			{
				if (value != this.visible)
				{
					visible = value;

					// The top node's visible index must be captured before the visible-nodes list
					// is marked dirty. After that it describes the new layout, and VerifyTopNode
					// needs the old position.
					int topNodeVisibleIndex = -1;
					
					// Outside a live control, or in the node property editor, only the field and
					// the property-change notification are updated.
					if ( this.owningControl != null && ! this.owningControl.IsOnNodePropertyEditor )
					{
						if ( null != this.owningControl.TopNode )
							topNodeVisibleIndex = this.owningControl.TopNode.VisibleIndex;

						// mark the control's visible nodes as dirty
						this.owningControl.VisibleNodesManager.IsDirty = true;
						// Reading the count after marking the list dirty forces the visible-nodes
						// list to rebuild before the neighbours are looked up.
						int numVisibleNodes = this.owningControl.VisibleNodesArray.Count;

						// if we are making this node invisible and it is the active node, then we need to move
						// the active node selection
						if ( owningControl.ActiveNode == this )
						{
							// An active node that becomes hidden hands activation to the next
							// visible node, or to the previous one if none follows. If neither
							// exists, the active node becomes null.
							UltraTreeNode nextNode = this.NextVisibleNode;
							if ( nextNode == null )
								nextNode = this.PrevVisibleNode;

							owningControl.SetActiveNode( nextNode );
						}

						this.owningControl.VerifyTopNode( topNodeVisibleIndex );
					}
					
					this.NotifyPropChange( PropertyIds.Visible );
				}
			}
		}

		/// <summary>
		/// Returns true if the Visible property should be serialized.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public virtual bool ShouldSerializeVisible( )
		{
			// We don't want to serialize if it is the default value of true
			//
			return ! this.visible;
		}

		/// <summary>
		/// Resets the Visible property to its default value.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetVisible( )
		{
			this.Visible = true;
		}
		#endregion  // Visible

		#region IsInView

		/// <summary>
		/// Indicates whether the node is currently visible in the <see cref="UltraTree"/> control.
		/// </summary>
		/// <remarks>
		/// 	<para class="body">This is readonly property and checks only whether the node is currently within the visible area of the UltraTree control. This does not mean that the node's row is completely visible and none of its pixels are clipped off.</para>
		/// </remarks>
		/// <seealso cref="UltraTreeNode.Bounds"/>
		[ Browsable( false), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[ LocalizedDescription("LD_UltraTreeNode_P_IsInView") ]
		[ LocalizedCategory("LC_Data") ]
		public bool IsInView
		{
			get
			{
				// A control that has never painted has no valid bounds, so nothing counts as in
				// view yet.
				if ( this.owningControl == null )
					return false;

				if ( this.owningControl == null || ! this.owningControl.HasPainted )
					return false;

				// A node counts as in view only when its full height lies inside the viewable
				// area. Horizontal clipping is ignored.
				if ( this.VisibleResolved &&
					this.Bounds.Top >= this.owningControl.ViewableArea.Top &&
					this.Bounds.Bottom <= this.owningControl.ViewableArea.Bottom )
					// node within viewable size
					return true;

				return false;
			}
		}
		#endregion IsInView

		#region InitializeFrom
		/// <summary>
		/// Initializes this node from the values of another node.
		/// </summary>
		/// <param name="source">The node containing the instance values.</param>
		protected internal virtual void InitializeFrom( UltraTreeNode source )
		{
			// The size is copied along with everything else. It is recalculated on the next
			// MetricsVersion mismatch.
			this.size = source.Size;
			this.CheckedState = source.CheckedState;
			this.Enabled = source.Enabled;
			this.Key = source.Key;
			this.Tag = source.Tag;
			this.DataKey = source.DataKey;
			this.Text = source.Text;

			if ( source.LeftImages.Count > 0 )
				this.LeftImages.CloneFrom( source.LeftImages );

			this.LeftImagesAlignment = source.LeftImagesAlignment;

			if ( source.RightImages.Count > 0 )
				this.RightImages.CloneFrom( source.RightImages );
			this.RightImagesAlignment = source.RightImagesAlignment;

			this.level = source.Level;

			if ( source.HasOverride )
				this.Override.CloneFrom( source.Override );

			// The field is assigned directly so that the Visible setter's side effects do not run
			// while copying: no active-node move, no top-node check and no notification.
			this.visible = source.Visible;

			// go through all the child nodes
			if ( source.HasNodes )
				this.Nodes.CloneFrom( source.Nodes );                        
		}
		#endregion // InitializeFrom
        
		#region NextVisibleNode
		/// <summary>
		/// Gets a reference to the next visible node.
		/// </summary>
		[Browsable(false)]
		[ LocalizedCategory("LC_Data") ]
		[ DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[ LocalizedDescription("LD_UltraTreeNode_P_NextVisibleNode") ]
		public UltraTreeNode NextVisibleNode
		{
			get
			{
				// True means disabled nodes are returned too.
				return this.GetNextVisibleNode(true);
			}
		}
		#endregion //NextVisibleNode

		#region Parent

		internal void SetParent( UltraTreeNode node )
		{
			this.parent = node;
		}

		/// <summary>
		/// Returns the parent node of this node.
		/// </summary>
		/// <seealso cref="Nodes"/>
		[Browsable(false)]
		[ LocalizedCategory("LC_Data") ]
		[ DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[ LocalizedDescription("LD_UltraTreeNode_P_Parent") ]
		public UltraTreeNode Parent
		{
			get
			{
				return this.parent;
			}
		}

		/// <summary>
		/// Returns the parent nodes collection for this node. This could be Nodes 
		/// collection of the parent node if this node has a parent or the root 
		/// level nodes collection.
		/// </summary>
		[LocalizedDescription( "LD_UltraTreeNode_P_ParentNodesCollection" )]
		[LocalizedCategory( "LC_Data" )]
		[Browsable( false )]
		public Infragistics.Win.UltraWinTree.TreeNodesCollection ParentNodesCollection
		{
			get
			{
				// For a root-level node this is the control's Nodes collection. A detached node
				// with no parent and no control gets null.
				if ( null != this.parent )
					return this.parent.Nodes;
				else if ( null != this.owningControl )
					return this.owningControl.Nodes;
				else
					return null;
			}
		}
		#endregion // Parent

		#region PrevVisibleNode
		/// <summary>
		/// Gets a reference to the previous visible node.
		/// </summary>
		[Browsable(false)]
		[ LocalizedCategory("LC_Data") ]
		[ DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[ LocalizedDescription("LD_UltraTreeNode_P_PrevVisibleNode") ]
		public UltraTreeNode PrevVisibleNode
		{
			get
			{
				return this.GetPrevVisibleNode(true);
			}
		}
		#endregion //PrevVisibleNode

		#region Override
		/// <summary>
		/// Gets or sets an object that controls the behavior of this node.
		/// </summary>
		/// <remarks>
		/// <para class="body">Properties in the node's Override take precedence over the NodeLevelOverrides, which take precedence over the control's own properties.</para>
		/// </remarks>
		/// <seealso cref="Override"/>
		/// <seealso cref="UltraTree.NodeLevelOverrides"/>
		[ DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[ LocalizedDescription("LD_UltraTreeNode_P_Override") ]
		[ LocalizedCategory("LC_Data") ]
		public Override Override
		{
			get
			{
				// always create it if we don't have an override
				if ( null == this.overrideObj ) 
				{
					this.overrideObj = new Override( this.owningControl );

					this.overrideObj.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				return this.overrideObj;
			}
			set
			{
				// see if the new value is different from the current value
				if ( value != this.overrideObj )
				{						
					// remove the prop change notifications from the existing 
					// override object (if any) since we are going to replace
					// it.
					if ( null != this.overrideObj )
					{
						this.overrideObj.SubObjectPropChanged -= new
							PropChangeEventHandler(this.SubObjectPropChangeHandler);
				
					}

					// set the new value
					this.overrideObj = value; 

					// add in the prop change notifications for the new
					// override object since we are assigning this object
					// to that property
					if ( null != this.overrideObj )
						this.overrideObj.SubObjectPropChanged += new
							PropChangeEventHandler(this.SubObjectPropChangeHandler);				

					// in most cases we will need to notify our listeners that this object
					// has changed as well.
					//
					this.NotifyPropChange( PropertyIds.Override );
				}
			}
		}

		/// <summary>
		/// Returns a value indicating if the node has unique appearance settings.
		/// </summary>
		/// <remarks>
		/// <para class="body">If the node's Override has not been created, this property will return false.</para>
		/// </remarks>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		[ LocalizedCategory("LC_Data") ]
		[ LocalizedDescription("LD_UltraTreeNode_P_HasOverride") ]
		public bool HasOverride
		{
			get
			{
				return null != this.overrideObj;
			}	
		}

		/// <summary>
		/// This method will return true if the override object contains any property values that have been set.
		/// </summary>
		protected bool ShouldSerializeOverride()
		{
			// This is true only when the override exists and has at least one property set. A
			// created but untouched override is not serialized.
			if (this.HasOverride)
				return this.overrideObj.ShouldSerialize(); 
			return false;
		}


		/// <summary>
		/// Resets the override object associated with this node.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetOverride()
		{
			// if we have an override then reset it
			if ( this.HasOverride )
				this.overrideObj.Reset();
		}
		#endregion Override
		#endregion //Public Members

		#region Implementation Members

		#region GetFullPathName
		internal string GetFullPathName( )
		{
			// The path is built from the root down, with the control's PathSeparator between names
			// and a backslash when there is no control. Example: nodes "A" > "B" > "C" give
			// "A\B\C" for C. A root node's path is just its Text.
			string s = "";
			// go up to the top most node
			UltraTreeNode curNode = this.parent;
			while ( curNode != null )
			{
				if ( this.owningControl != null )
					s = curNode.Text + this.owningControl.PathSeparator + s;
				else
					s = curNode.Text + "\\" + s;

				curNode = curNode.Parent;
			}
			s = s + this.Text;

			return s;
		}
		#endregion // GetFullPathName

        #region GetNextVisibleNode
        /// <summary>
        /// This requires an owning control and walks the control's visible-nodes list from this
        /// node's VisibleIndex onward. When disregardEnabledStatus is false, disabled nodes are
        /// skipped. It returns null at the end of the list.
        /// </summary>
        internal UltraTreeNode GetNextVisibleNode(bool disregardEnabledStatus)
		{
			int iCurIndex = this.VisibleIndex;
			int iEndIndex = this.owningControl.VisibleNodesArray.Count - 1;

			UltraTreeNode n = null;

			for( int i = iCurIndex + 1; i <= iEndIndex ; i++ )
			{
				n = (UltraTreeNode)this.owningControl.VisibleNodesArray[i];
				if ( disregardEnabledStatus || n.EnabledResolved )
					return n;
			}

			return null;
		}
		#endregion //GetNextVisibleNode

		#region GetPrevVisibleNode
		/// <summary>
		/// This mirrors GetNextVisibleNode, walking back towards index 0 and returning null when
		/// nothing earlier qualifies.
		/// </summary>
		internal UltraTreeNode GetPrevVisibleNode(bool disregardEnabledStatus)
		{
			int iCurIndex = this.VisibleIndex;
			UltraTreeNode n = this;

			for( int i = iCurIndex - 1; i >= 0 ; i-- )
			{
				n = (UltraTreeNode)this.owningControl.VisibleNodesArray[i];
				if ( disregardEnabledStatus || n.EnabledResolved )
					return n;
			}

			return null;

		}
		#endregion //GetPrevVisibleNode
		
		#region LastVisibleNode
		
		/// <summary>
		/// If this node has children and it's expanded then it returns the last
		/// visible child node. Otherwise it returns itself.
		/// </summary>
		internal UltraTreeNode LastVisibleNode
		{
			get
			{
				UltraTreeNode node = this;

				// A collapsed node, or one without children, is its own last visible node.
				// Otherwise the method recurses into the last visible child, so the result is the
				// deepest visible descendant shown last.
				if ( null != this.nodes && this.nodes.Count > 0 && node.Expanded )
				{
					// Start from the last child node.
					//
					for ( int i = nodes.Count - 1; i >= 0; i-- )
					{
						if ( this.nodes.GetNodeWithoutVerification(i).VisibleResolved )
						{
							node = this.nodes.GetNodeWithoutVerification(i);
							node = node.LastVisibleNode;
							break;
						}
					}
				}

				return node;
			}
		}
		#endregion // LastVisibleNode

		#region ResolveAppearance

		/// <summary>
		/// Reveals the appearance associated with the UltraTreeNode. This method will also reveal the correct appearance based on the node's "state" - hottracked, active, selected ...
		/// </summary>
		/// <param name="appData">The AppearanceData structure which should be resolved</param>
		/// <param name="requestedProps">The flags indicating which settings have resolved or have yet to investigate</param>
		public void ResolveAppearance( ref AppearanceData appData, ref AppearancePropFlags requestedProps ) 
		{
			// The public overload derives all four states from the node. This includes the
			// selected state from ShouldDrawSelected.
			bool isHotTracking = this.IsHotTracking;
			bool isActive = this.IsActive;
			bool isExpanded = this.Expanded;
			
			bool isSelected = this.ShouldDrawSelected;

			this.ResolveAppearance( ref appData, ref requestedProps, isHotTracking, isActive, isSelected, isExpanded );
		}

		internal void ResolveAppearance( ref AppearanceData appData, ref AppearancePropFlags requestedProps,
			bool isHotTracking, bool isActive, bool isSelected, bool isExpanded )
		{
			UltraTreeRole tvRole =  ( null != this.owningControl ) ? this.owningControl.ComponentRole as UltraTreeRole : null;
			// With no styling role, the control's settings alone are used.
			ResolutionOrderInfo orderInfo = (null != tvRole) ? tvRole.GetResolutionOrderInfo() : new ResolutionOrderInfo( ResolutionOrder.ControlOnly );
			UIRole treeNodeRole = ( null != tvRole ) ? tvRole.GetRole( UltraTreeRoleInfo.ToInteger( UltraTreeApplicationStylingRole.TreeNode ) ) : null;

			RoleState normalState	 = RoleState.Normal;

			// States are resolved in this order: hot-tracked, active, selected, expanded, then
			// normal. Each step fills only properties still in requestedProps, so an earlier state
			// wins over a later one. Within each state, style before, control settings and style
			// after follow the order set by the role's resolution order.
			if ( isHotTracking )
			{
				normalState = RoleState.HotTracked;

				if ( orderInfo.UseStyleBefore )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
				if ( orderInfo.UseControlInfo )
					this.ResolveHotTrackingNodeAppearance( ref appData, ref requestedProps );
				if ( orderInfo.UseStyleAfter )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);	
			}

			if ( isActive )
			{
				normalState = RoleState.Active;

				if ( orderInfo.UseStyleBefore )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
				if ( orderInfo.UseControlInfo )
					this.ResolveActiveNodeAppearance( ref appData, ref requestedProps );
				if ( orderInfo.UseStyleAfter )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
			}

			if ( isSelected )
			{
				normalState = RoleState.Selected;

				if ( orderInfo.UseStyleBefore )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
				if ( orderInfo.UseControlInfo )
					this.ResolveSelectedNodeAppearance( ref appData, ref requestedProps );
				if ( orderInfo.UseStyleAfter )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
			}

			if ( isExpanded )
			{
				normalState = RoleState.Expanded;

				if ( orderInfo.UseStyleBefore )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
				if ( orderInfo.UseControlInfo )
					this.ResolveExpandedNodeAppearance( ref appData, ref requestedProps );
				if ( orderInfo.UseStyleAfter )
					ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
			}

			// by default we want to also, bring in the normal/regular
			// appearance of the node
			//
			normalState = RoleState.Normal;

			if ( orderInfo.UseStyleBefore )
				ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);
			if ( orderInfo.UseControlInfo )
				this.ResolveStatelessNodeAppearance( ref appData, ref requestedProps );
			if ( orderInfo.UseStyleAfter )
				ApplicationStylingUtilities.ResolveAppearance( treeNodeRole, normalState, ref appData, ref requestedProps);	

			// make sure that we resolve a background gradient
            // style if we don't have one
			//
			AppearancePropFlags propertyId = AppearancePropFlags.BackGradientStyle;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				appData.BackGradientStyle = GradientStyle.None;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}

			// make sure that we resolve a background color
			//

			propertyId = AppearancePropFlags.BackColor;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				// Back color defaults to Transparent before the client-area appearance is
				// consulted. The client area therefore never supplies a node's back color.
				appData.BackColor = Color.Transparent;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}

			// The client-area appearance fills the remaining properties before the fixed defaults
			// below. Its fore color and alignments take precedence over those defaults.
			if ( null != this.owningControl )
				this.owningControl.ResolveClientAreaAppearance( ref appData, ref requestedProps, false );
			
			// Fore color
			propertyId = AppearancePropFlags.ForeColor;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				appData.ForeColor = SystemColors.ControlText;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}

			// BorderColor3DBase
			propertyId = AppearancePropFlags.BorderColor3DBase;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				appData.BorderColor3DBase = SystemColors.Control;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}

			// TextHAlign
			propertyId = AppearancePropFlags.TextHAlign;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				appData.TextHAlign= HAlign.Left;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}

			// TextVAlign
			//
			propertyId = AppearancePropFlags.TextVAlign;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				appData.TextVAlign = VAlign.Middle;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}

			// ImageHAlign
			//
			propertyId = AppearancePropFlags.ImageHAlign;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				appData.ImageHAlign= HAlign.Left;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}

			// ImageVAlign
			//
			propertyId = AppearancePropFlags.ImageVAlign;
			if ( ( requestedProps & propertyId ) == propertyId &&
				!appData.HasPropertyBeenSet( propertyId ) )
			{
				appData.ImageVAlign = VAlign.Middle;
						
				// remove this from the requested props list since
				// we could not find it anywhere else and are 
				// defaulting it
				//
				requestedProps &= ~propertyId; 
			}
		}

		#endregion // ResolveAppearance	

		#region ResolveStatelessNodeAppearance
	
		internal void ResolveStatelessNodeAppearance( ref AppearanceData appData, ref AppearancePropFlags requestedProps )
		{
			// Precedence runs as follows: the node's own Override, then the override of the nodes
			// collection it belongs to, then the NodeLevelOverride for its level, then the
			// control's Override. The first source to set a property keeps it.
			Override nodeOverride = this.GetNodesOverride( );
			
			// Get the property from the node's override
			//
			if ( this.HasOverride && this.Override.HasNodeAppearance )
				this.Override.NodeAppearance.MergeData( ref appData, ref requestedProps );

			// Get the property from the override of the nodes collection
			if ( null != nodeOverride && nodeOverride.HasNodeAppearance )
				nodeOverride.NodeAppearance.MergeData(ref appData, ref requestedProps);

			// Get the property from the nodeOverride for the node's level
			//
			if ( null != this.owningControl && 
				this.owningControl.HasNodeLevelOverride( this.level ) && 
				this.owningControl.NodeLevelOverrides[ this.level ].HasNodeAppearance )
				this.owningControl.NodeLevelOverrides[ this.level ].NodeAppearance.MergeData(ref appData, ref requestedProps);
			
			// Get the property from the Override for the UltraTree object.
			//
			if ( null != this.owningControl && this.owningControl.HasOverride && 
				this.owningControl.Override.HasNodeAppearance )
				this.owningControl.Override.NodeAppearance.MergeData(ref appData, ref requestedProps);
		}

		#endregion // ResolveStatelessNodeAppearance
	
		#endregion Implementation Members
	}
		#endregion UltraTreeNode Class
}
