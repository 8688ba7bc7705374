/*
 * Declares a COM-imported class whose members have no managed bodies. Because the class carries
 * ComImport with a fixed GUID and every member is extern with InternalCall, the runtime forwards
 * each call to the registered COM object that the GUID identifies. Strings cross the boundary as
 * BSTRs, and the callback object is passed as an IDispatch pointer. Each operation is declared
 * twice: once as a public virtual member tagged with its dispatch ID, and once as an explicit
 * IMapInfo implementation. As a result, callers reach the same COM object whether they hold the
 * class or the interface.
 */
namespace MapInfo {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    using System.Reflection;
    
    
    /// <summary>
    ///MapInfoApplication Class wrapper for coclass MapInfo.MapInfoApplication
    ///</summary>
    [Guid("5EB864E5-13B3-4BA1-B21B-89945B6D6A0F")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    [DefaultMember("Name")]
    [TypeLibType(11)]
    public class MapInfoApplicationClass : DMapInfo, MapInfoApplication, IMapInfo {
        
        // DISPID: 1610678283
        [DispId(1610678283)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void Do(
                    [In()]
                    [MarshalAs(UnmanagedType.BStr)] string command);
        
        // DISPID: 1610678284
        [DispId(1610678284)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern string Eval(
                    [In()]
                    [MarshalAs(UnmanagedType.BStr)] string expression);
        
        // DISPID: 1610678285
        [DispId(1610678285)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void RunCommand(
                    [In()]
                    [MarshalAs(UnmanagedType.BStr)] string command);
        
        // DISPID: 1610678286
        [DispId(1610678286)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void RunMenuCommand(
                    [In()]
                    int id);
        
        // DISPID: 1610678287
        [DispId(1610678287)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern object DataObject(
                    [In()]
                    int windowID);
        
        // DISPID: 1610678288
        [DispId(1610678288)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void SetCallback(
                    [In()]
                    [MarshalAs(UnmanagedType.IDispatch)] object callbackobject);
        
        // Explicit IMapInfo interface methods implementation
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.Do([In()][MarshalAs(UnmanagedType.BStr)] string command);

        /// <summary>
        /// The result comes back as a BSTR converted to a managed string, so any numeric or logical
        /// value must be parsed by the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern string IMapInfo.Eval([In()][MarshalAs(UnmanagedType.BStr)] string expression);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.RunCommand([In()][MarshalAs(UnmanagedType.BStr)] string command);
        
        /// <summary>
        /// The menu identifier is passed by value as a plain 32-bit integer, with no marshaling
        /// attribute.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.RunMenuCommand([In()] int id);

        /// <summary>
        /// The return type is object, so callers must cast whatever the COM side hands back for the
        /// given window ID.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern object IMapInfo.DataObject([In()] int windowID);

        /// <summary>
        /// The marshaler exposes the argument to COM through IDispatch, so the supplied object must
        /// be reachable through that interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.SetCallback([In()][MarshalAs(UnmanagedType.IDispatch)] object callbackobject);
        
        /// <summary>
        /// Like the other properties below that declare only a getter, this one is read-only
        /// through the interface.
        /// </summary>
        extern object IMapInfo.Application {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        extern object IMapInfo.Parent {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// Name is the class's DefaultMember, so late-bound default-member access resolves to this
        /// property.
        /// </summary>
        extern string IMapInfo.Name {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        extern string IMapInfo.FullName {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        extern string IMapInfo.Version {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// Visible has both a getter and a setter. The setter's value is marked In, so it travels
        /// only from managed code to COM.
        /// </summary>
        extern bool IMapInfo.Visible {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [param: In()]
            set;
        }
        
        /// <summary>
        /// Unlike LastErrorMessage, the error code can also be written, for example to reset it
        /// before a call.
        /// </summary>
        extern int IMapInfo.LastErrorCode {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [param: In()]
            set;
        }
        
        /// <summary>
        /// The message has only a getter, so it is read-only through this interface.
        /// </summary>
        extern string IMapInfo.LastErrorMessage {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// MBApplications is returned as an untyped object and must be cast by the caller.
        /// </summary>
        extern object IMapInfo.MBApplications {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// ProductLevel is read as a plain integer, with no setter.
        /// </summary>
        extern int IMapInfo.ProductLevel {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// MIMapGen is returned as an untyped object with no setter.
        /// </summary>
        extern object IMapInfo.MIMapGen {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
    }
}
