/*
 * Exposes a COM-created application object to .NET code: because of ComImport and the Guid, `new
 * MapInfoApplicationClass()` asks COM to create that class, and every extern member forwards its
 * call to the resulting COM object instead of running managed code. Callers pass strings to Do,
 * Eval and RunCommand, and get strings back from Eval. The properties can be reached only through
 * an IMapInfo reference. The command methods can be reached both on the class and through that
 * interface.
 */
namespace MapInfo
{
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// COM uses the Guid as the class identifier when it creates the object. DefaultMember names
    /// Name, which exists here only as the explicit IMapInfo.Name, so default-member access
    /// resolves to that property.
    /// </summary>
    [ComImport, ClassInterface((short) 0), TypeLibType((short) 11), DefaultMember("Name"), Guid("5EB864E5-13B3-4BA1-B21B-89945B6D6A0F")]
    public class MapInfoApplicationClass : DMapInfo, MapInfoApplication, IMapInfo
    {
        /// <summary>
        /// The DispId sets the dispatch identifier used when this member is called late-bound
        /// through IDispatch. The command text is marshalled as a BStr.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6001000b)]
        public virtual extern void Do([In, MarshalAs(UnmanagedType.BStr)] string command);
        /// <summary>
        /// The result comes back as a BStr marshalled into a .NET string, so the caller must
        /// convert any non-text value itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6001000c)]
        public virtual extern string Eval([In, MarshalAs(UnmanagedType.BStr)] string expression);
        /// <summary>
        /// The window identifier is a plain integer, and the result is an untyped object that the
        /// caller must cast.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6001000f)]
        public virtual extern object DataObject([In] int windowID);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6001000d)]
        public virtual extern void RunCommand([In, MarshalAs(UnmanagedType.BStr)] string command);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6001000e)]
        public virtual extern void RunMenuCommand([In] int id);
        /// <summary>
        /// The argument is marshalled as IDispatch, so the object passed in must be one that can be
        /// exposed to COM through that interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x60010010)]
        public virtual extern void SetCallback([In, MarshalAs(UnmanagedType.IDispatch)] object callbackobject);

        /// <summary>
        /// Explicitly implemented IMapInfo members are reachable only after casting the instance to
        /// IMapInfo, and they carry no DispId attribute here.
        /// </summary>
        extern object IMapInfo.Application
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        extern object IMapInfo.Parent
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        extern string IMapInfo.Name
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        extern string IMapInfo.FullName
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        extern string IMapInfo.Version
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Visible and LastErrorCode are the only properties with setters. Assigning either one
        /// passes the value on to the COM object.
        /// </summary>
        extern bool IMapInfo.Visible
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        extern int IMapInfo.LastErrorCode
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        extern string IMapInfo.LastErrorMessage
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        extern object IMapInfo.MBApplications
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// These repeat the public command methods for callers that hold an IMapInfo reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.Do([In, MarshalAs(UnmanagedType.BStr)] string command);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern string IMapInfo.Eval([In, MarshalAs(UnmanagedType.BStr)] string expression);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.RunCommand([In, MarshalAs(UnmanagedType.BStr)] string command);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.RunMenuCommand([In] int id);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern object IMapInfo.DataObject([In] int windowID);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        extern void IMapInfo.SetCallback([In, MarshalAs(UnmanagedType.IDispatch)] object callbackobject);

        /// <summary>
        /// ProductLevel and MIMapGen are read-only and, like the other interface properties, can be
        /// reached only through IMapInfo.
        /// </summary>
        extern int IMapInfo.ProductLevel
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }

        extern object IMapInfo.MIMapGen
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
            get;
        }
    }
}
