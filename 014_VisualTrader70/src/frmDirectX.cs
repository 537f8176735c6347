// frmDirectX: a stand-in for the Direct3D window. DirectX is not to be had here, and the Direct3D
// window and device are a host renderer that is not rebuilt. This is a plain Windows Forms Form that
// lets the project's code run: it forwards its form events, tagged with its window id, to the
// application core (modMain.goConverted), and answers IWindowInfo for itself. It draws nothing.
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VTBase70;

namespace VisualTrader70
{
    /// <summary>
    /// mdiMain derives from this class, so the main window forwards the same events and answers
    /// IWindowInfo the same way as each chart window that mdiMain.CreateDirectXForm opens inside
    /// it.
    /// </summary>
    public class frmDirectX : Form, IWindowInfo
    {
        /// <summary>
        /// This is 0 until WindowID is set. CreateDirectXForm sets it before Show, so the window's
        /// first HandleCreated call to the core already carries the core's number.
        /// </summary>
        private short mnWindowID;
        /// <summary>
        /// This is set only by frmDirectX_FormClosed and never cleared. A caller that still holds
        /// the object can use IsFormClosed to tell a closed window from an open one.
        /// </summary>
        private bool mbFormClosed;

        /// <summary>
        /// The handlers are attached here, before any window handle exists. If they were attached
        /// later, HandleCreated could fire before its handler was in place, and the core would
        /// never get this window's handle.
        /// </summary>
        public frmDirectX()
        {
            base.HandleCreated += new EventHandler(frmDirectX_HandleCreated);
            base.Move += new EventHandler(frmDirectX_Move);
            base.Resize += new EventHandler(frmDirectX_Resize);
            base.DoubleClick += new EventHandler(frmDirectX_DoubleClick);
            base.MouseDown += new MouseEventHandler(frmDirectX_MouseDown);
            base.MouseMove += new MouseEventHandler(frmDirectX_MouseMove);
            base.MouseUp += new MouseEventHandler(frmDirectX_MouseUp);
            base.MouseWheel += new MouseEventHandler(frmDirectX_MouseWheel);
            base.MouseLeave += new EventHandler(frmDirectX_MouseLeave);
            base.KeyDown += new KeyEventHandler(frmDirectX_KeyDown);
            base.KeyPress += new KeyPressEventHandler(frmDirectX_KeyPress);
            // Closing is recorded in mbFormClosed only. Unlike the other events, it is not
            // forwarded to goConverted.
            base.FormClosed += new FormClosedEventHandler(frmDirectX_FormClosed);
        }

        /// <summary>
        /// Same filter helper as on mdiMain: loads the Err object before the native filter runs.
        /// </summary>
        private static bool RecordProjectError(Exception ex)
        {
            // The true result keeps the && chain going, so FilterNativeException alone decides
            // whether the catch body runs.
            ProjectData.SetProjectError(ex);
            return true;
        }

        /// <summary>
        /// Visual Basic's Button codes: 1 left, 2 right, 4 middle, added together when several are
        /// down.
        /// </summary>
        private static short MouseButtonCode(MouseButtons nButtons)
        {
            // This starts at 0, so a move with no button down sends 0. With left and right held,
            // the result is 1 | 2 = 3.
            short nButton = 0;
            if ((nButtons & MouseButtons.Left) != 0)
            {
                nButton = (short)(nButton | 1);
            }
            if ((nButtons & MouseButtons.Right) != 0)
            {
                nButton = (short)(nButton | 2);
            }
            if ((nButtons & MouseButtons.Middle) != 0)
            {
                nButton = (short)(nButton | 4);
            }
            return nButton;
        }

        /// <summary>
        /// Visual Basic's Shift codes: 1 Shift, 2 Ctrl, 4 Alt, added together.
        /// </summary>
        private static short ShiftCode(Keys nModifiers)
        {
            // Only the modifier flag bits are tested, and any key code also in the value is
            // ignored. With Ctrl and Shift held, the result is 1 | 2 = 3.
            short nShift = 0;
            if ((nModifiers & Keys.Shift) != 0)
            {
                nShift = (short)(nShift | 1);
            }
            if ((nModifiers & Keys.Control) != 0)
            {
                nShift = (short)(nShift | 2);
            }
            if ((nModifiers & Keys.Alt) != 0)
            {
                nShift = (short)(nShift | 4);
            }
            return nShift;
        }

        private void frmDirectX_HandleCreated(object eventSender, EventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                // While modMain.goConverted is null, the event is dropped without any call or log
                // entry. The same check opens every forwarding handler below.
                if (modMain.goConverted != null)
                {
                    // The native handle goes to the core as a 32-bit int, together with this
                    // window's id.
                    modMain.goConverted.HandleCreated(mnWindowID, Handle.ToInt32());
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                // This body runs only when FilterNativeException returns true. When it returns
                // false, the exception leaves the handler and goes to the Windows Forms message
                // loop that raised the event.
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                // Every handler in this class clears the VB error state after logging, so an Err
                // number from one event is never read by the next.
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_Move(object eventSender, EventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    // Move and Resize carry only the window id. The core reads the new position or
                    // size back through IWindowInfo if it needs it.
                    modMain.goConverted.FormMove(mnWindowID);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_Resize(object eventSender, EventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    modMain.goConverted.FormResize(mnWindowID);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_DoubleClick(object eventSender, EventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    modMain.goConverted.FormDblClick(mnWindowID);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// The core takes the mouse arguments by reference; what it writes back has no use for a
        /// mouse event that has already happened, so it is dropped.
        /// </summary>
        private void frmDirectX_MouseDown(object eventSender, MouseEventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    short nButton = MouseButtonCode(eventArgs.Button);
                    // MouseEventArgs has no modifier information, so the keys are read as they
                    // stand when the handler runs, not when the mouse event was queued.
                    short nShift = ShiftCode(Control.ModifierKeys);
                    // X and Y are client-area pixels, the same frame that IWindowInfo reports with
                    // ScaleLeft and ScaleTop at 0. A click 10 pixels right of the client's left
                    // edge gives fX = 10.
                    float fX = eventArgs.X;
                    float fY = eventArgs.Y;
                    // The by-reference values written back are discarded, because the event has
                    // already happened and nothing here reads them again.
                    modMain.goConverted.FormMouseDown(mnWindowID, ref nButton, ref nShift, ref fX, ref fY);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_MouseMove(object eventSender, MouseEventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    short nButton = MouseButtonCode(eventArgs.Button);
                    short nShift = ShiftCode(Control.ModifierKeys);
                    float fX = eventArgs.X;
                    float fY = eventArgs.Y;
                    modMain.goConverted.FormMouseMove(mnWindowID, ref nButton, ref nShift, ref fX, ref fY);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_MouseUp(object eventSender, MouseEventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    short nButton = MouseButtonCode(eventArgs.Button);
                    short nShift = ShiftCode(Control.ModifierKeys);
                    float fX = eventArgs.X;
                    float fY = eventArgs.Y;
                    modMain.goConverted.FormMouseUp(mnWindowID, ref nButton, ref nShift, ref fX, ref fY);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_MouseWheel(object eventSender, MouseEventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    // Unlike the other mouse events, the values go by value. Delta keeps the
                    // Windows Forms sign and size, for example 120 for one notch away from the
                    // user and -120 toward.
                    modMain.goConverted.FormMouseWheel(mnWindowID, MouseButtonCode(eventArgs.Button), ShiftCode(Control.ModifierKeys), eventArgs.Delta, eventArgs.X, eventArgs.Y);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_MouseLeave(object eventSender, EventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    // Only the window id is sent, because a leave has no position or buttons.
                    modMain.goConverted.FormMouseLeave(mnWindowID);
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// The key code goes by reference as in Visual Basic's KeyDown: set to 0 by the core, the
        /// key is handled and goes no further.
        /// </summary>
        private void frmDirectX_KeyDown(object eventSender, KeyEventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    // KeyCode strips the modifier bits. Shift+A gives 65, and the Shift appears
                    // only in nShift as 1.
                    short nKeyCode = (short)eventArgs.KeyCode;
                    // Key events carry their own modifiers, so eventArgs.Modifiers is used here
                    // instead of Control.ModifierKeys as in the mouse handlers.
                    short nShift = ShiftCode(eventArgs.Modifiers);
                    modMain.goConverted.FormKeyDown(mnWindowID, ref nKeyCode, ref nShift);
                    // Only a zero result is acted on. Any other key code the core writes back, and
                    // any change to nShift, has no effect.
                    if (nKeyCode == 0)
                    {
                        eventArgs.Handled = true;
                    }
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// As in Visual Basic's KeyPress: the core may change the character, or set it to 0 to
        /// swallow it.
        /// </summary>
        private void frmDirectX_KeyPress(object eventSender, KeyPressEventArgs eventArgs)
        {
            string exceptionDetails = string.Empty;
            try
            {
                if (modMain.goConverted != null)
                {
                    // The character is passed as its code, for example Enter as 13 and 'a' as 97.
                    short nKeyAscii = (short)eventArgs.KeyChar;
                    modMain.goConverted.FormKeyPress(mnWindowID, ref nKeyAscii);
                    if (nKeyAscii == 0)
                    {
                        eventArgs.Handled = true;
                    }
                    else
                    {
                        // A non-zero result replaces the typed character. If the core returns 65
                        // for a typed 'a', the form receives 'A'.
                        eventArgs.KeyChar = (char)nKeyAscii;
                    }
                }
            }
            catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
            {
                modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
                ProjectData.ClearProjectError();
            }
        }

        private void frmDirectX_FormClosed(object eventSender, FormClosedEventArgs eventArgs)
        {
            // Nothing is forwarded here. The flag is the only record that the form has closed.
            mbFormClosed = true;
        }

        //***************************************************************************************
        //IWindowInfo
        //Left, Top, Width, Height, Refresh and Close are the Form's own.

        int IWindowInfo.Handle => Handle.ToInt32();

        /// <summary>
        /// The scale is the client area in pixels, with 0,0 at its top left.
        /// </summary>
        int IWindowInfo.ScaleLeft => 0;

        /// <summary>
        /// This matches ScaleLeft, so the core's coordinates start at the client area's top left
        /// corner.
        /// </summary>
        int IWindowInfo.ScaleTop => 0;

        /// <summary>
        /// The scale follows the client area as it is now. A client area of 800 by 600 pixels gives
        /// ScaleWidth 800 and ScaleHeight 600, and these change after every resize.
        /// </summary>
        int IWindowInfo.ScaleWidth => ClientSize.Width;

        /// <summary>
        /// This is read fresh on each call, so it needs no update on Resize.
        /// </summary>
        int IWindowInfo.ScaleHeight => ClientSize.Height;

        /// <summary>
        /// MoveIt sets all four bounds in one call, so the form raises at most one Move and one
        /// Resize. Separate Left, Top, Width and Height assignments would each raise their own.
        /// </summary>
        public void MoveIt(int nLeft, int nTop, int nWidth, int nHeight)
        {
            // The values are outer bounds in pixels. For an MDI child they are relative to the
            // parent's child area, not the screen.
            SetBounds(nLeft, nTop, nWidth, nHeight);
        }

        /// <summary>
        /// 0 normal, 1 minimized, 2 maximized: the same numbers as FormWindowState.
        /// </summary>
        short IWindowInfo.WindowState
        {
            // A maximized window reads as 2.
            get => (short)WindowState;
            // The number is cast straight to FormWindowState. A value outside 0 to 2 is not a
            // defined state and is refused by the Form setter with an exception.
            set => WindowState = (FormWindowState)value;
        }

        /// <summary>
        /// The core's number for this window, passed with every event it forwards.
        /// </summary>
        public short WindowID
        {
            // This is read nowhere else in this class. Each event reads mnWindowID directly, so a
            // new id applies from the next event on.
            get => mnWindowID;
            // Setting this after the window is shown does not resend HandleCreated, so the core
            // only sees the new id on later events.
            set => mnWindowID = value;
        }

        /// <summary>
        /// This stays false until the FormClosed event has run, including while closing is still in
        /// progress or has been cancelled.
        /// </summary>
        public bool IsFormClosed => mbFormClosed;
    }
}
