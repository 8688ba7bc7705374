/*
 * Declares managed views of interfaces on an external COM server: a map-generation object with
 * view, render, export, search and table calls, plus collections, rows, fields, tables, search
 * results, globals and application objects. Every interface is ComImport and IUnknown-based, so
 * each call goes through its vtable slot in declaration order, not through its name or DispId.
 * Members typed as object hand back COM objects that callers cast to one of these interfaces; the
 * cast makes the runtime query the object for that interface. Collection Item calls and the row
 * indexer take their index as a VARIANT.
 */
namespace MapInfo
{
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Collection shape shared with IMBGlobals, IMIFields and IMIRows: Application, Parent, Count,
    /// Item, then the enumerator. Because binding is by vtable slot, adding, removing or reordering
    /// members shifts every later slot, and calls then land on the wrong native function.
    /// </summary>
    [ComImport, Guid("1D42EC64-7B28-11CE-B83D-00AA002C4F58"), DefaultMember("Item"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMBApplications
    {
        /// <summary>
        /// The DispIds count up from the first one in each interface. Read-write properties later
        /// in the file skip two ids, because each accessor takes its own slot.
        /// </summary>
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678274)]
        int Count { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The index is marshaled as a VARIANT (UnmanagedType.Struct), so a boxed int or string can
        /// be passed. The result comes back as object and must be cast by the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// DispId -4 is the standard id for the enumerator property, and FRestricted hides it from
        /// type-library browsers. C# code does not use it for foreach unless it is cast and
        /// enumerated by hand.
        /// </summary>
        [DispId(-4)]
        object _NewEnum { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// DefaultMember("Value") marks Value as the default member for late-bound callers; C# ignores
    /// it and needs the property name.
    /// </summary>
    [ComImport, Guid("1D42EC6A-7B28-11CE-B83D-00AA002C4F58"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), DefaultMember("Value")]
    public interface IMBGlobal
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678274)]
        string Name { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678275)]
        string Type { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// DispId 0 is the standard default-value id. The property has both accessors, so it fills
        /// two slots, getter first as declared.
        /// </summary>
        [DispId(0)]
        string Value
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            // The setter marshals the managed string as a BSTR.
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set;
        }
    }

    /// <summary>
    /// Same member layout as IMBApplications, so the same slot-order rule holds.
    /// </summary>
    [ComImport, DefaultMember("Item"), Guid("1D42EC68-7B28-11CE-B83D-00AA002C4F58"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMBGlobals
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678274)]
        int Count { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(-4)]
        object _NewEnum { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// Type, Width and DecimalPlaces are methods returning 16-bit integers, not properties.
    /// Changing them to properties or to int would alter the slot signatures that the native side
    /// expects.
    /// </summary>
    [ComImport, Guid("7BB760A0-735A-11CF-A5C4-444553540000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIField
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// A short is returned as a raw number; nothing here maps it to named values.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        short Type();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string Name();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        short Width();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        short DecimalPlaces();
    }

    /// <summary>
    /// Collection of field objects; items fetched through Item are cast to IMIField by the caller.
    /// </summary>
    [ComImport, DefaultMember("Item"), Guid("3D941700-735A-11CF-A5C4-444553540000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIFields
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678274)]
        int Count { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(-4)]
        object _NewEnum { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// The map generator holds view state (center, zoom, image size, coordinate mode) in read-write
    /// properties, and the methods below act on that state. The setters need to run before calls
    /// such as RenderMap or ZoomCenterMap for those calls to see the new values, since nothing here
    /// passes them as arguments.
    /// </summary>
    [ComImport, Guid("1D42EC6C-7B28-11CE-B83D-00AA002C4F58"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIMapGen
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// With no MarshalAs on it, the bool is marshaled as VARIANT_BOOL by default for COM
        /// interfaces. The same holds for LongLat.
        /// </summary>
        [DispId(1610678274)]
        bool SuppressDlgs
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] set;
        }
        /// <summary>
        /// The id jumps from ...274 to ...276 because SuppressDlgs' setter takes ...275. Each
        /// read-write property after this one follows the same two-step pattern.
        /// </summary>
        [DispId(1610678276)]
        bool LongLat
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] set;
        }
        /// <summary>
        /// Workspace and MBApp are write-only: each has a setter alone, takes one slot, and so
        /// their ids differ by one. Their values cannot be read back through this interface.
        /// </summary>
        [DispId(1610678278)]
        string Workspace { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(1610678279)]
        string MBApp { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// CenterX and CenterY are doubles. Their units depend on the server and are not fixed by
        /// this declaration.
        /// </summary>
        [DispId(1610678280)]
        double CenterX
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] set;
        }
        [DispId(1610678282)]
        double CenterY
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] set;
        }
        [DispId(1610678284)]
        double Zoom
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] set;
        }
        [DispId(1610678286)]
        int ImageWidth
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] set;
        }
        [DispId(1610678288)]
        int ImageHeight
        {
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get;
            [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [param: In] set;
        }
        /// <summary>
        /// Read-only int. This declaration does not define its meaning.
        /// </summary>
        [DispId(1610678290)]
        int Process { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Takes no arguments, so its result depends wholly on the properties set above.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ZoomCenterMap();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RenderMap();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ZoomMap([In] double ZoomFactor);
        /// <summary>
        /// Mouse positions are passed as ints. ClickCenterZoomMap adds a double zoom factor as a
        /// third argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ClickCenterMap([In] int MouseX, [In] int MouseY);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ClickCenterZoomMap([In] int MouseX, [In] int MouseY, [In] double ZoomFactor);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void MapGenHandler([In, MarshalAs(UnmanagedType.BStr)] string msg);
        /// <summary>
        /// Both arguments go out as BSTRs. ExportMapEX, at the end of the interface, takes the same
        /// two plus a third string, so it occupies its own later slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ExportMap([In, MarshalAs(UnmanagedType.BStr)] string filetype, [In, MarshalAs(UnmanagedType.BStr)] string filespec);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ClearCosmeticLayer();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SQLUnselectAll();
        /// <summary>
        /// The search calls return a plain object, which the caller casts, for example to
        /// IMISearchInfo, to reach its Rows and Fields.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object SearchPoint([In] double CenterPointX, [In] double CenterPointY);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object SearchRect([In] double x1, [In] double y1, [In] double x2, [In] double y2);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object SearchRadius([In] double CenterPointX, [In] double CenterPointY, [In] double radius);
        /// <summary>
        /// Unlike SearchRadius, which takes an explicit radius, this call takes a second point, so
        /// the distance between the two points stands in for the radius.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object SearchRadiusExt([In] double CenterPointX, [In] double CenterPointY, [In] double OuterPointX, [In] double OuterPointY);
        /// <summary>
        /// The table name is sent as a BSTR, and the result is cast by the caller, for example to
        /// IMITable.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object GetTable([In, MarshalAs(UnmanagedType.BStr)] string TableName);
        /// <summary>
        /// Longitude and Latitude are out parameters, so the caller passes two uninitialized
        /// doubles and reads them after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ScreenToMap([In] int x, [In] int y, out double Longitude, out double Latitude);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RefreshProperties();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ExportMapEX([In, MarshalAs(UnmanagedType.BStr)] string filetype, [In, MarshalAs(UnmanagedType.BStr)] string filespec, [In, MarshalAs(UnmanagedType.BStr)] string copyrightstr);
    }

    /// <summary>
    /// A row object whose indexer takes a VARIANT column index and returns the cell as a string.
    /// </summary>
    [ComImport, Guid("FBF6F280-72A1-11CF-A5C4-444553540000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIRow
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// IndexerName("Value") names the indexer Value in metadata, which matches the COM property
        /// name. C# callers still write row[index], and the index can be a boxed number or string.
        /// </summary>
        [IndexerName("Value"), DispId(1610678274)]
        string this[[In, MarshalAs(UnmanagedType.Struct)] object vIndex] { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Collection of row objects; each Item result is cast to IMIRow.
    /// </summary>
    [DefaultMember("Item"), ComImport, Guid("BEE95EA0-72A1-11CF-A5C4-444553540000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIRows
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678274)]
        int Count { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(-4)]
        object _NewEnum { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// IMISearchInfo and IMITable declare the same members in the same order, so both have the same
    /// slot layout under different interface ids.
    /// </summary>
    [ComImport, Guid("038E74A0-6D07-11CF-A5C4-444553540000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMISearchInfo
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678274)]
        string TableName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678275)]
        object Rows { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678276)]
        object Fields { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Rows and Fields return objects for the caller to cast to IMIRows and IMIFields.
    /// </summary>
    [ComImport, Guid("8F122420-7691-11CF-A5C4-444553540000"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMITable
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678274)]
        string TableName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678275)]
        object Rows { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678276)]
        object Fields { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// DefaultMember("Name") matches the DispId 0 on Name, which makes Name the default value for
    /// late-bound callers.
    /// </summary>
    [Guid("1D42EC66-7B28-11CE-B83D-00AA002C4F58"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), ComImport, DefaultMember("Name")]
    public interface IMapBasicApplication
    {
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(0)]
        string Name { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(1610678275)]
        string FullName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Returned as object; the caller casts it to IMBGlobals to use Count and Item.
        /// </summary>
        [DispId(1610678276)]
        object MBGlobals { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Do sends a command string with no result, while Eval sends an expression and returns its
        /// value as a string. Both marshal the text as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Do([In, MarshalAs(UnmanagedType.BStr)] string command);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string Eval([In, MarshalAs(UnmanagedType.BStr)] string expression);
    }
}
