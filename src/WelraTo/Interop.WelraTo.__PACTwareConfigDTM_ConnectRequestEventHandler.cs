/*
 * Matches ConnectRequest (DispId 4); flag is passed by reference, so handlers can set it.
 */
namespace WelraTo
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComVisible(false)]
    public delegate void __PACTwareConfigDTM_ConnectRequestEventHandler([Out, In] ref bool flag);
}
