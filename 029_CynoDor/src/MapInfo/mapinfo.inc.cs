/*
 * Declares the COM interfaces that C# code uses to reach a native component through runtime
 * callable wrappers. One interface holds view settings: center, zoom, image size and flags. Its
 * methods take pixel coordinates, zoom factors, map coordinates or file specifications, and its
 * searches return results as objects. Other interfaces are read-only views over collections,
 * tables, rows and fields, plus an application object that takes command strings and expressions.
 * Each interface is imported with a fixed GUID and an IUnknown-based layout, and many results are
 * typed object, so callers cast them at run time.
 */
using System;

namespace MapInfo
{
    /// <summary>
    /// Collection contract. The GUID must match the native interface identifier exactly, because
    /// casting a COM object to this type queries the object for that identifier. With
    /// InterfaceIsIUnknown, calls go through vtable slots in declaration order, so reordering,
    /// inserting or removing members shifts every later call onto the wrong native entry.
    /// DefaultMember Item makes Item the default member for reflection and late-bound callers, but
    /// C# still needs an explicit Item(...) call, because Item is a method and not an indexer.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("1D42EC64-7B28-11CE-B83D-00AA002C4F58")]
    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMBApplications
    {
        /// <summary>
        /// Returned as a plain object, so its real interface is found only by a cast. The cast
        /// queries the native object at run time and throws InvalidCastException if that interface
        /// is not supported.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Also typed object; getting the owner's interface takes a run-time cast, as with
        /// Application.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Count and Item are the way to walk this collection from C#. The interface declares no
        /// GetEnumerator and does not derive from IEnumerable, so foreach cannot be used on it
        /// directly.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010002)]
        int Count { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The index is marshaled as a VARIANT (UnmanagedType.Struct). The marshaler picks the
        /// VARIANT type from the runtime type of the argument, so passing 1 sends an integer
        /// VARIANT and passing "a" sends a string VARIANT.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object Item([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object index);
        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM id that automation clients use to ask for an
        /// enumerator. FRestricted marks it as not meant for direct use from macro languages. From
        /// C# it is only a getter returning object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(-4)]
        object _NewEnum { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall), System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// One named setting. Name and Type are read-only strings, and Value can be both read and
    /// written. DefaultMember Value lets late-bound callers that use the object itself as a value
    /// reach Value.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("1D42EC6A-7B28-11CE-B83D-00AA002C4F58")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Reflection.DefaultMember("Value")]
    public interface IMBGlobal
    {
        /// <summary>
        /// Like every Application getter in this file, this returns an untyped object that has to
        /// be cast before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Untyped like Application; the concrete type of the owner is not fixed by this
        /// declaration.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Only a getter is declared, so assigning Name from C# is a compile error.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010002)]
        string Name { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// A string here, unlike IMIField.Type(), which is a method returning short. Code that
        /// handles both must not treat them as the same kind of value.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010003)]
        string Type { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// DispId 0 is the standard DISPID_VALUE and matches DefaultMember Value on the interface.
        /// The setter marshals the C# string as a BSTR. The getter also returns string, so a C#
        /// null can be passed in but any read yields whatever the native side returns.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0)]
        string Value { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
    }

    /// <summary>
    /// A collection with the same member list and order as IMBApplications but its own GUID. A cast
    /// therefore decides which of the two a native object supports, and one cannot stand in for the
    /// other even though their shapes match.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("1D42EC68-7B28-11CE-B83D-00AA002C4F58")]
    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMBGlobals
    {
        /// <summary>
        /// Untyped result; cast it before use, as with the other Application getters.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Use Count with Item to iterate. No GetEnumerator is declared, so foreach does not
        /// compile on this type.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010002)]
        int Count { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The index travels as a VARIANT chosen from the argument's runtime type, so an int and a
        /// string index reach the native side as different VARIANT kinds.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object Item([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object index);
        /// <summary>
        /// DISPID_NEWENUM slot, restricted from macro-language use; in C# only a getter returning
        /// object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(-4)]
        object _NewEnum { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall), System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// Field description exposed as four parameterless methods rather than properties, so C#
    /// callers must write Type(), Name(), Width() and DecimalPlaces() with parentheses. Unlike the
    /// collection interfaces, it declares no DefaultMember, Count or Item.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("7BB760A0-735A-11CF-A5C4-444553540000")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIField
    {
        /// <summary>
        /// Untyped; cast it to reach the object's members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Returns the field's type as a short, not a string or an enum, so callers compare raw
        /// numbers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Type();
        /// <summary>
        /// A method, not a property, so reflection or binding code that looks for a Name property
        /// on this interface will not find one.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        string Name();
        /// <summary>
        /// A short, so values above 32767 cannot be represented in this signature.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short Width();
        /// <summary>
        /// Also a short; it sits beside Width, and callers that format numeric cells use the two
        /// together.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short DecimalPlaces();
    }

    /// <summary>
    /// Fields collection with its own GUID. Its member order matches the other collections here,
    /// but only a successful cast proves a native object supports this identifier.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("3D941700-735A-11CF-A5C4-444553540000")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Reflection.DefaultMember("Item")]
    public interface IMIFields
    {
        /// <summary>
        /// Untyped; a cast is needed for any use beyond passing it along.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The upper bound for indexed access through Item; a loop over the collection reads Count
        /// and then calls Item once per position.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010002)]
        int Count { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Index marshaled as a VARIANT built from the argument's runtime type. The returned object
        /// still has to be cast to a field interface before its methods can be called.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object Item([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object index);
        /// <summary>
        /// Enumerator slot for automation clients; in C#, iterate with Count and Item instead.
        /// </summary>
        [System.Runtime.InteropServices.DispId(-4)]
        object _NewEnum { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall), System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// Map generator contract. Most of its read-write properties are separate getter and setter
    /// vtable calls, so setting CenterX, CenterY and Zoom issues three calls to the native object,
    /// one per property. Some properties are write-only, and Process is read-only. Members are
    /// bound by slot position, so new members may only be added where the native layout has them.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("1D42EC6C-7B28-11CE-B83D-00AA002C4F58")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIMapGen
    {
        /// <summary>
        /// Untyped; cast it to reach the object's members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// A bool without MarshalAs is marshaled as VARIANT_BOOL in COM interface calls, where true
        /// is -1 and false is 0, not as a one-byte value.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010002)]
        bool SuppressDlgs { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In] set; }
        /// <summary>
        /// Same VARIANT_BOOL marshaling as SuppressDlgs; both getter and setter are declared.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010004)]
        bool LongLat { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In] set; }
        /// <summary>
        /// Write-only: only a setter is declared, so reading Workspace from C# is a compile error.
        /// The value is marshaled as a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010006)]
        string Workspace { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        /// <summary>
        /// Write-only and marshaled as a BSTR like Workspace; C# cannot read it back through this
        /// interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010007)]
        string MBApp { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        /// <summary>
        /// CenterX and CenterY are separate double properties, so moving the center takes two
        /// setter calls, one per axis.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010008)]
        double CenterX { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In] set; }
        [System.Runtime.InteropServices.DispId(0x6001000a)]
        double CenterY { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In] set; }
        /// <summary>
        /// A double, so fractional zoom values pass through unchanged.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x6001000c)]
        double Zoom { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In] set; }
        /// <summary>
        /// ImageWidth and ImageHeight are 32-bit ints, matching the int pixel arguments that
        /// ClickCenterMap and ScreenToMap take.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x6001000e)]
        int ImageWidth { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In] set; }
        [System.Runtime.InteropServices.DispId(0x60010010)]
        int ImageHeight { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] [param: System.Runtime.InteropServices.In] set; }
        /// <summary>
        /// Read-only int; no setter is declared.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010012)]
        int Process { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Takes no arguments, so whatever it uses comes from properties already set on this
        /// object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ZoomCenterMap();
        /// <summary>
        /// Takes no arguments and returns nothing; no image or status comes back through this call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RenderMap();
        /// <summary>
        /// Takes one double, passed by value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ZoomMap([System.Runtime.InteropServices.In] double ZoomFactor);
        /// <summary>
        /// Takes pixel coordinates as ints rather than map coordinates. ScreenToMap takes the same
        /// kind of int pair and gives back two doubles.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ClickCenterMap([System.Runtime.InteropServices.In] int MouseX, [System.Runtime.InteropServices.In] int MouseY);
        /// <summary>
        /// Combines the two pixel ints of ClickCenterMap with the double factor of ZoomMap in one
        /// call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ClickCenterZoomMap([System.Runtime.InteropServices.In] int MouseX, [System.Runtime.InteropServices.In] int MouseY, [System.Runtime.InteropServices.In] double ZoomFactor);
        /// <summary>
        /// Passes one string, marshaled as a BSTR, and returns nothing.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void MapGenHandler([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string msg);
        /// <summary>
        /// Both strings are marshaled as BSTRs in the order filetype, then filespec; swapping the
        /// arguments compiles, since both are strings. ExportMapEX below takes the same two plus a
        /// third.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ExportMap([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string filetype, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string filespec);
        /// <summary>
        /// No arguments and no result.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ClearCosmeticLayer();
        /// <summary>
        /// No arguments and no result; it has no table name parameter.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SQLUnselectAll();
        /// <summary>
        /// Returns an untyped object. A cast of the result to a specific interface queries the
        /// native object and throws InvalidCastException if it is not supported.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object SearchPoint([System.Runtime.InteropServices.In] double CenterPointX, [System.Runtime.InteropServices.In] double CenterPointY);
        /// <summary>
        /// Takes two corner points as four doubles in x1, y1, x2, y2 order. The order is positional
        /// only, so SearchRect(0, 0, 10, 5) and SearchRect(0, 10, 0, 5) describe different
        /// rectangles.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object SearchRect([System.Runtime.InteropServices.In] double x1, [System.Runtime.InteropServices.In] double y1, [System.Runtime.InteropServices.In] double x2, [System.Runtime.InteropServices.In] double y2);
        /// <summary>
        /// A center point plus one double radius; the result is untyped like the other searches.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object SearchRadius([System.Runtime.InteropServices.In] double CenterPointX, [System.Runtime.InteropServices.In] double CenterPointY, [System.Runtime.InteropServices.In] double radius);
        /// <summary>
        /// Takes a second point instead of a radius number; both points are passed as doubles,
        /// center first.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object SearchRadiusExt([System.Runtime.InteropServices.In] double CenterPointX, [System.Runtime.InteropServices.In] double CenterPointY, [System.Runtime.InteropServices.In] double OuterPointX, [System.Runtime.InteropServices.In] double OuterPointY);
        /// <summary>
        /// The table name is marshaled as a BSTR, and the table comes back as an untyped object
        /// that has to be cast.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object GetTable([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string TableName);
        /// <summary>
        /// Longitude and Latitude are out parameters written by the native side and copied back
        /// after the call, so C# needs out at the call site, for example map.ScreenToMap(10, 20,
        /// out double lon, out double lat).
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ScreenToMap([System.Runtime.InteropServices.In] int x, [System.Runtime.InteropServices.In] int y, out double Longitude, out double Latitude);
        /// <summary>
        /// No arguments and no result.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RefreshProperties();
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ExportMapEX([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string filetype, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string filespec, [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string copyrightstr);
    }

    /// <summary>
    /// Row contract with one string indexer and no Count, so the valid index range has to come from
    /// elsewhere, such as a fields collection. Every cell comes back as a string whatever the
    /// field's type: a numeric cell arrives as text and must be parsed.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("FBF6F280-72A1-11CF-A5C4-444553540000")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMIRow
    {
        /// <summary>
        /// Untyped; cast it to reach the object's members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Untyped; cast it before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// IndexerName Value makes the compiler name the indexer property Value, so C# reads
        /// row[index] while reflection and other languages see a Value property. The index is
        /// marshaled as a VARIANT from the argument's runtime type. Only a getter is declared, so
        /// cells cannot be written.
        /// </summary>
        [System.Runtime.CompilerServices.IndexerName("Value")]
        [System.Runtime.InteropServices.DispId(0x60010002)]
        string this[[System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object vIndex] { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Rows collection with its own GUID and the same member order as the other collections in this
    /// file.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("BEE95EA0-72A1-11CF-A5C4-444553540000")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Reflection.DefaultMember("Item")]
    public interface IMIRows
    {
        /// <summary>
        /// Untyped; cast it before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Number of rows available through Item; iterate with Count and Item, because foreach is
        /// not available.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010002)]
        int Count { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The index is a VARIANT built from the argument's runtime type. The returned row is an
        /// untyped object, so callers cast it before using its indexer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object Item([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object index);
        /// <summary>
        /// Enumerator slot for automation clients; in C# it is just a getter returning object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(-4)]
        object _NewEnum { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall), System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)] get; }
    }

    /// <summary>
    /// Result description with a table name and untyped Rows and Fields. It has the same members in
    /// the same order as IMITable but a different GUID, so an object that supports one need not
    /// support the other.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("038E74A0-6D07-11CF-A5C4-444553540000")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMISearchInfo
    {
        /// <summary>
        /// Untyped; cast it before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Read-only string marshaled back from the native side.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010002)]
        string TableName { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Rows and Fields are typed object, so reaching rows or fields means a run-time cast of
        /// each.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010003)]
        object Rows { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010004)]
        object Fields { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Table contract whose shape matches IMISearchInfo; a cast to this type succeeds only if the
    /// native object supports this GUID.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("8F122420-7691-11CF-A5C4-444553540000")]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMITable
    {
        /// <summary>
        /// Untyped; cast it before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010002)]
        string TableName { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Untyped; the collection has to be cast before Count or Item can be called.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010003)]
        object Rows { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Also untyped; reaching fields means a run-time cast.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010004)]
        object Fields { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Application contract whose DefaultMember Name matches DispId 0 on Name. It exposes a
    /// collection object and two string entry points: Do, which returns nothing, and Eval, which
    /// returns a string.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.Guid("1D42EC66-7B28-11CE-B83D-00AA002C4F58")]
    [System.Reflection.DefaultMember("Name")]
    public interface IMapBasicApplication
    {
        /// <summary>
        /// Untyped; cast it before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010000)]
        object Application { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        [System.Runtime.InteropServices.DispId(0x60010001)]
        object Parent { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// DispId 0 is DISPID_VALUE, so late-bound callers that use the object itself as a value
        /// get this string; it is read-only.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0)]
        string Name { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Read-only string; no setter is declared.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010003)]
        string FullName { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Returned as object; a cast is needed before its Count or Item can be used.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0x60010004)]
        object MBGlobals { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Sends one command string, marshaled as a BSTR, and returns nothing, so no value comes
        /// back to the caller; Eval is the member that returns a string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Do([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string command);
        /// <summary>
        /// The managed return type is string whatever the expression produces, so numeric results
        /// come back as text and must be parsed by the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        string Eval([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string expression);
    }
}
