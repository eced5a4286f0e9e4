/*
 * Sends a command to the WebBrowser's underlying ActiveX object by Visual Basic late binding,
 * passing a fixed text zoom value as its third argument.
 */
namespace Teldelix
{
    using System.Diagnostics;
    using System.Windows.Forms;

    using Microsoft.VisualBasic.CompilerServices;

    public class LateBinding
    {
        [DebuggerNonUserCode()]
        public static void FixBrowserTextSize (WebBrowser b)
        {
            object text_zoom = 2;
            // The final true tells LateCall to discard the call's return value.
            NewLateBinding.LateCall (b.ActiveXInstance, null, "ExecWB", new object[] {19, 2, text_zoom},
                                     null, null, null, true);
        }
    }
}
