using System;
using System.Windows.Forms;
using System.Drawing;

namespace Infragistics.Win
{
	/// <summary>
	/// Controls implementing the <see cref="IAccessibleWrapper"/> interface need to return an 
	/// instance of this type.
	/// </summary>
	public abstract class AccessibleObjectWrapper
	{
		/// <summary>
		/// The internal instance of the <see cref="AccessibleObjectWrapper.UltraAccessibleObject"/> class.
		/// </summary>
		private System.Windows.Forms.AccessibleObject accessibleObject;

		/// <summary>
		/// This is cached until the control is disposed, then fetched again from
		/// GetMarshallingControl.
		/// </summary>
		private Control marshallingControl;
		private string accessibleName;
		private string accessibleValue;

		/// <summary>
		/// Returns the control used to marshal calls to the UI thread.
		/// </summary>
		protected abstract Control GetMarshallingControl();

		/// <summary>
		/// Creates an <see cref="AccessibleObjectWrapper"/>.
		/// </summary>
		protected AccessibleObjectWrapper()
		{
		}

		/// <summary>
		/// Gets the marshalling control.
		/// </summary>
		public Control MarshallingControl
		{
			get
			{
				if ( this.marshallingControl == null || this.marshallingControl.IsDisposed )
					this.marshallingControl = this.GetMarshallingControl();
                return this.marshallingControl;
			}
		}


		/// <summary>
		/// Returns a ref to the <see cref="UltraAccessibleObject"/>
		/// </summary>
		public AccessibleObject AccessibleObject
		{
			get
			{
				if (this.accessibleObject == null)
				{
					this.accessibleObject = this.CreateAccessibilityInstance();
				}
				return this.accessibleObject;
			}
		}

		/// <summary>
		/// Gets a flag indicating if a default action can be performed. Controls can override
		/// this property to return their own value.
		/// </summary>
		protected virtual bool CanPerformDefaultAction
		{
			get 
			{ 
				// Any object whose State includes Unavailable reports that it cannot perform its
				// default action.
				return (this.State & AccessibleStates.Unavailable) == 0;
			}
		}

		/// <summary>
		/// Gets an object of a given state which represents an object, or the object itself.
		/// </summary>
		/// <param name="state">The state to check each child for.</param>
		/// <returns>A match or null.</returns>
		private AccessibleObject GetObjectWithState( AccessibleStates state )
		{
			// The base GetChildCount returns -1, so this loop runs only when a subclass overrides
			// it.
			int numChildren = this.GetChildCount();

			for ( int i = 0; i < numChildren; i++ )
			{
				AccessibleObject childObject = this.GetChild( i );
				if ( childObject != null )
				{
					if ( (childObject.State & state) != 0 )
						return childObject;
				}
			}

			// Children are checked before this object, so a matching child takes priority over the
			// object itself.
			if ( ( State & state ) != 0 ) 
				return this.AccessibleObject;

			return null;
		}

		/// <summary>
		/// Creates an instance of the UltraAccessibleobject class.
		/// </summary>
		protected virtual System.Windows.Forms.AccessibleObject CreateAccessibilityInstance()
		{
			return new UltraAccessibleObject( this );
		}

		#region Methods
		/// <summary>
		/// Performs the default action
		/// </summary>
		public virtual void DoDefaultAction()
		{
		}

		/// <summary>
		/// Gets the child at the specified index.
		/// </summary>
		/// <param name="index">The desired index.</param>
		/// <returns>The child object at the specified index.</returns>
		public virtual AccessibleObject GetChild( int index )
		{
			return null;
		}

		/// <summary>
		/// Gets the count of child objects.
		/// </summary>
		/// <returns>The child object count.</returns>
		public virtual int GetChildCount()
		{
			// -1 means the count is not supported, which differs from having zero children. The
			// callers here treat it as having no children.
			return -1;
		}

		/// <summary>
		/// Gets the child which has focus.
		/// </summary>
		/// <returns>An AccessibleObject, or null if not child has focus.</returns>
		public virtual AccessibleObject GetFocused()
		{
			return GetObjectWithState( AccessibleStates.Focused );
		}

		/// <summary>
		/// Gets help information about this accessible object.
		/// </summary>
		/// <param name="fileName">The path to the help file.</param>
		/// <returns>The help topic identifier.</returns>
		public virtual int GetHelpTopic( out string fileName )
		{
			fileName = null;
			return -1;
		}

		/// <summary>
		/// Gets the currently selected child.
		/// </summary>
		/// <returns>An AccessibleObject, or null if no child is selected.</returns>
		public virtual AccessibleObject GetSelected()
		{
			return GetObjectWithState( AccessibleStates.Selected );
		}

		/// <summary>
		/// Gets the child object identified at the specified coordinates (using screen coordinates).
		/// </summary>
		/// <param name="x">The x coordinate of the point to test.</param>
		/// <param name="y">The y coordinate of the point to test.</param>
		/// <returns>An AccessibleObject representing the child object.</returns>
		public virtual AccessibleObject HitTest( int x, int y )
		{
			int childCount = this.GetChildCount();

			for ( int i = 0; i < childCount; i ++ )
			{
				AccessibleObject child = this.GetChild( i );

				if ( child != null )
				{
					Rectangle childRect = child.Bounds;

					// The first child whose bounds contain the point wins. The object itself is
					// returned only when no child matches.
					if ( childRect.Contains( x, y ) )
						return child;
				}
			}

			Rectangle bounds = Bounds;

			if ( bounds.Contains( x, y ) ) 
				return AccessibleObject;

			return null;
		}

		/// <summary>
		/// Traverses to another accessible object.
		/// </summary>
		/// <param name="navdir">An AccessibleNavigation that indicates the desired location relative to this object.</param>
		/// <returns>An AccessibleObject.</returns>
		public virtual AccessibleObject Navigate( AccessibleNavigation navdir )
		{
			switch (navdir)
			{
				case AccessibleNavigation.Up:
				case AccessibleNavigation.Down:
				case AccessibleNavigation.Left:
				case AccessibleNavigation.Right:
				case AccessibleNavigation.Next:
				case AccessibleNavigation.Previous:
					return null;
				case AccessibleNavigation.FirstChild:
					if ( this.GetChildCount() > 0 )
						return this.GetChild( 0 );
					else
						return null;
				case AccessibleNavigation.LastChild:
					int count = this.GetChildCount();
					if ( count > 0 )
						return this.GetChild( count - 1 );
					else
						return null;
				default:
					return null;
			}
		}

		/// <summary>
		/// Selects the accessible object.
		/// </summary>
		/// <param name="flags">An AccessibleSelection that indicates the selection flags.</param>
		public virtual void Select( AccessibleSelection flags )
		{
		}

		#endregion //Methods

		#region Properties

		/// <summary>
		/// Gets a Rectangle which represents the location and size of the accessible object, in screen coordinates.
		/// </summary>
		public virtual Rectangle Bounds
		{
			get { return Rectangle.Empty;}
		}

		/// <summary>
		/// Gets a string that indicates the default action of an accessible object.
		/// </summary>
		public virtual string DefaultAction
		{
			get { return null;}
		}

		/// <summary>
		/// Gets a string that describes the accessible object.
		/// </summary>
		public virtual string Description
		{
			get { return null;}
		}

		/// <summary>
		/// Gets a string that describes the help of an accessible object.
		/// </summary>
		public virtual string Help
		{
			get { return null;}
		}

		/// <summary>
		/// Gets a string that describes the keyboard shortcut of an accessible object.
		/// </summary>
		public virtual string KeyboardShortcut
		{
			get { return null;}
		}

		/// <summary>
		/// Gets or sets a string that defines the name of an accessible object.
		/// </summary>
		public virtual string Name
		{
			set 
			{
				this.accessibleName = value;
			}

			get 
			{ 
				return this.accessibleName;
			}
		}

		/// <summary>
		/// Gets an AccessibleObject that identifies the parent or container object relative to the current object.
		/// </summary>
		public virtual AccessibleObject Parent
		{
			get { return null; }
		}

		/// <summary>
		/// Gets an AccessibleRole that describes the role of an accessible object.
		/// </summary>
		public virtual AccessibleRole Role
		{
			get { return AccessibleRole.None; }
		}

		/// <summary>
		/// Gets an AccessibleStates that describes the current state of the accessible object.
		/// </summary>
		public virtual AccessibleStates State
		{
			get { return AccessibleStates.None; }
		}

		/// <summary>
		/// Gets or sets the value of an accessible object.
		/// </summary>
		public virtual string Value
		{
			set 
			{
				accessibleValue = value;
			}

			get
			{
				return this.accessibleValue;
			}
		} 

		#endregion //Properties

		/// <summary>
		/// Returns an <see cref="AccessibleObjectWrapper"/> given an <see cref="AccessibleObject"/>.
		/// </summary>
		/// <param name="accessibleObject"></param>
		/// <returns></returns>
		public static AccessibleObjectWrapper FromAccessibleObject( AccessibleObject accessibleObject )
		{
			if ( accessibleObject is UltraAccessibleObject )
			{
				return ( (UltraAccessibleObject)accessibleObject ).Wrapper;
			}
			else
				return null;
		}

		/// <summary>
		/// A simple wrapper for the wrapper's functionality.
		/// </summary>
		public class UltraAccessibleObject : AccessibleObject
		{
			/// <summary>
			/// The wrapper instance.
			/// </summary>
			private AccessibleObjectWrapper wrapper;

			/// <summary>
			/// Creates a <see cref="UltraAccessibleObject"/>.
			/// </summary>
			/// <param name="wrapper"></param>
			public UltraAccessibleObject( AccessibleObjectWrapper wrapper )
			{
				this.wrapper = wrapper;
			}

			/// <summary>
			/// A quick reference to the mashalling control's InvokeRequired property.
			/// </summary>
			private bool InvokeRequired
			{
				get
				{
                    Control marshallingControl = this.wrapper.MarshallingControl;
					// Without a marshalling control, every call runs on the calling thread.
					return marshallingControl != null && marshallingControl.InvokeRequired;
				}
			}

			/// <summary>
			/// Gets a reference to the wrapper.
			/// </summary>
			public AccessibleObjectWrapper Wrapper
			{
				get { return this.wrapper; }
			}

			#region Methods
			/// <summary>
			/// Performs the default action
			/// </summary>
			public override void DoDefaultAction()
			{
				// Each member below follows the same pattern. Off the UI thread it goes through
				// Control.Invoke, which blocks until the UI thread runs the call. This deadlocks
				// if the UI thread is waiting on the caller.
				if ( this.InvokeRequired )
					this.wrapper.MarshallingControl.Invoke( new System.Windows.Forms.MethodInvoker( this.wrapper.DoDefaultAction ) );
				else
					this.wrapper.DoDefaultAction();
			}

			/// <summary>
			/// Gets the child at the specified index.
			/// </summary>
			/// <param name="index">The desired index.</param>
			/// <returns>The child object at the specified index.</returns>
			public override AccessibleObject GetChild( int index )
			{
				if ( this.InvokeRequired )
					return this.wrapper.MarshallingControl.Invoke( new AccessibleObjectIntDelegate( this.wrapper.GetChild ), new object [] {index} ) as System.Windows.Forms.AccessibleObject;
				else
					return this.wrapper.GetChild( index );
			}

			/// <summary>
			/// Gets the count of child objects.
			/// </summary>
			/// <returns>The child object count.</returns>
			public override int GetChildCount()
			{
				if ( this.InvokeRequired )
					return (int)this.wrapper.MarshallingControl.Invoke( new IntDelegate( this.wrapper.GetChildCount ) );
				else
					return this.wrapper.GetChildCount();
			}

			/// <summary>
			/// Gets the child which has focus.
			/// </summary>
			/// <returns>An AccessibleObject, or null if not child has focus.</returns>
			public override AccessibleObject GetFocused()
			{
				if ( this.InvokeRequired )
					return this.wrapper.MarshallingControl.Invoke( new AccessibleObjectDelegate( this.wrapper.GetFocused ) ) as System.Windows.Forms.AccessibleObject;
				else
					return this.wrapper.GetFocused();
			}

			/// <summary>
			/// Gets help information about this accessible object.
			/// </summary>
			/// <param name="fileName">The path to the help file.</param>
			/// <returns>The help topic identifier.</returns>
			public override int GetHelpTopic( out string fileName )
			{
				if ( this.InvokeRequired )
				{
					// Control.Invoke cannot pass an out parameter back, so the file name comes
					// back in a one-element array filled by GetHelpTopicSynchronized.
					string [] stringArray = new string[1];
					int retVal = (int)this.wrapper.MarshallingControl.Invoke( new GetHelpTopicDelegate( this.GetHelpTopicSynchronized ), new object[] { stringArray } );
					fileName = stringArray[0];
					return retVal;
				}
				else
					return this.wrapper.GetHelpTopic( out fileName );
			}

			/// <summary>
			/// Gets the currently selected child.
			/// </summary>
			/// <returns>An AccessibleObject, or null if no child is selected.</returns>
			public override AccessibleObject GetSelected()
			{
				if ( this.InvokeRequired )
					return this.wrapper.MarshallingControl.Invoke( new AccessibleObjectDelegate( this.wrapper.GetSelected ) ) as System.Windows.Forms.AccessibleObject;
				else
					return this.wrapper.GetSelected();
			}

			/// <summary>
			/// Gets the child object identified at the specified coordinates (using screen coordinates).
			/// </summary>
			/// <param name="x">The x coordinate of the point to test.</param>
			/// <param name="y">The y coordinate of the point to test.</param>
			/// <returns>An AccessibleObject representing the child object.</returns>
			public override AccessibleObject HitTest( int x, int y )
			{
				if ( this.InvokeRequired )
					return this.wrapper.MarshallingControl.Invoke( new HitTestDelegate( this.wrapper.HitTest ), new object [] { x, y } ) as System.Windows.Forms.AccessibleObject;
				else
					return this.wrapper.HitTest( x, y );
			}

			/// <summary>
			/// Traverses to another accessible object.
			/// </summary>
			/// <param name="navdir">An AccessibleNavigation that indicates the desired location relative to this object.</param>
			/// <returns>An AccessibleObject.</returns>
			public override AccessibleObject Navigate( AccessibleNavigation navdir )
			{
				if ( this.InvokeRequired )
					return this.wrapper.MarshallingControl.Invoke( new NavigationDelegate( this.wrapper.Navigate ), new object [] { navdir } ) as System.Windows.Forms.AccessibleObject;
				else
					return this.wrapper.Navigate( navdir );
			}

			/// <summary>
			/// Selects the accessible object.
			/// </summary>
			/// <param name="flags">An AccessibleSelection that indicates the selection flags.</param>
			public override void Select( AccessibleSelection flags )
			{
				if ( this.InvokeRequired )
					this.wrapper.MarshallingControl.Invoke( new SelectDelegate( this.wrapper.Select ), new object [] { flags } );
				else
					this.wrapper.Select( flags );
			}

			#endregion //Methods

			#region Properties

			/// <summary>
			/// Gets a Rectangle which represents the location and size of the accessible object, in screen coordinates.
			/// </summary>
			public override Rectangle Bounds
			{
				get
				{
					if ( this.InvokeRequired )
						return (Rectangle)this.wrapper.MarshallingControl.Invoke( new RectangleDelegate( this.GetBounds ) );
					else
						return this.wrapper.Bounds;
				}
			}

			/// <summary>
			/// Gets a string that indicates the default action of an accessible object.
			/// </summary>
			public override string DefaultAction
			{
				get
				{
					if ( this.InvokeRequired )
						return (string)this.wrapper.MarshallingControl.Invoke( new StringGetDelegate( this.GetDefaultAction ) );
					else
						return this.GetDefaultAction();
				}
			}

			/// <summary>
			/// Gets a string that describes the accessible object.
			/// </summary>
			public override string Description
			{
				get
				{
					if ( this.InvokeRequired )
						return (string)this.wrapper.MarshallingControl.Invoke( new StringGetDelegate( this.GetDescription ) );
					else
						return this.wrapper.Description;
				}
			}

			/// <summary>
			/// Gets a string that describes the help of an accessible object.
			/// </summary>
			public override string Help
			{
				get
				{
					if ( this.InvokeRequired )
						return (string)this.wrapper.MarshallingControl.Invoke( new StringGetDelegate( this.GetHelp ) );
					else
						return this.wrapper.Help;
				}
			}

			/// <summary>
			/// Gets a string that describes the keyboard shortcut of an accessible object.
			/// </summary>
			public override string KeyboardShortcut
			{
				get
				{
					if ( this.InvokeRequired )
						return (string)this.wrapper.MarshallingControl.Invoke( new StringGetDelegate( this.GetKeyboardShortcut ) );
					else
						return this.wrapper.KeyboardShortcut;
				}
			}

			/// <summary>
			/// Gets or sets a string that defines the name of an accessible object.
			/// </summary>
			public override string Name
			{
				set 
				{
					if ( this.InvokeRequired )
						this.wrapper.MarshallingControl.Invoke( new StringSetDelegate( this.SetName ), new object [] {value} );
					else
						this.wrapper.Name = value;
				}

				get 
				{ 
					if ( this.InvokeRequired )
						return (string)this.wrapper.MarshallingControl.Invoke( new StringGetDelegate( this.GetName ) );
					else
						return this.wrapper.Name;
				}
			}

			/// <summary>
			/// Gets an AccessibleObject that identifies the parent or container object relative to the current object.
			/// </summary>
			public override AccessibleObject Parent
			{
				get
				{
					if ( this.InvokeRequired )
						return this.wrapper.MarshallingControl.Invoke( new AccessibleObjectDelegate( this.GetParent ) ) as System.Windows.Forms.AccessibleObject;
					else
						return this.wrapper.Parent;
				}
			}

			/// <summary>
			/// Gets an AccessibleRole that describes the role of an accessible object.
			/// </summary>
			public override AccessibleRole Role
			{
				get
				{
					if ( this.InvokeRequired )
						return (AccessibleRole)this.wrapper.MarshallingControl.Invoke( new IntDelegate( this.GetRole ) );
					else
						return this.wrapper.Role;
				}
			}

			/// <summary>
			/// Gets an AccessibleStates that describes the current state of the accessible object.
			/// </summary>
			public override AccessibleStates State
			{
				get
				{
					// The state travels across Invoke as an int and is cast back to the enum,
					// which keeps the flag bits.
					if ( this.InvokeRequired )
						return (AccessibleStates)this.wrapper.MarshallingControl.Invoke( new IntDelegate( this.GetState ) );
					else
						return this.wrapper.State;
				}
			}

			/// <summary>
			/// Gets or sets the value of an accessible object.
			/// </summary>
			public override string Value
			{
				set 
				{
					if ( this.InvokeRequired )
						this.wrapper.MarshallingControl.Invoke( new StringSetDelegate( this.SetValue ), new object [] {value} );
					else
						this.wrapper.Value = value;
				}

				get
				{
					if ( this.InvokeRequired )
						return (string)this.wrapper.MarshallingControl.Invoke( new StringGetDelegate( this.GetValue ) );
					else
						return this.wrapper.Value;
				}
			} 

			#endregion //Properties

			#region Synchronizer Methods
			/// <summary>
			/// Runs on the UI thread and copies the out value into the caller's array.
			/// </summary>
			private int GetHelpTopicSynchronized( string [] arr )
			{
				string fileName = null;
				int retVal = this.wrapper.GetHelpTopic( out fileName );
				arr[0] = fileName;
				return retVal;
			}

			private Rectangle GetBounds()
			{
				return this.wrapper.Bounds;
			}

			private string GetDefaultAction()
			{
				string action = this.wrapper.DefaultAction;

				if ( action == null )
					return null;

				if ( !this.wrapper.CanPerformDefaultAction )
					return null;

				return action;
			}

			private string GetDescription()
			{
				return this.wrapper.Description;
			}

			private string GetHelp()
			{
				return this.wrapper.Help;
			}

			private string GetKeyboardShortcut()
			{
				return this.wrapper.KeyboardShortcut;
			}

			private AccessibleObject GetParent()
			{
				return this.wrapper.Parent;
			}

			private int GetRole()
			{
				return (int)this.wrapper.Role;
			}

			private int GetState()
			{
				return (int)this.wrapper.State;
			}

			private string GetName()
			{
				return this.wrapper.Name;
			}

			private void SetName( string newName )
			{
				this.wrapper.Name = newName;
			}

			private string GetValue()
			{
				return this.wrapper.Value;
			}

			private void SetValue( string newValue )
			{
				this.wrapper.Value = newValue;
			}

			/// <summary>
			/// Delegate declarations.
			/// </summary>
			private delegate System.Windows.Forms.AccessibleObject AccessibleObjectIntDelegate( int index );
			/// <summary>
			/// Invoke needs a typed delegate for each signature used by the wrappers above.
			/// </summary>
			private delegate int GetHelpTopicDelegate( string [] stringArray );
			private delegate AccessibleObject AccessibleObjectDelegate();
			private delegate AccessibleObject HitTestDelegate( int x, int y );
			private delegate AccessibleObject NavigationDelegate( System.Windows.Forms.AccessibleNavigation navDir );
			private delegate void SelectDelegate( AccessibleSelection flags );
			private delegate Rectangle RectangleDelegate();
			private delegate string StringGetDelegate();
			private delegate void StringSetDelegate( string newValue );
			private delegate int IntDelegate();

			#endregion //Synchronizer Methods
		}
	}
}
