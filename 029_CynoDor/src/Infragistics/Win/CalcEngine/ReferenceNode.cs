using System;



using Infragistics.Shared;
using Infragistics.Shared.Serialization;




namespace Infragistics.Win.CalcEngine
{
	/// <summary>
	/// Identifies the type of the element.
	/// </summary>
	/// <seealso cref="ReferenceNode.ReferenceNodeType"/>
	public enum ReferenceNodeType
	{
		/// <summary>
		/// The element is a control. Default value.
		/// </summary>
		Control		= 1,

		/// <summary>
		/// The element is UltraCalc model, DataSourceApp or UCReference,
		/// </summary>
		EngineModel	= 2,

		/// <summary>
		/// The element is a part of calculation model. For example, a published formula or a column.
		/// </summary>
		ModelPart	= 3,
	}

	/// <summary>
	/// Represent a value or model element and the associated sub elements within a calculation network
	/// </summary>
	public class ReferenceNode
	{
		/// <summary>
		/// A node in the calculation network: a reference plus the nodes it depends on.
		/// </summary>
		private IUltraCalcReference reference;
		/// <summary>
		/// May be null; no constructor or setter ever substitutes an empty array.
		/// </summary>
		private ReferenceNode[] childReferences;
		private bool isDataReference;
		private string displayName;
		private ReferenceNodeType referenceNodeType;

		/// <summary>
		/// Default construcotr.
		/// </summary>
		public ReferenceNode()
		{}

		/// <summary>
		/// Initializs a new instnace of ReferenceNode
		/// </summary>
		/// <param name="reference">The reference at this node</param>
		/// <param name="childReferences">any child reference dependencies required to calculate the value at this node</param>
		/// <param name="isDataReference">flags the whether the reference is external to the calculate network</param>
		public ReferenceNode(IUltraCalcReference reference, ReferenceNode[] childReferences, bool isDataReference)
			: this( reference, childReferences, isDataReference, null )
		{
		}

		/// <summary>
		/// Initializs a new instnace of ReferenceNode
		/// </summary>
		/// <param name="reference">The reference at this node</param>
		/// <param name="childReferences">Any child reference dependencies required to calculate the value at this node</param>
		/// <param name="isDataReference">Flags the whether the reference is external to the calculate network</param>
		/// <param name="displayName">The name to display for the element.</param>
		public ReferenceNode(IUltraCalcReference reference, ReferenceNode[] childReferences, bool isDataReference, string displayName)
			: this( reference, childReferences, isDataReference, displayName, ReferenceNodeType.Control )
		{
		}

		/// <summary>
		/// Initializs a new instnace of ReferenceNode
		/// </summary>
		/// <param name="reference">The reference at this node</param>
		/// <param name="childReferences">Any child reference dependencies required to calculate the value at this node</param>
		/// <param name="isDataReference">Flags the whether the reference is external to the calculate network</param>
		/// <param name="displayName">The name to display for the element.</param>
		/// <param name="referenceNodeType">The type of the element</param>
		public ReferenceNode( IUltraCalcReference reference, ReferenceNode[] childReferences, bool isDataReference, string displayName, ReferenceNodeType referenceNodeType )
		{
			this.reference = reference;
			this.childReferences = childReferences;
			this.isDataReference = isDataReference;
			// A null display name makes DisplayNameResolved fall back to the reference's element
			// name.
			this.displayName = displayName;
			this.referenceNodeType = referenceNodeType;
		}
		
		/// <summary>
		/// Returns or sets the reference associated with this node.
		/// </summary>
		public IUltraCalcReference Reference
		{
			get { return this.reference; }
			set { this.reference = value; }
		}

		/// <summary>
		/// Returns or sets the child references of this node.
		/// </summary>
		public ReferenceNode[] ChildReferences
		{
			get { return this.childReferences; }
			set { this.childReferences = value; }
		}

		/// <summary>
		/// Returns or sets whether the element is calculated manually by developer or it is part of the calculation model
		/// </summary>
		public bool IsDataReference
		{
			get { return this.isDataReference; }
			set { this.isDataReference = value; }
		}

		/// <summary>
		/// Returns or sets the name to display for the element.
		/// </summary>
		public string DisplayName
		{
			get { return this.displayName; }
			set { this.displayName = value; }
		}

		/// <summary>
		/// Returns the name to display for the element. If DisplayName is not set the method return the actual element name.
		/// </summary>
		public string DisplayNameResolved
		{
			// An explicit DisplayName, even an empty string, takes priority; only null falls back.
			// With neither a name nor a reference, the result is null.
			get	{ return null != this.displayName ? this.displayName : this.reference != null ? this.reference.ElementName : null; }
		}

		/// <summary>
		/// Returns or sets the the type of the element.
		/// </summary>
		/// <seealso cref="ReferenceNode"/>
		public ReferenceNodeType ReferenceNodeType
		{
			get { return this.referenceNodeType; }
			set { this.referenceNodeType = value; }
		}
	}
}
