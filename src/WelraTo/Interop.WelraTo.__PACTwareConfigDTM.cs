/*
 * Declares a dispatch-only COM interface with four callbacks: Change, Busy, Protocoll and
 * ConnectRequest. The delegates in the following files match these signatures one for one.
 */
namespace WelraTo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Because the interface is IDispatch-only, calls arrive through Invoke, so the DispId values,
    /// not the declaration order, bind each call.
    /// </summary>
    [Guid("CF55012A-985C-11D4-9515-0050DA5F994D"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FHidden), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface __PACTwareConfigDTM
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void Change();
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(2)]
        void Busy();
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void Protocoll([In] int typ, [MarshalAs(UnmanagedType.BStr), In] string data);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(4)]
        void ConnectRequest([Out, In] ref bool flag);
    }
}
