/*
 * Wraps a raw window handle as an IWin32Window so WinForms can use it as a dialog owner.
 */
using System;
using System.Windows.Forms;


namespace Optimal
{
    public class WindowHandle : System.Windows.Forms.IWin32Window
    {
        public WindowHandle(System.IntPtr h)
        {
            _hwnd = h;
        }
        private IntPtr _hwnd;
        public IntPtr Handle
        {
            get { return _hwnd; }
        }
    }
}
