#region Using directives
using System;

using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;



#endregion
namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Settings that control features like selection, the icon size, the height of a row, etc.
	/// </summary>
	[ System.ComponentModel.TypeConverter( typeof(Override.OverrideTypeConverter) ) ]
	[Serializable()]
	public class Override : Infragistics.Shared.SubObjectBase, ISerializable, IDeserializationCallback
	{
		/// <summary>
		/// The appearance array is sized from this value, so a new appearance index must be added
		/// after LabelEdit and this constant moved to it; AppearancePropIds must grow in the same
		/// order.
		/// </summary>
		private const int LastOverrideAppearanceIndex = (int)Override.OverrideAppearanceIndex.LabelEdit;

		private AppearanceHolder[] appearanceHolders;

		// The UltraTree control that this object belongs to
		//
		private UltraTree treeControl = null;

		private UIElementBorderStyle borderStyleNode = UIElementBorderStyle.Default;
		private int itemHeight				 = -1;
		private DefaultableBoolean labelEdit						     = DefaultableBoolean.Default;
		private DefaultableBoolean reserveCheckBoxSpace					     = DefaultableBoolean.Default;		
		private DefaultableBoolean reserveImageSpace					     = DefaultableBoolean.Default;
		private SortType sort								 = SortType.Default;
		private NodeStyle nodeStyle = NodeStyle.Default;
		private System.Drawing.Size imageSize				 = new Size(-1, -1);
		private SelectType selectType						 = SelectType.Default;
		private SelectionStrategyBase selectionStrategy		 = null;
				
		private System.Collections.IComparer sortComparer	 = null; 

		private ShowExpansionIndicator showExpansionIndicator = Infragistics.Win.UltraWinTree.ShowExpansionIndicator.Default;
		private DefaultableBoolean hotTracking                   = DefaultableBoolean.Default;
		private NodeDoubleClickAction nodeDoubleClickAction   = NodeDoubleClickAction.Default;		
		private DefaultableBoolean allowDelete                   = DefaultableBoolean.Default;
		private DefaultableBoolean allowCut					     = DefaultableBoolean.Default;
		private DefaultableBoolean allowCopy					     = DefaultableBoolean.Default;
		private DefaultableBoolean allowPaste					     = DefaultableBoolean.Default;
		private AllowAutoDragExpand allowAutoDragExpand	         = AllowAutoDragExpand.Default;
		private Infragistics.Win.UltraWinTree.TipStyleNode tipStyleNode = TipStyleNode.Default;
		private DefaultableBoolean drawImageBackground			         = DefaultableBoolean.Default;

		//----------------Embeddable Editor Support ---------------------------
		private	int nodeSpacingBefore		= -1;
		private	int nodeSpacingAfter		= -1;
		private Infragistics.Win.EmbeddableEditorBase editor = null;
		private System.Windows.Forms.Control editorControl = null;
		private string editorControlName = null;
		private int maxLabelWidth		    = -1;
		private int maxLabelHeight			= -1;
		private DefaultableBoolean multiline = DefaultableBoolean.Default;
		private DefaultableBoolean useEditor = DefaultableBoolean.Default;
		private ShowEditorButtons showEditorButtons = ShowEditorButtons.Default;

		private UltraTreeColumnSet columnSet = null;
		private int columnSetIndex = -1;
		private DefaultableBoolean showColumns = DefaultableBoolean.Default;
		private CellClickAction cellClickAction = CellClickAction.Default;
      
		/// <summary>
		/// Defines the Target of the Property change notification 
		/// associated with each IAppearance.
		/// </summary>
		private static readonly PropertyIds[] AppearancePropIds = 
		{
			PropertyIds.ActiveNodeAppearance,
			PropertyIds.ExpandedNodeAppearance,
			PropertyIds.HotTrackingNodeAppearance,
			PropertyIds.NodeAppearance,
			PropertyIds.SelectedNodeAppearance,
			PropertyIds.LabelEditAppearance
		};

		/// <summary>
		/// Indexes of the appearances held by the Override.
		/// </summary>
		internal enum OverrideAppearanceIndex : int
		{
			ActiveNode = 0,
			ExpandedNode = 1,
			HotTrackingNode = 2,
			Node = 3,
			SelectedNode = 4,
			LabelEdit = 5,
		}

		/// <summary>
		/// Type converter for the Override object.
		/// </summary>
		public sealed class OverrideTypeConverter : System.ComponentModel.ExpandableObjectConverter 
		{
			/// <summary>
			/// Overridden. Returns whether this converter can convert the object to the specified type.
			/// </summary>
			/// <param name="context">A formatter context. This object can be used to get additional information about the environment from which this converter is being invoked. This may be null, so you should always check. Also, properties on the context object may also return null.</param>
			/// <param name="destinationType">The System.Type to which to convert this converter.</param>
			/// <returns>true if this System.ComponentModel.TypeConverter can perform the conversion; otherwise, false.</returns>
			public override bool CanConvertTo(ITypeDescriptorContext context, System.Type destinationType)
			{
				// Lets the designer write this object as a call to the parameterless constructor.
				if (destinationType == typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor))
					return true;

				return base.CanConvertTo(context, destinationType);
			}

			/// <summary>
			/// Overridden.  Converts the given value object to the specified type, using the specified context and culture information.
			/// </summary>
			/// <param name="context">A formatter context. This object can be used to get additional information about the environment where this converter is being invoked. This may be null, so you should always check. Also, properties on the context object may also return null.</param>
			/// <param name="culture">A CultureInfo. If null is passed, the current culture is assumed.</param>
			/// <param name="value">The System.Object to convert.</param>
			/// <param name="destinationType">The System.Type to convert the value parameter to.</param>
			/// <returns> An <see cref="Infragistics.Win.UltraWinTree.Override"/> object that represents the converted value.</returns>
			public override object ConvertTo(System.ComponentModel.ITypeDescriptorContext context,System.Globalization.CultureInfo culture, object value,System.Type destinationType)
			{
				if (null==destinationType) 
				{
					throw new System.ArgumentNullException(Shared.SR.GetString("LE_ArgumentNullException_12"));
				}

				// Only Override values get an InstanceDescriptor; any other value falls to the
				// base converter.
				if (destinationType== typeof(System.ComponentModel.Design.Serialization.InstanceDescriptor) && value is Infragistics.Win.UltraWinTree.Override)
				{
					System.Reflection.ConstructorInfo cottmm = value.GetType().GetConstructor( new Type[] {} );
				    
					if ( cottmm != null )
					{
						// The final false marks the description as incomplete, so the designer
						// goes on to write the individual properties after the constructor call.
						return new System.ComponentModel.Design.Serialization.InstanceDescriptor(cottmm, new object[] {}, false);
					}
				}

				return base.ConvertTo(context, culture, value, destinationType);
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Override"/> class.
		/// </summary>
		public Override()
		{
			// The array of holders is created lazily, so resetting here only sets the plain fields
			// to their defaults.
			this.Reset();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Override"/> class.
		/// </summary>
		/// <param name="treeControl">The control that the instance will be associated with.</param>
		public Override( UltraTree treeControl )
		{
			// The control must be set before Reset so that anything Reset touches can already see
			// its owner.
			this.treeControl = treeControl;
			this.Reset();
		}

		#region ISerializable Implementation

		/// <summary>
		/// Returns the data necessary to serialize the object.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		[SecurityPermission( SecurityAction.LinkDemand, SerializationFormatter = true)]
		void System.Runtime.Serialization.ISerializable.GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			// Each property is written only when its ShouldSerialize method says it differs from
			// the default, so the deserializing constructor must reset every field first.
			if (this.ShouldSerializeBorderStyleNode( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "BorderStyleNode", this.BorderStyleNode);

			if (this.ShouldSerializeImageSize( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ImageSize", this.ImageSize);

			if (this.ShouldSerializeItemHeight( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ItemHeight", this.itemHeight);

			if (this.ShouldSerializeLabelEdit( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "LabelEdit", this.LabelEdit);

			if (this.ShouldSerializeNodeStyle( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NodeStyle", this.NodeStyle);

			if (this.ShouldSerializeReserveCheckBoxSpace( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ReserveCheckBoxSpace", this.ReserveCheckBoxSpace);

			if (this.ShouldSerializeReserveImageSpace( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ReserveImageSpace", this.ReserveImageSpace);

			if (this.ShouldSerializeSelectionType( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SelectionType", this.SelectionType);

			if (this.ShouldSerializeSort( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Sort", this.Sort);

			// The tag is written through the base class and read back under TagSerializationName.
			this.SerializeTag(info);

			if (this.ShouldSerializeHotTracking( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "HotTracking", this.HotTracking);

			if (this.ShouldSerializeAllowDelete( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowDelete", this.AllowDelete);

			    if ( this.ShouldSerializeAllowCopy() )
					Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowCopy", allowCopy);

				if (this.ShouldSerializeAllowCut( ) )
					Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowCut", allowCut);

				if (this.ShouldSerializeAllowPaste( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowPaste", allowPaste);
			

			// Appearance holders are stored under their index as the entry name; the constructor
			// tells them apart from other entries by their AppearanceHolder type.
			if (this.appearanceHolders != null)
			{
				for (int i = 0; i < appearanceHolders.Length; i++)
				{
					if (appearanceHolders[i] != null && appearanceHolders[i].ShouldSerialize())
						Infragistics.Shared.Serialization.Utils.SerializeProperty(info, i.ToString(), appearanceHolders[i]);
				}
			}

			if (this.ShouldSerializeAllowAutoDragExpand( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowAutoDragExpand", this.AllowAutoDragExpand);

			if (this.ShouldSerializeDrawImageBackground( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "DrawImageBackground", this.DrawImageBackground);

			if (this.ShouldSerializeNodeDoubleClickAction( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NodeDoubleClickAction", this.NodeDoubleClickAction);

			if (this.ShouldSerializeShowExpansionIndicator( ) )
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowExpansionIndicator", this.ShowExpansionIndicator);

			if (this.ShouldSerializeTipStyleNode())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "TipStyleNode", this.TipStyleNode);

			// When the control is resolved its name is stored; otherwise a name still waiting to
			// be resolved is kept so it survives another save.
			if (this.ShouldSerializeEditorControl())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "EditorControlName", this.EditorControl.Name);
			else if (null != this.editorControlName && this.editorControlName.Length > 0)
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "EditorControlName", this.editorControlName);

			if (this.ShouldSerializeNodeSpacingBefore())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NodeSpacingBefore", this.nodeSpacingBefore);

			if (this.ShouldSerializeNodeSpacingAfter())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "NodeSpacingAfter", this.nodeSpacingAfter);

			if (this.ShouldSerializeMaxLabelWidth())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaxLabelWidth", this.maxLabelWidth);

			if (this.ShouldSerializeMaxLabelHeight())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "MaxLabelHeight", this.maxLabelHeight);

			if (this.ShouldSerializeMultiline())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Multiline", this.multiline);

			if (this.ShouldSerializeShowEditorButtons())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowEditorButtons", this.showEditorButtons);

			if (this.ShouldSerializeUseEditor())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "UseEditor", this.useEditor);
			
			if (this.ShouldSerializeColumnSet())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ColumnSet", this.columnSet);

			if (this.ShouldSerializeShowColumns())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ShowColumns", this.showColumns);

			if (this.ShouldSerializeCellClickAction())
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "CellClickAction", this.cellClickAction);

			// Derived types add their own values after all of this class's entries.
			this.GetObjectData(info, context);
		}

		/// <summary>
		/// Initializes a new instance of Override from serialized data.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		protected Override(SerializationInfo info, StreamingContext context) 
		{
			
			#region Init Vars
				
				
				// Reset below calls ResetImageSize, which also assigns (-1, -1); this line only
				// sets the same value first.
				imageSize = new Size( -1, -1 );

				// Every field starts at its default so that entries absent from the stream keep
				// the default value, since only non-default values are written.
				this.Reset();				
			
			#endregion Init Vars

			// Loop through the name-value pairs in the SerializationInfo.
			System.Runtime.Serialization.SerializationInfoEnumerator enumerator = info.GetEnumerator();
			// Entries arrive in any order and unknown names fall through the switch untouched, so
			// data with extra properties still loads.
			while ( enumerator.MoveNext() )
			{
				// Cast the current name-value pair to an Entry type.
				System.Runtime.Serialization.SerializationEntry entry = enumerator.Current;
				if ( entry.ObjectType == typeof( Infragistics.Win.AppearanceHolder ) )
				{
					// Appearance entries are written under their array index as the name ("0" to
					// "5"), so the name is parsed back to an index; a name that is not a number
					// makes int.Parse throw.
					int propId = int.Parse(entry.Name);
					AppearanceHolder val = (AppearanceHolder)Utils.DeserializeProperty( entry, typeof( AppearanceHolder ), null );
					// Indexes outside the array are dropped rather than stored, so data with more
					// appearances than this class knows loads without failing.
					if (val != null && propId >= 0 && propId < this.AppearanceHolders.Length)
						this.AppearanceHolders[propId] = val;
				}
				else
				{
					switch (entry.Name)
					{
						case "BorderStyleNode":
							this.borderStyleNode = (UIElementBorderStyle)Utils.DeserializeProperty( entry, typeof( UIElementBorderStyle ), this.borderStyleNode );
							break;

						case "EditorControlName":
							this.editorControlName = (string)Utils.DeserializeProperty( entry, typeof( string ), this.editorControlName );
							break;

						case "ShowEditorButtons":
							this.showEditorButtons = (ShowEditorButtons)Utils.DeserializeProperty( entry, typeof( ShowEditorButtons ), this.showEditorButtons );
							break;

						case "UseEditor":
							this.useEditor = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.useEditor );
							break;

						case "ImageSize":
							this.imageSize = (System.Drawing.Size)Utils.DeserializeProperty( entry, typeof( System.Drawing.Size ), this.imageSize );
							break;

						case "ItemHeight":
							this.itemHeight = (int)Utils.DeserializeProperty( entry, typeof( int ), this.itemHeight );
							break;

						case "LabelEdit":
							this.labelEdit = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.labelEdit );
							break;

						case "MaxLabelWidth":
							this.maxLabelWidth = (int)Utils.DeserializeProperty( entry, typeof( int ), this.maxLabelWidth );
							break;

						case "MaxLabelHeight":
							this.maxLabelHeight = (int)Utils.DeserializeProperty( entry, typeof( int ), this.maxLabelHeight );
							break;

						case "Multiline":
							this.multiline = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.multiline );
							break;

						case "NodeSpacingBefore":
							this.nodeSpacingBefore = (int)Utils.DeserializeProperty( entry, typeof( int ), this.nodeSpacingBefore );
							break;

						case "NodeSpacingAfter":
							this.nodeSpacingAfter = (int)Utils.DeserializeProperty( entry, typeof( int ), this.nodeSpacingAfter );
							break;
				
						case "NodeStyle":
							this.nodeStyle = (NodeStyle)Utils.DeserializeProperty( entry, typeof( NodeStyle ), this.nodeStyle );
							break;
				
						case "ReserveCheckBoxSpace":
							this.reserveCheckBoxSpace = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.reserveCheckBoxSpace );
							break;

						case "ReserveImageSpace":
							this.reserveImageSpace = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.reserveImageSpace );
							break;

						case "SelectionType":
							this.selectType = (SelectType)Utils.DeserializeProperty( entry, typeof( SelectType ), this.selectType );
							break;
				
						case "Sort":
							this.sort = (SortType)Utils.DeserializeProperty( entry, typeof( SortType ), this.sort );
							break;

						case TagSerializationName:
							this.DeserializeTag( entry );
							break;

						case "HotTracking":
							this.hotTracking = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.hotTracking );
							break;

						case "AllowDelete":
							this.allowDelete = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.allowDelete );
							break;

						case "AllowCopy":
							this.allowCopy = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.allowCopy );
							break;

						case "AllowCut":
							this.allowCut = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.allowCut );
							break;

						case "AllowPaste":
							this.allowPaste = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.allowPaste );
							break;
						
						case "AllowAutoDragExpand":
							this.allowAutoDragExpand = (AllowAutoDragExpand)Utils.DeserializeProperty( entry, typeof( AllowAutoDragExpand ), this.allowAutoDragExpand );
							break;

						case "DrawImageBackground":
							this.drawImageBackground = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.drawImageBackground );
							break;
						
						case "NodeDoubleClickAction":
							this.nodeDoubleClickAction = (NodeDoubleClickAction)Utils.DeserializeProperty( entry, typeof( NodeDoubleClickAction ), this.nodeDoubleClickAction );
							break;

						case "ShowExpansionIndicator":
							this.showExpansionIndicator = (ShowExpansionIndicator)Utils.DeserializeProperty( entry, typeof( ShowExpansionIndicator ), this.showExpansionIndicator );
							break;

						case "TipStyleNode":
							this.tipStyleNode = (TipStyleNode)Utils.DeserializeProperty( entry, typeof( TipStyleNode ), this.tipStyleNode );
							break;

						// Only the column set object is restored here; its change handler and
						// control are attached later in OnDeserialization.
						case "ColumnSet":
							this.columnSet = (UltraTreeColumnSet)Utils.DeserializeProperty( entry, typeof( UltraTreeColumnSet ), this.columnSet );
							break;

						case "ShowColumns":
							this.showColumns = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.showColumns );
							break;

						case "CellClickAction":
							this.cellClickAction = (CellClickAction)Utils.DeserializeProperty( entry, typeof( CellClickAction ), this.cellClickAction );
							break;
					}
				}
			}
		}					
			
		#endregion ISerializable Implementation		

		#region Serialization Helper Methods

		#region BorderStyleNode

		/// <summary>
		/// Indicates the border line style for nodes.
		/// </summary>
		[LocalizedDescription("LD_Override_P_BorderStyleNode")]
		[LocalizedCategory("LC_Appearance")]
		public UIElementBorderStyle BorderStyleNode 
		{
			get 
			{ 
				return this.borderStyleNode;
			}
			set
			{
				if ( value != this.borderStyleNode )
				{
					if ( !Enum.IsDefined( typeof(UIElementBorderStyle), value ) )
						throw new ArgumentException(Shared.SR.GetString("LE_ArgumentException_9"));

					this.borderStyleNode = value;
										
					this.NotifyPropChange( PropertyIds.BorderStyleNode );					
				}
			}
		}
	
		/// <summary>
		/// Indicates whether the <see cref="BorderStyleNode"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="BorderStyleNode"/> property should be persisted.</returns>
		public bool ShouldSerializeBorderStyleNode() 
		{
			return this.borderStyleNode != UIElementBorderStyle.Default;
		}

		/// <summary>
		///	Restores the <see cref="BorderStyleNode"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeBorderStyleNode"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetBorderStyleNode()
		{
			this.BorderStyleNode = UIElementBorderStyle.Default;
		}

		#endregion BorderStyleNode

		#region ItemHeight

		/// <summary>
		/// Specifies the height of each item.
		/// </summary>
		[LocalizedDescription("LD_Override_P_ItemHeight")]
		[LocalizedCategory("LC_Appearance")]
		public int ItemHeight 
		{
			get 
			{ 
				return this.itemHeight;
			}
			set
			{
				if (value != this.itemHeight)
				{
					this.itemHeight = value;
										
					this.NotifyPropChange( PropertyIds.ItemHeight );					
				}
			}
		}

		#endregion ItemHeight

		#region Reset, ShouldSerialize

		/// <summary>
		/// Returns a boolean value indicating whether any of the properties of the Override have changed from their default settings.
		/// </summary>
		public bool ShouldSerialize()
		{
			return ( this.ShouldSerializeActiveNodeAppearance()  ||
					 this.ShouldSerializeAllowAutoDragExpand()   ||
					 this.ShouldSerializeAllowDelete()           ||
					 this.ShouldSerializeAllowCopy()             ||
					 this.ShouldSerializeAllowCut()              ||
					 this.ShouldSerializeAllowPaste()            ||
					 this.ShouldSerializeBorderStyleNode() ||
					 this.ShouldSerializeEditorControl() 	 ||
					 this.ShouldSerializeExpandedNodeAppearance() ||
					 this.ShouldSerializeHotTracking() ||
					 this.ShouldSerializeHotTrackingNodeAppearance() ||
					 this.ShouldSerializeImageSize() ||
					 this.ShouldSerializeItemHeight() ||
					 this.ShouldSerializeLabelEdit() ||
					 this.ShouldSerializeLabelEditAppearance() ||
					 this.ShouldSerializeDrawImageBackground() ||
					 this.ShouldSerializeNodeAppearance() ||
					 this.ShouldSerializeNodeDoubleClickAction() ||
					 this.ShouldSerializeNodeSpacingAfter() || 
					 this.ShouldSerializeNodeSpacingBefore() || 
					 this.ShouldSerializeMaxLabelWidth() || 
					 this.ShouldSerializeMaxLabelHeight() || 
					 this.ShouldSerializeMultiline() ||	
					 this.ShouldSerializeShowEditorButtons() ||	
					 this.ShouldSerializeUseEditor() ||	
					 this.ShouldSerializeNodeStyle() ||
					 this.ShouldSerializeReserveCheckBoxSpace() ||
					 this.ShouldSerializeReserveImageSpace() ||
					 this.ShouldSerializeSelectedNodeAppearance() ||
					 this.ShouldSerializeSelectionType() ||
					 this.ShouldSerializeShowExpansionIndicator() ||
					 this.ShouldSerializeSort() ||
					 this.ShouldSerializeSortComparer() ||
					 this.ShouldSerializeTag() ||
					 this.ShouldSerializeTipStyleNode() ||
					this.ShouldSerializeColumnSet() ||
					this.ShouldSerializeShowColumns() ||
					 this.ShouldSerializeCellClickAction());
		}

		/// <summary>
		/// Resets all appearance objects to their default state.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void Reset()
		{
			// Some resets go through property setters and raise change notifications while others
			// assign fields directly and stay silent.
			this.ResetItemHeight();
			this.ResetActiveNodeAppearance();
			this.ResetExpandedNodeAppearance();
			this.ResetHotTrackingNodeAppearance();
			this.ResetNodeAppearance();
			this.ResetSelectedNodeAppearance();

			// ResetAppearances and ResetAppearanceHolders both reset every holder; the first also
			// raises an Appearance change for each one.
			this.ResetAppearances();			
			this.ResetAppearanceHolders();

			this.ResetSelectionType();
			this.ResetNodeStyle();
			this.ResetBorderStyleNode();

			this.ResetImageSize();
			this.ResetLabelEdit();

			this.ResetReserveCheckBoxSpace();			
			this.ResetReserveImageSpace();

			this.ResetSortComparer();			
			this.ResetShowExpansionIndicator();			
			this.ResetHotTracking();			
			this.ResetNodeDoubleClickAction();			
			this.ResetSort();						
			this.ResetAllowAutoDragExpand();
			this.ResetTipStyleNode();

			this.ResetDrawImageBackground();
			this.ResetAllowDelete();
			ResetAllowCopy();
			ResetAllowCut();
			ResetAllowPaste();
			this.ResetEditor();
			this.ResetEditorControl();

			this.ResetNodeSpacingAfter();
			this.ResetNodeSpacingBefore();
			this.ResetMaxLabelWidth();
			this.ResetMaxLabelHeight();
			this.ResetMultiline();	
			this.ResetShowEditorButtons();
			this.ResetUseEditor();

			this.ResetColumnSet();
			this.ResetShowColumns();
			this.ResetCellClickAction();
		}

		/// <summary>
		/// Method is called when the object is being disposed.
		/// </summary>
		protected override void OnDispose()
		{
			// Each handler is detached before the holder is reset and dropped, so the disposed
			// Override gets no more change events from it.
			if (this.appearanceHolders != null)
			{
                for (int i = 0; i < appearanceHolders.Length; i++)
                {
					if (this.appearanceHolders[i] != null)
					{
						this.appearanceHolders[i].SubObjectPropChanged -= new PropChangeEventHandler(this.SubObjectPropChangeHandler);

						this.appearanceHolders[i].Reset();
						this.appearanceHolders[i] = null;
					}
				}
			}

			// The column set is only unhooked, not reset, because it may be shared through the
			// control's collection.
			if (this.columnSet != null)
			{
				this.columnSet.SubObjectPropChanged -= new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				this.columnSet = null;
			}

			base.OnDispose ();
		}

		/// <summary>
		/// Returns a string describing this Override.
		/// </summary>
		/// <returns>String.Empty</returns>
		public override string ToString( )
		{
			// An empty string keeps the property grid from showing a summary beside the expandable
			// Override node.
			return String.Empty;
		}
		#endregion Reset, ShouldSerialize
		#region Appearance property helpers

		#region ShouldSerializeAppearanceHolders

		/// <summary>
		/// Returns whether any AppearanceHolder shouldSerialize properties.
		/// </summary>
		protected bool ShouldSerializeAppearanceHolders()
		{
			if (this.appearanceHolders != null)
			{
				for (int i = 0; i < this.appearanceHolders.Length; i++)
				{
					if (this.appearanceHolders[i] != null && this.appearanceHolders[i].ShouldSerialize())
						return true;
				}
			}

			return false;
		}

		#endregion //ShouldSerializeAppearanceHolders

		#region ResetAppearanceHolders

		/// <summary>
		/// Restores the AppearanceHolders to their default state.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetAppearanceHolders()
		{
			if (this.appearanceHolders != null)
			{
				for (int i = 0; i < this.appearanceHolders.Length; i++)
				{
					if (this.appearanceHolders[i] != null)
						this.appearanceHolders[i].Reset();
				}
			}
		}
		#endregion ResetAppearanceHolders

		#region ResetAppearances

		/// <summary>
		/// Restores all Appearance properties to their default state.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetAppearances()
		{
			if (this.appearanceHolders != null)
			{
				for (int i = 0; i < this.appearanceHolders.Length; i++)
				{
					if (this.appearanceHolders[i] != null)
						this.ResetAppearance((OverrideAppearanceIndex)i);
				}
			}
		}
		#endregion ResetAppearances

		#region AppearanceHolders

		/// <summary>
		/// Returns the list of AppearanceHolders.
		/// </summary>
		/// <returns>The AppearanceHolders.</returns>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		private AppearanceHolder[] AppearanceHolders
		{
			// The array is created on first use with one slot per appearance index; the slots stay
			// null until an appearance is asked for.
			get
			{
				if (this.appearanceHolders == null)
					this.appearanceHolders = new AppearanceHolder[LastOverrideAppearanceIndex + 1];

				return this.appearanceHolders;
			}
        }
		#endregion AppearanceHolders
		#region Clone

		/// <summary>
		/// Returns a new Override that is a clone of this one. 
		/// </summary>
		/// <returns>The new Override object.</returns>
		internal Override Clone()
		{
			// MemberwiseClone copies every field by reference, including treeControl, handlers'
			// targets and the column set; only the appearance array is replaced with cloned
			// holders.
			Infragistics.Win.UltraWinTree.Override newOverride = (Infragistics.Win.UltraWinTree.Override)this.MemberwiseClone( );

			newOverride.itemHeight = this.itemHeight;
			newOverride.selectType = this.selectType;

			if (this.appearanceHolders != null)
			{
				newOverride.appearanceHolders = new AppearanceHolder[this.appearanceHolders.Length];

				for (int i = 0; i < this.appearanceHolders.Length; i++)
				{
					if (this.appearanceHolders[i] != null)
						newOverride.appearanceHolders[i] = this.appearanceHolders[i].Clone();
					else
						newOverride.appearanceHolders[i] = null;
				}
			}
        
			return newOverride;			
		}

		/// <summary>
		/// Copies attributes of another override object to this one.
		/// </summary>
		/// <param name="cloneOverride">A <see cref="Override"/>.</param>
		/// <remarks>Notes that control and collection are not cloned</remarks>
		internal void CloneFrom( Override cloneOverride )
		{
			// Setters used here raise change notifications for values that differ; the fields
			// assigned directly below change silently.
			this.AllowDelete = cloneOverride.AllowDelete;
			this.BorderStyleNode = cloneOverride.BorderStyleNode;
			this.HotTracking = cloneOverride.HotTracking;
			this.ImageSize = cloneOverride.ImageSize;
			this.ItemHeight = cloneOverride.ItemHeight;
			this.LabelEdit = cloneOverride.LabelEdit;
			this.NodeDoubleClickAction = cloneOverride.NodeDoubleClickAction;
			this.NodeStyle = cloneOverride.NodeStyle;
			this.ReserveCheckBoxSpace = cloneOverride.ReserveCheckBoxSpace;
			this.ReserveImageSpace = cloneOverride.ReserveImageSpace;
			// The strategy is copied before SelectionType; when the type differs, that setter then
			// clears it again.
			this.selectionStrategy = cloneOverride.SelectionStrategy;
			this.SelectionType = cloneOverride.SelectionType;
			this.ShowExpansionIndicator = cloneOverride.ShowExpansionIndicator;
			this.Sort = cloneOverride.Sort;
			this.Tag = cloneOverride.Tag;
			this.AllowAutoDragExpand = cloneOverride.AllowAutoDragExpand;
			this.DrawImageBackground = cloneOverride.DrawImageBackground;
			this.TipStyleNode = cloneOverride.TipStyleNode;
		
			this.editor = cloneOverride.editor;
			this.editorControl = cloneOverride.editorControl;
			this.editorControlName = cloneOverride.editorControlName;
			this.nodeSpacingAfter = cloneOverride.nodeSpacingAfter;
			this.nodeSpacingBefore = cloneOverride.nodeSpacingBefore;
			this.maxLabelWidth = cloneOverride.maxLabelWidth;
			this.maxLabelHeight = cloneOverride.maxLabelHeight;
			this.multiline = cloneOverride.multiline;
			this.showEditorButtons = cloneOverride.showEditorButtons;
			this.useEditor = cloneOverride.useEditor;

			this.allowCopy = cloneOverride.allowCopy;
			this.allowCut  = cloneOverride.allowCut;
			this.allowPaste = cloneOverride.allowPaste;

			// When the source has no appearance array, this object keeps its own holders
			// unchanged.
			if (cloneOverride.appearanceHolders != null)
			{
				this.appearanceHolders = new AppearanceHolder[cloneOverride.appearanceHolders.Length];

				for (int i = 0; i < cloneOverride.appearanceHolders.Length; i++)
				{
					if (cloneOverride.appearanceHolders[i] != null)
					{
						this.appearanceHolders[i] = cloneOverride.appearanceHolders[i].Clone();
						this.appearanceHolders[i].SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
					}
					else
						this.appearanceHolders[i] = null;
				}
			}
		}
		#endregion Clone

		#region HasAppearance

		internal bool HasAppearance(OverrideAppearanceIndex index)
		{
			// Reports false without creating the array or a holder, unlike GetAppearance.
			if (this.appearanceHolders == null || this.appearanceHolders[(int)index] == null)
				return false;

			return this.appearanceHolders[(int)index].HasAppearance;
		}
		#endregion HasAppearance

		#region ShouldSerializeAppearance

		internal bool ShouldSerializeAppearance(OverrideAppearanceIndex index )
		{
			// Checks HasAppearance first so that asking whether to persist never creates an
			// appearance.
			if (this.HasAppearance(index))
				return this.GetAppearance(index).ShouldSerialize();

			return false;
		}

		#endregion //ShouldSerializeAppearance

		#region ResetAppearance

		internal void ResetAppearance(OverrideAppearanceIndex index)
		{
			// Holders that do not exist are left alone, so resetting never allocates.
			if (this.appearanceHolders != null && this.appearanceHolders[(int)index] != null)
			{
				this.appearanceHolders[(int)index].Reset();
				// Raises the general Appearance id, not the specific one from AppearancePropIds.
				this.NotifyPropChange(PropertyIds.Appearance);
	    
			}
		}
		#endregion ResetAppearance

		#region GetAppearance

		/// <summary>
		/// Reading an appearance always creates its holder, so only the Has properties are safe to
		/// call without allocating.
		/// </summary>
		internal Infragistics.Win.AppearanceBase GetAppearance(OverrideAppearanceIndex index)
		{          
			if (this.AppearanceHolders[(int)index] == null)
			{
				this.AppearanceHolders[(int)index] = new AppearanceHolder();
				this.appearanceHolders[(int)index].SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);				
			}

			if ( null != treeControl )
			{
				// The collection is assigned on every read so a holder created before the control
				// was known is linked once it is.
				this.appearanceHolders[(int)index].Collection = this.treeControl.Appearances;
			}

			return this.AppearanceHolders[(int)index].Appearance;
		}
		#endregion GetAppearance

		#region SetAppearance

		private void SetAppearance(OverrideAppearanceIndex index, AppearanceBase appearance)
		{
			// if we don't yet have an instance of the requested appearance, create one now
			if ( this.AppearanceHolders[(int)index] == null || 
				 this.AppearanceHolders[(int)index].HasAppearance == false || 
				 appearance != this.AppearanceHolders[(int)index].Appearance )
			{
				if (this.AppearanceHolders[(int)index] == null)
				{
					this.AppearanceHolders[(int)index] = new AppearanceHolder();
					this.appearanceHolders[(int)index].SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				if ( null != treeControl )
				{
					this.appearanceHolders[(int)index].Collection = treeControl.Appearances;
				}

				this.AppearanceHolders[(int)index].Appearance = appearance;				

				// send initial notifications
				this.NotifyPropChange( AppearancePropIds[(int)index] );
			}
		}
		#endregion SetAppearance

		#endregion Appearance property helpers

		#endregion Serialization Helper Methods

		#region Accessor Methods

		#region ActiveNodeAppearance

		/// <summary>
		/// Determines the appearance of the node that is being acted on through a hot track action.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[LocalizedDescription("LD_Override_P_ActiveNodeAppearance")]
		public AppearanceBase ActiveNodeAppearance 
		{
			get 
			{ 
				return this.GetAppearance(OverrideAppearanceIndex.ActiveNode);
			}
			set
			{
				this.SetAppearance(OverrideAppearanceIndex.ActiveNode, value);
			}
		}

		/// <summary>
		/// Indicates whether an <see cref="ActiveNodeAppearance"/> object has been created.
		/// </summary>
		[LocalizedCategory("LC_Data")]		
		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("LD_Override_P_HasActiveNodeAppearance")]
		public bool HasActiveNodeAppearance
		{
			get
			{
				return this.HasAppearance(OverrideAppearanceIndex.ActiveNode);
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="ActiveNodeAppearance"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ActiveNodeAppearance"/> property should be persisted.</returns>
		public bool ShouldSerializeActiveNodeAppearance() 
		{
			return this.ShouldSerializeAppearance(OverrideAppearanceIndex.ActiveNode);
		}

		/// <summary>
		///	Restores the <see cref="ActiveNodeAppearance"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeActiveNodeAppearance"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetActiveNodeAppearance()
		{
			this.ResetAppearance(OverrideAppearanceIndex.ActiveNode);
		}
		#endregion ActiveNodeAppearance

		#region ExpandedNodeAppearance

		/// <summary>
		/// Determines the appearance of the node when it is expanded.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_Override_P_ExpandedNodeAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase ExpandedNodeAppearance 
		{
			get 
			{ 
				return this.GetAppearance(OverrideAppearanceIndex.ExpandedNode);
			}
			set
			{
				this.SetAppearance(OverrideAppearanceIndex.ExpandedNode, value);
			}
		}

		/// <summary>
		/// Indicates whether an <see cref="ExpandedNodeAppearance"/> object has been created.
		/// </summary>
		[LocalizedCategory("LC_Data")]		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable( false )]
		[LocalizedDescription("LD_Override_P_HasExpandedNodeAppearance")]
		public bool HasExpandedNodeAppearance
		{
			get
			{
				return this.HasAppearance(OverrideAppearanceIndex.ExpandedNode);
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="ExpandedNodeAppearance"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ExpandedNodeAppearance"/> property should be persisted.</returns>
		public bool ShouldSerializeExpandedNodeAppearance() 
		{
			return this.ShouldSerializeAppearance(OverrideAppearanceIndex.ExpandedNode);
		}

		/// <summary>
		///	Restores the <see cref="ExpandedNodeAppearance"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeExpandedNodeAppearance"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetExpandedNodeAppearance()
		{
			this.ResetAppearance(OverrideAppearanceIndex.ExpandedNode);
		}
		#endregion ExpandedNodeAppearance

		#region HotTrackingNodeAppearance

		/// <summary>
		/// Determines the appearance of the row or cell under the mouse.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_Override_P_HotTrackingNodeAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase HotTrackingNodeAppearance 
		{
			get 
			{ 
				return this.GetAppearance(OverrideAppearanceIndex.HotTrackingNode);
			}
			set
			{
				this.SetAppearance(OverrideAppearanceIndex.HotTrackingNode, value);
			}
		}

		/// <summary>
		/// Indicates whether a <see cref="HotTrackingNodeAppearance"/> object has been created.
		/// </summary>
		[LocalizedCategory("LC_Data")]		
		[Browsable( false )]
		[LocalizedDescription("LD_Override_P_HasHotTrackingNodeAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool HasHotTrackingNodeAppearance
		{
			get
			{
				return this.HasAppearance(OverrideAppearanceIndex.HotTrackingNode);
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="HotTrackingNodeAppearance"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="HotTrackingNodeAppearance"/> property should be persisted.</returns>
		public bool ShouldSerializeHotTrackingNodeAppearance() 
		{
			return this.ShouldSerializeAppearance(OverrideAppearanceIndex.HotTrackingNode);
		}

		/// <summary>
		///	Restores the <see cref="HotTrackingNodeAppearance"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeHotTrackingNodeAppearance"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetHotTrackingNodeAppearance()
		{
			this.ResetAppearance(OverrideAppearanceIndex.HotTrackingNode);
		}
		#endregion HotTrackingNodeAppearance

		#region SelectedNodeAppearance

		/// <summary>
		/// Sets the appearance of row or cell when it is selected.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_Override_P_SelectedNodeAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase SelectedNodeAppearance 
		{
			get 
			{ 
				return this.GetAppearance(OverrideAppearanceIndex.SelectedNode);
			}
			set
			{
				this.SetAppearance(OverrideAppearanceIndex.SelectedNode, value);
			}
		}

		/// <summary>
		/// Indicates whether a <see cref="SelectedNodeAppearance"/> object has been created.
		/// </summary>
		[LocalizedCategory("LC_Data")]		
		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("LD_Override_P_HasSelectedNodeAppearance")]
		public bool HasSelectedNodeAppearance
		{
			get
			{
				return this.HasAppearance(OverrideAppearanceIndex.SelectedNode);
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="SelectedNodeAppearance"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="SelectedNodeAppearance"/> property should be persisted.</returns>
		public bool ShouldSerializeSelectedNodeAppearance() 
		{
			return this.ShouldSerializeAppearance(OverrideAppearanceIndex.SelectedNode);
		}

		/// <summary>
		///	Restores the <see cref="SelectedNodeAppearance"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeSelectedNodeAppearance"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetSelectedNodeAppearance()
		{
			this.ResetAppearance(OverrideAppearanceIndex.SelectedNode);
		}
		#endregion SelectedNodeAppearance

		#region NodeAppearance

		/// <summary>
		/// Appearance settings for the row, row-selectors, and expansion indicators.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_Override_P_NodeAppearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public AppearanceBase NodeAppearance 
		{
			get 
			{ 
				return this.GetAppearance(OverrideAppearanceIndex.Node);
			}
			set
			{
				this.SetAppearance(OverrideAppearanceIndex.Node, value);
			}
		}

		/// <summary>
		/// Indicates whether a <see cref="NodeAppearance"/> object has been created.
		/// </summary>
		[LocalizedCategory("LC_Data")]		
		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("LD_Override_P_HasNodeAppearance")]
		public bool HasNodeAppearance
		{
			get
			{
				return this.HasAppearance(OverrideAppearanceIndex.Node);
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="NodeAppearance"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="NodeAppearance"/> property should be persisted.</returns>
		public bool ShouldSerializeNodeAppearance() 
		{
			return this.ShouldSerializeAppearance(OverrideAppearanceIndex.Node);
		}

		/// <summary>
		///	Restores the <see cref="NodeAppearance"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeNodeAppearance"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetNodeAppearance()
		{
			this.ResetAppearance(OverrideAppearanceIndex.Node);
		}
		#endregion NodeAppearance

		#region SeparatorAppearance

		/// <summary>
		/// Gets or sets the appearance of <see cref="Infragistics.Win.UltraWinTree.UltraTreeNode">nodes</see> when the control is in edit mode
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[LocalizedDescription("LD_Override_P_LabelEditAppearance")]
		public AppearanceBase LabelEditAppearance 
		{
			get 
			{ 
				return this.GetAppearance(OverrideAppearanceIndex.LabelEdit);
			}
			set
			{
				this.SetAppearance(OverrideAppearanceIndex.LabelEdit, value);
			}
		}

		/// <summary>
		/// Indicates whether a <see cref="LabelEditAppearance"/> object has been created.
		/// </summary>
		[LocalizedCategory("LC_Data")]		
		[Browsable( false )]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[LocalizedDescription("LD_Override_P_HasLabelEditAppearance")]
		public bool HasLabelEditAppearance
		{
			get
			{
				return this.HasAppearance(OverrideAppearanceIndex.LabelEdit);
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="LabelEditAppearance"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="LabelEditAppearance"/> property should be persisted.</returns>
		public bool ShouldSerializeLabelEditAppearance() 
		{
			return this.ShouldSerializeAppearance(OverrideAppearanceIndex.LabelEdit);
		}

		/// <summary>
		///	Restores the <see cref="LabelEditAppearance"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeLabelEditAppearance"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetLabelEditAppearance()
		{
			this.ResetAppearance(OverrideAppearanceIndex.LabelEdit);
		}

		#endregion SeparatorAppearance

		#region Other Properties

		#region ShouldSerializeItemHeight

		/// <summary>
		/// Indicates whether the <see cref="ItemHeight"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ItemHeight"/> property should be persisted.</returns>
		public bool ShouldSerializeItemHeight() 
		{
			return itemHeight != -1;
		}

		/// <summary>
		///	Restores the <see cref="ItemHeight"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeItemHeight"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetItemHeight()
		{
			this.ItemHeight = -1;
		}
		#endregion ShouldSerializeItemHeight

		#region SelectionType

		/// <summary>
		/// Determines whether selections can be made by the user.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_SelectionType")]
		public SelectType SelectionType 
		{
			get 
			{ 
				return this.selectType;
			}
			set
			{
				if ( value != this.selectType )
				{
					if ( !Enum.IsDefined( typeof(SelectType), value ) )
						throw new ArgumentException(Shared.SR.GetString("LE_ArgumentException_10"));

					this.selectType = value;

					// when the selection type changes, cause the strategy object to be discarded
					this.selectionStrategy = null;

					this.NotifyPropChange( PropertyIds.SelectType );
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="SelectionType"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="SelectionType"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeSelectionType() 
		{
			return ( this.selectType != SelectType.Default );
		}

		/// <summary>
		///	Restores the <see cref="SelectionType"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeSelectionType"/>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetSelectionType()
		{
			// Assigns the field directly, so the cached strategy is kept and no change is
			// reported.
			this.selectType = SelectType.Default;
		}

		/// <summary>
		/// The strategy is built lazily for the current SelectionType and dropped when that type
		/// changes; it needs treeControl to be set or this throws.
		/// </summary>
		internal SelectionStrategyBase SelectionStrategy
		{
			get
			{
				// if we don't have a selection strategy then create it now
				if ( null == this.selectionStrategy )
				{			
					// For SelectType.Default or any other value no branch matches and null is
					// returned.
					if ( this.SelectionType == SelectType.Extended )
						this.selectionStrategy = new SelectionStrategyExtended( this.treeControl.GetSelectionManagerInternal());
					else if ( this.SelectionType == SelectType.Single )
						this.selectionStrategy = new SelectionStrategySingle( this.treeControl.GetSelectionManagerInternal() );
					else if ( this.SelectionType == SelectType.SingleAutoDrag )
						this.selectionStrategy = new SelectionStrategySingleAutoDrag( this.treeControl.GetSelectionManagerInternal() );
					else if ( this.SelectionType == SelectType.ExtendedAutoDrag )
						this.selectionStrategy = new SelectionStrategyExtendedAutoDrag( this.treeControl.GetSelectionManagerInternal() );
					else if ( this.SelectionType == SelectType.None )
						this.selectionStrategy = new SelectionStrategyNone( this.treeControl.GetSelectionManagerInternal() );
				}

				return this.selectionStrategy;
			}
		}

		#endregion SelectionType
		#region NodeStyle

		/// <summary>
		/// Indicates the type of line that should be drawn to connect child nodes with their parent.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_NodeStyle")]
		public NodeStyle NodeStyle 
		{
			get 
			{ 
				return this.nodeStyle;
			}
			set
			{
				if ( this.nodeStyle != value )
				{
					this.nodeStyle = value;
					
					this.NotifyPropChange( PropertyIds.NodeStyle );					
				}
			}
		}
	
		/// <summary>
		/// Indicates whether the <see cref="NodeStyle"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="NodeStyle"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeNodeStyle() 
		{
			return ( this.nodeStyle != Win.UltraWinTree.NodeStyle.Default );
		}

		/// <summary>
		///	Restores the <see cref="NodeStyle"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeNodeStyle"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetNodeStyle()
		{
			this.nodeStyle = Win.UltraWinTree.NodeStyle.Default;
		}
		#endregion NodeStyle
		#region Image

		/// <summary>
		/// Determines the dimensions of images assigned to rows or cells.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_Override_P_ImageSize")]
		public System.Drawing.Size ImageSize 
		{
			get 
			{ 
				return this.imageSize;
			}

			set
			{
				if ( this.imageSize != value )
				{
					this.imageSize = value;
					
					this.NotifyPropChange( PropertyIds.ImageSize );
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="ImageSize"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ImageSize"/> property should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeImageSize() 
		{
			return ( this.imageSize.Height != -1 || this.imageSize.Width != -1 );
		}

		/// <summary>
		///	Restores the <see cref="ImageSize"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeImageSize"/>
		[EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetImageSize()
		{
			this.imageSize = new Size( -1, -1 );
		}

		#endregion Image
		#region LabelEdit

		/// <summary>
		/// Specifies whether a label can be edited
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_LabelEdit")]
		public DefaultableBoolean LabelEdit 
		{
			get 
			{ 
				return this.labelEdit;
			}
			set
			{
				if ( this.labelEdit != value )
				{
					this.labelEdit = value;
					
					this.NotifyPropChange( PropertyIds.LabelEdit );
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="LabelEdit"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="LabelEdit"/> property should be persisted.</returns>		
		[EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public bool ShouldSerializeLabelEdit() 
		{
			return this.labelEdit != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="LabelEdit"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeLabelEdit"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetLabelEdit()
		{
			this.labelEdit = DefaultableBoolean.Default;
		}
		#endregion LabelEdit
		#region ReserveCheckBoxSpace

		/// <summary>
		/// Determines whether room for a CheckBox always remains.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_Override_P_ReserveCheckBoxSpace")]
		public DefaultableBoolean ReserveCheckBoxSpace 
		{
			get 
			{ 
				return this.reserveCheckBoxSpace;
			}
			set
			{
				if ( this.reserveCheckBoxSpace != value )
				{
					this.reserveCheckBoxSpace = value;
					
					this.NotifyPropChange( PropertyIds.ReserveCheckBoxSpace );
					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="ReserveCheckBoxSpace"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ReserveCheckBoxSpace"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeReserveCheckBoxSpace() 
		{
			return this.reserveCheckBoxSpace != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="ReserveCheckBoxSpace"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeReserveCheckBoxSpace"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetReserveCheckBoxSpace()
		{
			this.reserveCheckBoxSpace = DefaultableBoolean.Default;
		}
		#endregion ReserveCheckBoxSpace

		#region DrawImageBackground

		/// <summary>
		/// Specifies whether the background is drawn behind node images.
		/// </summary>
		/// <value>A <see cref="DefaultableBoolean" /> value indicating whether the background is drawn behind node images.</value>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_DrawImageBackground")]
		public DefaultableBoolean DrawImageBackground 
		{
			get 
			{ 
				return this.drawImageBackground;
			}
			set
			{
				if ( this.drawImageBackground != value )
				{
					this.drawImageBackground = value;
					
					this.NotifyPropChange( PropertyIds.DrawImageBackground );
					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="DrawImageBackground"/> property should be persisted.
		/// </summary>
		/// <returns><b>True</b> if the <see cref="DrawImageBackground"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeDrawImageBackground() 
		{
			return this.drawImageBackground != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="DrawImageBackground"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeDrawImageBackground"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetDrawImageBackground()
		{
			this.drawImageBackground = DefaultableBoolean.Default;
		}		
		#endregion DrawImageBackground

		#region ReserveImageSpace

		/// <summary>
		/// Determines whether room for an Image always remains in an appearance object.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_Override_P_ReserveImageSpace")]
		public DefaultableBoolean ReserveImageSpace 
		{
			get 
			{ 
				return this.reserveImageSpace;
			}
			set
			{
				if ( this.reserveImageSpace != value )
				{
					this.reserveImageSpace = value;
					
					this.NotifyPropChange( PropertyIds.ReserveImageSpace );
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="ReserveImageSpace"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ReserveImageSpace"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeReserveImageSpace() 
		{
			return this.reserveImageSpace != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="ReserveImageSpace"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeReserveImageSpace"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetReserveImageSpace()
		{
			this.reserveImageSpace = DefaultableBoolean.Default;
		}

		#endregion ReserveImageSpace
		#region Sort

		/// <summary>
		/// Indicates whether to automatically sort the child items of the parent. Root nodes are included.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_Sort")]
		public SortType Sort 
		{
			get 
			{ 
				return this.sort;
			}
			set
			{
				if ( this.sort != value )
				{
					this.sort = value;
					
					this.NotifyPropChange( PropertyIds.Sort );
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="Sort"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="Sort"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeSort() 
		{
			return this.Sort != SortType.Default;
		}

		/// <summary>
		///	Restores the <see cref="Sort"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeSort"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetSort()
		{
			this.sort = SortType.Default;
		}
		#endregion Sort
		#region SortComparer

		/// <summary>
		/// Specifies the sort order for the specified column.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_SortComparer")]
		public System.Collections.IComparer SortComparer
		{
			get 
			{ 
				return this.sortComparer;
			}
			set
			{
				if ( this.sortComparer != value )
				{
					this.sortComparer = value;
					
					this.NotifyPropChange( PropertyIds.SortComparer );
				}
			}
		}


		/// <summary>
		/// Indicates whether the <see cref="SortComparer"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="SortComparer"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeSortComparer() 
		{
			return ( this.sortComparer != null );
		}

		/// <summary>
		///	Restores the <see cref="SortComparer"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeSortComparer"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetSortComparer()
		{
			this.sortComparer = null;
		}
		#endregion SortComparer

		#region InternalSetOwningControl

		internal void InternalSetOwningControl( UltraTree owningControl )
		{
			this.treeControl = owningControl;
		}

		#endregion InternalSetOwningControl

		#region HandleSubObjectPropChange

		/// <summary>
		/// Called when one of this objects sub objects' props change
		/// </summary>
		/// <param name="propChange">PropChangeInfo which describes the property that has changed</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
            // A change is reported under the id of the first holder whose root appearance raised
            // it, then handling stops.
            if (this.appearanceHolders != null)
            {
				for (int i = 0; i < appearanceHolders.Length; i++)
				{
					if (appearanceHolders[i] != null && appearanceHolders[i].HasAppearance && propChange.Source == this.appearanceHolders[i].RootAppearance)
					{
						this.NotifyPropChange(AppearancePropIds[(int)i], propChange);
						return;
					}
				}
			}

			// Column set changes are passed on under ColumnSet with the original change attached.
			if (propChange.Source == this.columnSet)
				this.NotifyPropChange(PropertyIds.ColumnSet, propChange);
		}
		#endregion HandleSubObjectPropChange
		#region InitControl
		/// <summary>
		/// Initializes the override.
		/// </summary>
		/// <param name="treeControl">The control that the instance 
		/// will be associated with.
		/// </param>
		internal void InitControl( UltraTree treeControl )
		{
			// Links the existing holders and the column set to this control; holders created later
			// are linked in GetAppearance and SetAppearance.
			this.treeControl = treeControl;

			this.InitAppearanceHolders();

			if (this.HasColumnSet && this.ColumnSet.Control == null)
				this.ColumnSet.InitControl(this.treeControl);
		}
		#endregion InitControl
		#region InitAppearanceHolders

		internal void InitAppearanceHolders()
		{
			if ( null != appearanceHolders &&
				 null != this.treeControl )
			{
				for (int i = 0; i < appearanceHolders.Length; i++)
				{
					if (null != appearanceHolders[i])
						this.appearanceHolders[i].Collection = this.treeControl.Appearances;
				}
			}
		}
		#endregion InitAppearanceHolders
		#region ShowExpansionIndicator

		/// <summary>
		/// Indicates whether a collapse or expand button should be displayed next to rows.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_ShowExpansionIndicator")]
		public ShowExpansionIndicator ShowExpansionIndicator 
		{
			get 
			{ 
				return this.showExpansionIndicator;
			}
			set
			{
				if ( this.showExpansionIndicator != value )
				{
					this.showExpansionIndicator = value;
					
					this.NotifyPropChange( PropertyIds.ShowExpansionIndicator );					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="ShowExpansionIndicator"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ShowExpansionIndicator"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeShowExpansionIndicator() 
		{
			return this.showExpansionIndicator != Win.UltraWinTree.ShowExpansionIndicator.Default;
		}

		/// <summary>
		///	Restores the <see cref="ShowExpansionIndicator"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeShowExpansionIndicator"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetShowExpansionIndicator()
		{
			this.showExpansionIndicator = Win.UltraWinTree.ShowExpansionIndicator.Default;
		}
		#endregion ShowExpansionIndicator

		#region HotTracking

		/// <summary>
		/// Indicates whether the selection type will be followed when the pointer passes over an item.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_HotTracking")]
		public DefaultableBoolean HotTracking 
		{
			get 
			{ 
				return this.hotTracking;
			}
			set
			{
				if ( this.hotTracking != value )
				{
					this.hotTracking = value;
					
					this.NotifyPropChange( PropertyIds.HotTracking );					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="HotTracking"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="HotTracking"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeHotTracking() 
		{
			return this.hotTracking != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="HotTracking"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeHotTracking"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetHotTracking()
		{
			this.hotTracking = DefaultableBoolean.Default;
		}
		#endregion HotTracking

		#region NodeDoubleClickAction

		/// <summary>
		/// Determines what happens when nodes are double-clicked.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_NodeDoubleClickAction")]
		public NodeDoubleClickAction NodeDoubleClickAction 
		{
			get 
			{ 
				return this.nodeDoubleClickAction;
			}
			set
			{
				if ( this.nodeDoubleClickAction != value )
				{
					this.nodeDoubleClickAction = value;
					
					this.NotifyPropChange( PropertyIds.NodeDoubleClickAction );					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="NodeDoubleClickAction"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="NodeDoubleClickAction"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeNodeDoubleClickAction() 
		{
			return this.nodeDoubleClickAction != Win.UltraWinTree.NodeDoubleClickAction.Default;
		}

		/// <summary>
		///	Restores the <see cref="NodeDoubleClickAction"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeNodeDoubleClickAction"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetNodeDoubleClickAction()
		{
			this.nodeDoubleClickAction = Win.UltraWinTree.NodeDoubleClickAction.Default;
		}
		#endregion NodeDoubleClickAction
		#region AllowDelete

		/// <summary>
		/// Indicates whether rows can be deleted using the DELETE key.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_AllowDelete")]
		public DefaultableBoolean AllowDelete 
		{
			get 
			{ 
				return this.allowDelete;
			}
			set
			{
				if ( this.allowDelete != value )
				{
					this.allowDelete = value;
					
					this.NotifyPropChange( PropertyIds.AllowDelete );					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="AllowDelete"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="AllowDelete"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeAllowDelete() 
		{
			return this.allowDelete != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="AllowDelete"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeAllowDelete"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetAllowDelete()
		{
			this.allowDelete = DefaultableBoolean.Default;
		}
		#endregion AllowDelete

		#region AllowAutoDragExpand

		/// <summary>
		/// Specifies whether rows automatically expand when dragged over, like Windows Explorer.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_AllowAutoDragExpand")]
		public AllowAutoDragExpand AllowAutoDragExpand 
		{
			get 
			{ 
				return this.allowAutoDragExpand;
			}
			set
			{
				if ( this.allowAutoDragExpand != value )
				{
					this.allowAutoDragExpand = value;

					this.NotifyPropChange( PropertyIds.AllowAutoDragExpand );					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="AllowAutoDragExpand"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="AllowAutoDragExpand"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeAllowAutoDragExpand() 
		{
			return this.allowAutoDragExpand != AllowAutoDragExpand.Default;
		}
		
		/// <summary>
		///	Restores the <see cref="AllowAutoDragExpand"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeAllowAutoDragExpand"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetAllowAutoDragExpand()
		{
			this.allowAutoDragExpand = AllowAutoDragExpand.Default;
		}

		#endregion AllowAutoDragExpand

		#region TipStyleNode

		/// <summary>
		/// Indicates how tips for nodes are to be displayed.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_TipStyleNode")]
		public TipStyleNode TipStyleNode 
		{
			get 
			{ 
				return this.tipStyleNode;
			}
			set
			{
				if ( this.tipStyleNode != value )
				{
					if ( !Enum.IsDefined( typeof(TipStyleNode), value ) )
						throw new ArgumentException(Shared.SR.GetString("LE_ArgumentException_11"));

					this.tipStyleNode = value;

					this.NotifyPropChange( PropertyIds.TipStyleNode );					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="TipStyleNode"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="TipStyleNode"/> property should be persisted.</returns>
		public bool ShouldSerializeTipStyleNode() 
		{
			return this.TipStyleNode != Win.UltraWinTree.TipStyleNode.Default;
		}
		
		/// <summary>
		///	Restores the <see cref="TipStyleNode"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeTipStyleNode"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetTipStyleNode()
		{
			this.tipStyleNode = Infragistics.Win.UltraWinTree.TipStyleNode.Default;
		}
		#endregion TipStyleNode

		#endregion Other Properties
		#endregion Accessor Methods
		#region NumOfAppearances

		/// <summary>
		/// Always six with the current enum (LabelEdit is 5, plus one), matching the length
		/// AppearanceHolders allocates.
		/// </summary>
		internal int NumOfAppearances
		{
			get
			{
				return LastOverrideAppearanceIndex + 1;
			}
		}
		#endregion NumOfAppearances

		#region IDeserializationCallback Implementation

		/// <summary>
		/// Runs after the whole graph is built; handlers are attached here rather than in the
		/// constructor because the holders and the column set are not complete while the
		/// constructor runs.
		/// </summary>
		void IDeserializationCallback.OnDeserialization(object sender)
		{			
			if ( null != this.appearanceHolders )
			{
				// Holders restored from the stream have no handler yet, so without this their
				// appearance changes would not reach the Override.
				foreach ( AppearanceHolder	h in	this.AppearanceHolders )
				{
					if ( null != h )
						h.SubObjectPropChanged  += new PropChangeEventHandler(  this.SubObjectPropChangeHandler );
				}
			}

			if (this.columnSet != null)
			{
				this.columnSet.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				// treeControl is not set by the deserializing constructor, so this may pass null
				// unless the owner was assigned before this callback.
				this.columnSet.InitControl(this.treeControl);
			}

			// Derived types get their hook only after the handlers above are in place.
			this.OnDeserialization(sender);
		}

		#endregion // IDeserializationCallback Implementation	

		#region EmbeddableEditor Support

		/// <summary>
		/// Provides access to the editor object that represents the inline editor that is embedded in the tree.
		/// </summary>
		[ Browsable( false ) ]
		[ DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) ]
		public Infragistics.Win.EmbeddableEditorBase Editor
		{
			get
			{
				return this.editor;
			}

			set
			{
				if ( value != this.editor )
				{
					this.editor = value;					
					this.NotifyPropChange( PropertyIds.Editor );
					
				}
			}
		}
		/// <summary>
		/// Specifies an external Control that is providing embeddable editor services
		/// </summary>
		[ TypeConverter( typeof( EmbeddableEditorBase.EmbeddableEditorControlConverter ) ) ]
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_EditorControl")]
		public System.Windows.Forms.Control EditorControl
		{
			// A name loaded from a stream is turned into a control only once the control is fully
			// initialised and not being disposed.
			get
			{
				// resolve the control by name
				if ( this.editorControl == null &&
					 this.editorControlName != null &&					 
					 this.treeControl != null &&
					 this.treeControl.Initializing == false &&
					 this.treeControl.Disposing == false &&
					 this.treeControl.IsDisposed == false)
				{
					try
					{
						// get the necessary permission to scan the child controls of the container.
						UIPermission perm = new UIPermission(UIPermissionWindow.AllWindows);
						// Searching child controls by name needs window permission; if the assert
						// is refused the name is kept and the lookup runs again next time.
						perm.Assert();

						System.Windows.Forms.Control container = this.treeControl.EditorControlContainer;
						System.Windows.Forms.Control resolvedControl = null;
						if ( container != null )
						{
							resolvedControl = Utilities.FindContainedControlByName( container, this.editorControlName );
						}
					
						// A control found by name that does not provide an editor is ignored, but
						// the name is still cleared so the search is not repeated.
						if ( resolvedControl is IProvidesEmbeddableEditor )
							this.editorControl = resolvedControl;

						this.editorControlName = null;
					}
					catch(SecurityException) 
					{
						// If we don't have the necessary permission, ignore the 
						// exception.
					}
				}

				return this.editorControl;
			}

			set
			{
				if ( value != this.editorControl )
				{
					// Null is allowed and clears the editor control.
					if ( null != value &&
						 ! (value is IProvidesEmbeddableEditor ) )
						throw new ArgumentException( SR.GetString( "LER_Exception_ControlMustImplementIProvidesEmbeddableEditor" ) );

					this.editorControl = value;
					// An explicit value replaces any name waiting to be resolved.
					this.editorControlName = null;
					this.NotifyPropChange( PropertyIds.EditorControl );
					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="EditorControl"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="EditorControl"/> property should be persisted.</returns>
		public bool ShouldSerializeEditorControl()
		{
			// Reading EditorControl here may resolve a pending name as a side effect.
			return this.EditorControl != null;
		}

		/// <summary>
		/// Resets the <see cref="Editor"/> property to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetEditor()
		{
			this.Editor = null;
		}
		
		/// <summary>
		/// Resets the <see cref="EditorControl"/> property to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetEditorControl()
		{
			this.EditorControl = null;
		}


		/// <summary>
		/// An editor set directly wins over one provided by the editor control.
		/// </summary>
		internal EmbeddableEditorBase EditorResolved
		{
			get
			{
				if ( this.editor != null )
					return this.editor;

				IProvidesEmbeddableEditor provider = this.EditorControl as IProvidesEmbeddableEditor;
				
				if ( null != provider )
					return provider.Editor; 

				return null;
			}
		}

		/// <summary>
		/// Indicates the amount of space in pixels between <see cref="UltraTreeNode">nodes</see> in the <see cref="UltraTree"/>
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_NodeSpacingBefore")]
		public int NodeSpacingBefore
		{
			get
			{
				return this.nodeSpacingBefore;
			}
			set
			{
				if (value != this.nodeSpacingBefore)
				{
					// -1 means not set; any value of 0 or more is an explicit setting that is
					// persisted.
					if (value < -1)
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_34"), value, SR.GetString("LE_V3_Exception_35"));

					this.nodeSpacingBefore = value;

					this.NotifyPropChange(PropertyIds.NodeSpacingBefore);
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="NodeSpacingBefore"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="NodeSpacingBefore"/> property should be persisted.</returns>
		public bool ShouldSerializeNodeSpacingBefore()
		{
			// With -1 the default and lower values refused, 0 still counts as a set value and is
			// saved.
			return this.NodeSpacingBefore >= 0;
		}

		/// <summary>
		///	Restores the <see cref="NodeSpacingBefore"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeNodeSpacingBefore"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetNodeSpacingBefore()
		{
			this.NodeSpacingBefore = -1;
		}

		/// <summary>
		/// Indicates the amount of space in pixels between <see cref="UltraTreeNode">nodes</see> in the <see cref="UltraTree"/>
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_NodeSpacingAfter")]
		public int NodeSpacingAfter
		{
			get
			{
				return this.nodeSpacingAfter;
			}
			set
			{
				if (value != this.nodeSpacingAfter)
				{
					if (value < -1)
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_36"), value, SR.GetString("LE_V3_Exception_35"));

					this.nodeSpacingAfter = value;

					this.NotifyPropChange(PropertyIds.NodeSpacingAfter);
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="NodeSpacingAfter"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="NodeSpacingAfter"/> property should be persisted.</returns>
		public bool ShouldSerializeNodeSpacingAfter()
		{
			return this.NodeSpacingAfter >= 0;
		}

		/// <summary>
		///	Restores the <see cref="NodeSpacingAfter"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeNodeSpacingAfter"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetNodeSpacingAfter()
		{
			this.NodeSpacingAfter = -1;
		}

		/// <summary>
		/// Indicates the maximum height of a row in the tree
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_MaxLabelHeight")]
		public int MaxLabelHeight
		{
			get
			{
				return this.maxLabelHeight;
			}
			set
			{
				if (value != this.maxLabelHeight)
				{
					// -1 is the unset value; 0 or more is kept and persisted.
					if (value < -1)
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_37"), value, SR.GetString("LE_V3_Exception_35"));

					this.maxLabelHeight = value;

					this.NotifyPropChange(PropertyIds.MaxLabelHeight);
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="MaxLabelHeight"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="MaxLabelHeight"/> property should be persisted.</returns>
		public bool ShouldSerializeMaxLabelHeight()
		{
			return this.MaxLabelHeight >= 0;
		}

		/// <summary>
		///	Restores the <see cref="MaxLabelHeight"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeMaxLabelHeight"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetMaxLabelHeight()
		{
			this.MaxLabelHeight = -1;
		}

		/// <summary>
		/// Indicates the maximum width of a node label.
		/// </summary>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_MaxLabelWidth")]
		public int MaxLabelWidth
		{
			get
			{
				return this.maxLabelWidth;
			}
			set
			{
				if (value != this.maxLabelWidth)
				{
					if (value < -1)
						throw new ArgumentOutOfRangeException(SR.GetString("LE_V3_Exception_38"), value, SR.GetString("LE_V3_Exception_35"));

					this.maxLabelWidth = value;

					this.NotifyPropChange(PropertyIds.MaxLabelWidth);
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="MaxLabelWidth"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="MaxLabelWidth"/> property should be persisted.</returns>
		public bool ShouldSerializeMaxLabelWidth()
		{
			return this.MaxLabelWidth >= 0;
		}

		/// <summary>
		///	Restores the <see cref="MaxLabelWidth"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeMaxLabelWidth"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetMaxLabelWidth()
		{
			this.MaxLabelWidth = -1;
		}

		/// <summary>
		/// Indicates whether the node label should display on a single line or can wrap across multiple lines	
		/// </summary>		
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_Multiline")]
		public DefaultableBoolean Multiline
		{
			get
			{
				return this.multiline;
			}
			set
			{
				if (value != this.multiline)
				{
					if (!Enum.IsDefined(typeof(DefaultableBoolean), value))
						throw new ArgumentException(SR.GetString("LE_V3_Exception_39"));

					this.multiline = value;

					this.NotifyPropChange(PropertyIds.Multiline);
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="Multiline"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="Multiline"/> property should be persisted.</returns>
		public bool ShouldSerializeMultiline()
		{
			return this.Multiline != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="Multiline"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeMultiline"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetMultiline()
		{
			this.Multiline = DefaultableBoolean.Default;
		}

		/// <summary>
		/// Indicates when buttons should be displayed on node editors
		/// </summary>		
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_ShowEditorButtons")]
		public ShowEditorButtons ShowEditorButtons
		{
			get
			{
				return this.showEditorButtons;
			}
			set
			{
				if (value != this.showEditorButtons)
				{
					if (!Enum.IsDefined(typeof(ShowEditorButtons), value))
						throw new ArgumentException(SR.GetString("LE_V3_Exception_40"));

					this.showEditorButtons = value;

					this.NotifyPropChange(PropertyIds.ShowEditorButtons);
				}
			}
		}
		/// <summary>
		/// Indicates whether the <see cref="ShowEditorButtons"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ShowEditorButtons"/> property should be persisted.</returns>
		public bool ShouldSerializeShowEditorButtons()
		{
			return this.showEditorButtons != Infragistics.Win.UltraWinTree.ShowEditorButtons.Default;
		}

		/// <summary>
		///	Restores the <see cref="ShowEditorButtons"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeShowEditorButtons"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetShowEditorButtons()
		{
			this.ShowEditorButtons = Infragistics.Win.UltraWinTree.ShowEditorButtons.Default;
		}

		/// <summary>
		/// Indicates whether visual data entry functionality provided by the editor will be enabled for the node label.
		/// </summary>		
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_UseEditor")]
		public DefaultableBoolean UseEditor
		{
			get
			{
				return this.useEditor;
			}
			set
			{
				if (value != this.useEditor)
				{
					if (!Enum.IsDefined(typeof(DefaultableBoolean), value))
						throw new ArgumentException(SR.GetString("LE_V3_Exception_41"));

					this.useEditor = value;

					this.NotifyPropChange(PropertyIds.UseEditor);
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="UseEditor"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="UseEditor"/> property should be persisted.</returns>
		public bool ShouldSerializeUseEditor()
		{
			return this.useEditor != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="UseEditor"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeUseEditor"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetUseEditor()
		{
			this.UseEditor = DefaultableBoolean.Default;
		}

		#endregion EmbeddableEditor Support

		#region AllowCopy property
		/// <summary>
		/// Indicates whether rows can be copied to the clipboard using the CTRL + C keys.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_AllowCopy")]
		public DefaultableBoolean AllowCopy
		{
			get
			{
				return this.allowCopy;
			}
			set
			{
				if (this.allowCopy != value)
				{
					this.allowCopy = value;

					this.NotifyPropChange(PropertyIds.AllowCopy);					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="AllowCopy"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="AllowCopy"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeAllowCopy() 
		{
			return this.allowCopy != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="AllowCopy"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeAllowCopy"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetAllowCopy()
		{
			this.allowCopy = DefaultableBoolean.Default;
		}

		#endregion AllowCopy property

		#region AllowCut property
		/// <summary>
		/// Indicates whether rows and cell contents can be deleted and moved to the clipboard using the CTRL + X keys.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_AllowCut")]
		public DefaultableBoolean AllowCut
		{
			get
			{
				return this.allowCut;
			}
			set
			{
				if (this.allowCut != value)
				{
					this.allowCut = value;

					this.NotifyPropChange(PropertyIds.AllowCut);					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="AllowCut"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="AllowCut"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeAllowCut() 
		{
			return this.allowCut != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="AllowCut"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeAllowCut"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetAllowCut()
		{
			this.allowCut = DefaultableBoolean.Default;
		}

		#endregion AllowCut property

		#region AllowPaste property

		/// <summary>
		/// Indicates whether paste operations can occur using the 'CTRL + V' key.
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_OverrideTypeConverter_P_AllowPaste")]
		public DefaultableBoolean AllowPaste
		{
			get
			{
				return this.allowPaste;
			}
			set
			{
				if (this.allowPaste != value)
				{
					this.allowPaste = value;

					this.NotifyPropChange(PropertyIds.AllowPaste);					
				}
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="AllowPaste"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="AllowPaste"/> property should be persisted.</returns>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public bool ShouldSerializeAllowPaste() 
		{
			return this.allowPaste != DefaultableBoolean.Default;
		}

		/// <summary>
		///	Restores the <see cref="AllowPaste"/> property to its default value.
		/// </summary>
		/// <seealso cref="ShouldSerializeAllowPaste"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetAllowPaste()
		{
			this.allowPaste = DefaultableBoolean.Default;
		}

		#endregion AllowPaste property

		#region GetObjectData

		/// <summary>
		/// Called to serialize derived class members.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		[ SecurityPermission(SecurityAction.LinkDemand, SerializationFormatter=true) ]
		protected virtual void GetObjectData (SerializationInfo info, StreamingContext context)
		{
		}
		#endregion GetObjectData

		#region OnDeserialization

		/// <summary>
		/// Virtual method that is called after the object is deserialized. Gives
		/// derived types a chance to do work that requirs that the object be fully
		/// deserialized and/or hooked to the correct event listeners.
		/// </summary>
		protected virtual void OnDeserialization(object sender)
		{
		}
		#endregion OnDeserialization

		#region Control

		internal UltraTree Control
		{
			get
			{
				return this.treeControl;
			}
		}
		#endregion Control

		#region ColumnSet

		/// <summary>
		/// Returns or sets the <see cref="UltraTreeColumnSet"/> used by the current override.
		/// </summary>
		[Editor(typeof(Design.UltraTreeColumnSetTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_Override_P_ColumnSet")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public UltraTreeColumnSet ColumnSet
		{
			get
			{
				// A pending index from designer code is turned into the matching column set from
				// the control's collection the first time the control has column sets.
				if (this.columnSetIndex != -1 &&
					this.treeControl != null)
				{
					ColumnSetsCollection columnSets = 
						(this.treeControl == null || !this.treeControl.ColumnSettings.HasColumnSets) ? 
							null : 
							this.treeControl.ColumnSettings.ColumnSets;

					if (columnSets != null)
					{
						// An index out of range is cleared without changing the current column
						// set.
						if (this.columnSetIndex >= 0 && this.columnSetIndex < columnSets.Count)
							this.columnSet = columnSets[this.columnSetIndex];

						// The index is cleared once resolved so later reads use the stored object.
						this.columnSetIndex = -1;
					}
				}


				// A column set assigned before the control was known is linked on read.
				if (null != this.columnSet && this.columnSet.Control == null)
				{
					this.columnSet.InitControl(this.treeControl);
				}

				return this.columnSet;
			}
			set
			{
				if (value != this.columnSet)
				{
					// The handler is moved from the old column set to the new one so only the
					// current set reports changes.
					if (this.columnSet != null)
						this.columnSet.SubObjectPropChanged -= new PropChangeEventHandler(this.SubObjectPropChangeHandler);

					this.columnSet = value;

					if (this.columnSet != null)
					{
						if (this.treeControl != null)
							this.columnSet.InitControl(this.treeControl);

						this.columnSet.SubObjectPropChanged += new PropChangeEventHandler(this.SubObjectPropChangeHandler);
					}

					// A direct assignment overrides any index still waiting to be resolved.
					this.columnSetIndex = -1;

					this.NotifyPropChange(PropertyIds.ColumnSet);
				}
			}
		}

		internal bool HasColumnSet
		{
			get
			{
				// With an index pending, the getter runs so the index is resolved first.
				if (this.columnSetIndex >= 0)
					return ( null == this.ColumnSet ) ? false : ( this.ShouldSerializeColumnSet());
				else
					return ( null != this.columnSet ) ? this.ShouldSerializeColumnSet() : false;
			}
		}

		/// <summary>
		/// Indicates whether the <see cref="ColumnSet"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ColumnSet"/> property should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		protected bool ShouldSerializeColumnSet()
		{
			return this.columnSet != null ? this.columnSet.ShouldSerialize() : false;
		}

		/// <summary>
		/// Resets the value of <see cref="ColumnSet"/> property
		/// </summary>
		public void ResetColumnSet()
		{
			this.ColumnSet = null;
		}

		/// <summary>
		/// Used internally during deserialization to reattach the reference to the column set.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[ DesignerSerializationVisibility(DesignerSerializationVisibility.Visible) ]
		[Browsable(false)]
		public int ColumnSetIndex
		{
			// With a column set and a control, its position in the collection is returned;
			// otherwise the pending index, -1 when none.
			get
			{
				// A column set not in the collection gives IndexOf's -1, so it is not written by
				// index.
				return ( null != this.columnSet &&
						 null != this.treeControl )
					? this.treeControl.ColumnSettings.ColumnSets.IndexOf( this.columnSet )
					: this.columnSetIndex;
			}
			set
			{
				// Stored only; it is resolved on the next ColumnSet read.
				this.columnSetIndex = value;
			}
		}

		/// <summary>
		/// Used to serialize the ColumnSet property.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		protected bool ShouldSerializeColumnSetIndex()
		{
			return this.ColumnSetIndex >= 0;
		}


		#endregion ColumnSet

		#region ShowColumns
		/// <summary>
		/// Indicates whether columns will be shown
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_Override_ShowColumns")]
		public DefaultableBoolean ShowColumns
		{
			get
			{
				return this.showColumns;
			}
			set
			{
				if (value != this.showColumns)
				{
					this.showColumns = value;

					this.NotifyPropChange(PropertyIds.ShowColumns);
				}
			}
		}
		
		/// <summary>
		/// Indicates whether the <see cref="ShowColumns"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="ShowColumns"/> property should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeShowColumns()
		{
			return this.showColumns != DefaultableBoolean.Default;
		}
		
		/// <summary>
		/// Resets the <see cref="ShowColumns"/> property to its default value
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetShowColumns()
		{
			this.showColumns = DefaultableBoolean.Default;
		}
		#endregion ShowColumns

		#region CellClickAction

		/// <summary>
		/// Determines the result of a left-mouse-click in a <see cref="UltraTreeColumn"/>.
		/// </summary>
		/// <see cref="CellClickAction"/>
		/// <seealso cref="UltraTreeColumn.Enabled"/>
		/// <seealso cref="UltraTree.ColumnSettings"/>
		/// <seealso cref="UltraTreeColumnSet.CellClickAction"/> 
		/// <returns>A <see cref="CellClickAction"/> enumeration</returns>
        [LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_Override_CellClickAction")]
		public CellClickAction CellClickAction
		{
			get
			{
				return this.cellClickAction;
			}
			set
			{
				if (value != this.cellClickAction)
				{
					this.cellClickAction = value;
					this.NotifyPropChange(PropertyIds.CellClickAction);
				}
			}

		}

		/// <summary>
		/// Indicates whether the <see cref="CellClickAction"/> property should be persisted.
		/// </summary>
		/// <returns>True if the <see cref="CellClickAction"/> property should be persisted.</returns>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public bool ShouldSerializeCellClickAction()
		{
			return this.cellClickAction != Infragistics.Win.UltraWinTree.CellClickAction.Default;
		}

		/// <summary>
		/// Resets the <see cref="CellClickAction"/> property to its default value.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public void ResetCellClickAction()
		{
            this.cellClickAction = Infragistics.Win.UltraWinTree.CellClickAction.Default;
		}

		#endregion //CellClickAction
	}
}
