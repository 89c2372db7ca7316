/*
 * Wraps a raw window handle as an IWin32Window so that a WinForms dialog can be shown with that
 * window as its owner.
 */
using System;
using System.Windows.Forms;
using WelneVia;

namespace TimeCount
{
    public class WindowHandle : IWin32Window
    {
        IntPtr _hwnd;

        public WindowHandle(IntPtr h)
        {
            System.Diagnostics.Debug.Assert(IntPtr.Zero != h, "expected non-null window handle");
            _hwnd = h;
        }

        public IntPtr Handle
        {
            get
            {
                return _hwnd;
            }
        }
    }
}
