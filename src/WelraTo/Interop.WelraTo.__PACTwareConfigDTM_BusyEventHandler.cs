/*
 * Parameterless delegate matching Busy (DispId 2) of __PACTwareConfigDTM.
 */
namespace WelraTo
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComVisible(false)]
    public delegate void __PACTwareConfigDTM_BusyEventHandler();
}
