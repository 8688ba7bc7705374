/*
 * Declares an imported COM dispatch interface with five read-only properties: Application, Parent,
 * TableName, Rows and Fields.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace MapInfo
{
    /// <summary>
    /// ComImport with InterfaceIsIDispatch means calls go through IDispatch using the DispIds
    /// below, so the Guid and the ids must match the COM type library.
    /// </summary>
    [Guid("038E74A1-6D07-11CF-A5C4-444553540000")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface DMISearchInfo 
    {
        /// <summary>
        /// Properties typed as object return COM objects that callers cast or use late-bound; only
        /// TableName comes back as a string.
        /// </summary>
        [DispId(1610678272)]
        object Application { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [DispId(1610678272)] get; }
        
        [DispId(1610678273)]
        object Parent { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [DispId(1610678273)] get; }
        
        [DispId(1610678274)]
        string TableName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [DispId(1610678274)] get; }
        
        [DispId(1610678275)]
        object Rows { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [DispId(1610678275)] get; }
        
        [DispId(1610678276)]
        object Fields { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [DispId(1610678276)] get; }
    }
}
