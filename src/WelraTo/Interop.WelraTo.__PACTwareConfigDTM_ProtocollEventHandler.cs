/*
 * Matches Protocoll (DispId 3): an int typ and a BSTR string data.
 */
namespace WelraTo
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComVisible(false)]
    public delegate void __PACTwareConfigDTM_ProtocollEventHandler([In] int typ, [MarshalAs(UnmanagedType.BStr), In] string data);
}
