/*
 * Connects the main window to the core. Menu clicks, timer ticks and Enter in the symbol box are
 * passed to modMain.goConverted, and the core calls back through the IVTMDIMainUI members to open
 * and close child chart windows, rebuild the Manuals and Measurements submenus, switch menus and
 * timers, set the caption, play sounds and convert sizes between scale units. The event handlers,
 * the two submenu builders and PlayWAVFile use one error path: the exception filter first records
 * the exception in the Visual Basic Err object, then lets modOTError.FilterNativeException decide
 * whether to catch it and add native details, and the catch block logs the error and clears Err.
 * Items built at run time carry what their clicks need: a file path in Tag, or a ProgID in Text.
 * The symbol box takes input two ways: real typing, where Enter submits it, and txtSymbolKeyPress,
 * which only edits its text. The sound player is the only state this code keeps from one call to
 * the next.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VTBase70;
using VTUtility70;

namespace VisualTrader70;

public partial class mdiMain : frmDirectX, IVTMDIMainUI
{
    /// <summary>
    /// Forms the first half of every exception filter in this file. It copies the exception into
    /// the Visual Basic Err object, so Err.Number and Err.Description are set before
    /// FilterNativeException runs and before the catch block reads them. Because it sits in a when
    /// clause, it and the Marshal.GetExceptionPointers call after it run before the stack unwinds,
    /// while the exception is still in flight.
    /// </summary>
    private static bool RecordProjectError(Exception ex)
    {
        ProjectData.SetProjectError(ex);
        // Returning true leaves the decision to the right side of the &&. If FilterNativeException
        // returns false, the exception leaves the handler with Err still set.
        return true;
    }

    /// <summary>
    /// Passes the click on unchanged and catches only what the filter accepts. exceptionDetails
    /// goes by ref into FilterNativeException, which can fill it before the catch block adds it
    /// under the native exception heading.
    /// </summary>
    public void mnuTestErrorHandlingIndicatorSolved_Click(object eventSender, EventArgs eventArgs)
    {
        // Declared outside the try block because a variable declared inside it would not be in
        // scope in the when clause or the catch block.
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingIndicatorSolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            // The logged text is the managed stack trace, two line breaks, a heading line and the
            // native details. The last argument is true here and in every handler, but PlayWAVFile
            // passes false.
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            // Clears Err after logging, so a later read of Err does not see this error again; the
            // handler then returns normally.
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// This handler and every one below it up to mnuViewReset_Click follow the pattern of the first
    /// and differ only in the goConverted method they call. The exceptions are
    /// mnuTestMeasurementSpecific_Click, which passes the item's caption; mnuFileExit_Click, which
    /// saves the window position first; and txtSymbol_KeyPress, which acts only on Enter.
    /// </summary>
    public void mnuTestErrorHandlingIndicatorUnsolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingIndicatorUnsolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingMeasureSolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingMeasureSolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingMeasureUnsolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingMeasureUnsolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingLoadSaveSolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingLoadSaveSolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingLoadSaveUnsolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingLoadSaveUnsolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingControlsSolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingControlsSolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingControlsUnsolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingControlsUnsolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingReportingEngineSolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingReportingEngineSolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingReportingEngineUnsolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestErrorHandlingReportingEngineUnsolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestExchangeInfo_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestExchangeInfoClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestFileMenus_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestFileMenusClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestGraphicalObjects_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestGraphicalObjectsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestIndicators_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestIndicatorsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestLinks_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestLinksClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestTransforms_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestTransformsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestMeasurementsAllShortRun_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestMeasurementsAllShortRunClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestMeasurementsAllFullRun_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestMeasurementsAllFullRunClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// The sender must be a ToolStripItem. InitializeTestMenus wires this handler to items whose
    /// Text is a ProgID, so that ProgID is what reaches mnuTestMeasurementSpecificClick.
    /// </summary>
    public void mnuTestMeasurementSpecific_Click(object Sender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // A sender of any other type throws InvalidCastException here. That exception takes
            // the same filter and log path as an error raised inside the called method.
            ToolStripItem _self = (ToolStripItem)Sender;
            // Text is read at click time, so if a caption is changed after InitializeTestMenus,
            // the new caption is what gets passed.
            modMain.goConverted.mnuTestMeasurementSpecificClick(_self.Text);
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestUserInterfaceRandom_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestUserInterfaceRandomClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestUserInterfaceSpecificRandom_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestUserInterfaceSpecificRandomClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestPageUpDown_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuTestPageUpDownClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Runs on the UI thread on each tick while tmrEODUpdate is enabled; EnableTimers and
    /// tmrEODUpdateEnabled switch it on and off. A caught error is logged and the timer stays
    /// enabled, so the next tick calls tmrEODUpdateTimer again.
    /// </summary>
    private void tmrEODUpdate_Tick(Object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.tmrEODUpdateTimer();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// EnableTimers does not touch tmrTesting. This handler runs only while tmrTestingEnabled has
    /// the timer on, at the period set through tmrTestingInterval.
    /// </summary>
    private void tmrTesting_Tick(Object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.tmrTestingTimer();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Of the ways this window can close, only this handler saves the window position; CloseMe and
    /// KillTheApp do not.
    /// </summary>
    public void mnuFileExit_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // The position is saved before the core's exit handling runs. If saving throws,
            // mnuFileExitClick is skipped and the error is logged instead.
            modUtilityMain.goGlobals.goIni.SaveFormPosition(this);
            modMain.goConverted.mnuFileExitClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuViewCheckSpeed_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewCheckSpeedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Enter in the symbol box hands its symbol to the core, which opens its chart.
    /// </summary>
    public void txtSymbol_KeyPress(object eventSender, KeyPressEventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // 13 is the carriage return that Enter produces. For any other key, Handled stays
            // false and the box edits its text as usual.
            if (eventArgs.KeyChar == (char)13)
            {
                // Marking Enter as handled stops the text box from processing that key any further
                // before the symbol is passed on.
                eventArgs.Handled = true;
                // The whole current text is passed on as it stands; this method does not clear or
                // trim it.
                modMain.goConverted.txtSymbolKeyPress(txtSymbol.Text);
            }
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// mnuFileImportDataVisible can hide this item.
    /// </summary>
    public void mnuFileImportData_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuFileImportDataClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuPrintReports_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuPrintReportsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuEditDataSettings_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuEditDataSettingsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuEditBackupGroupsLocation_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuEditBackupGroupsLocationClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuEditRestoreGroupsLocation_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuEditRestoreGroupsLocationClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuEditResetGroupsLocation_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuEditResetGroupsLocationClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuEditServerSettings_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuEditServerSettingsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Like the other View toggles below, this handler leaves the item's check mark alone; the
    /// matching Checked property is what sets it.
    /// </summary>
    public void mnuViewCharts_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewChartsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuViewList_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewListClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuViewList2_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewList2Click();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// The check mark is not changed here; mnuViewBrokerageChecked sets it.
    /// </summary>
    public void mnuViewBrokerage_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewBrokerageClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuViewPositions_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewPositionsClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuViewPlaybackFeature_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewPlaybackFeatureClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuViewPatternsFeature_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewPatternsFeatureClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    public void mnuViewReset_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            modMain.goConverted.mnuViewResetClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    //***************************************************************************************
    //IVTMDIMainUI METHODS

    public void CloseMe()
    {
        // Goes through the normal form close, so FormClosing handlers run, unlike with KillTheApp.
        Close();
    }

    /// <summary>
    /// The charts are the Direct3D windows that CreateDirectXForm opened inside this window.
    /// </summary>
    public void CloseAllFloatingCharts()
    {
        // MdiChildren returns an array, so closing a child inside the loop does not change what is
        // being iterated.
        foreach (Form oForm in MdiChildren)
        {
            // Child forms of any other type stay open. A subclass of frmDirectX also matches the
            // check and is closed.
            if (oForm is frmDirectX)
            {
                oForm.Close();
            }
        }
    }

    /// <summary>
    /// Opens a new Direct3D window inside this one, with the core's window id on every event it
    /// forwards.
    /// </summary>
    public IWindowInfo CreateDirectXForm(short nWindowID, string sTitle)
    {
        frmDirectX oForm = new frmDirectX();
        oForm.WindowID = nWindowID;
        oForm.Text = sTitle;
        // MdiParent is set before Show, so the form opens inside this window's child area rather
        // than as a separate top-level window.
        oForm.MdiParent = this;
        oForm.Show();
        // Returned as IWindowInfo, which frmDirectX implements; the same object can later be
        // passed to CloseForm.
        return oForm;
    }

    public void CloseForm(IWindowInfo oFrm)
    {
        // A null oFrm throws NullReferenceException here, and nothing in this method catches it.
        oFrm.Close();
    }

    public void KillTheApp()
    {
        // Ends the process at once with exit code 0 without closing this form. No FormClosing
        // handler runs, and the window position is not saved as it is in mnuFileExit_Click.
        Environment.Exit(0);
    }

    public IWindowInfo GetIWindowInfo()
    {
        // The main window is itself a frmDirectX, so it serves as its own IWindowInfo.
        return this;
    }

    /// <summary>
    /// This window holds no recent-file list, so there is nothing to update.
    /// </summary>
    public void UpdateRecentFileList(string sProfilePath)
    {
    }

    /// <summary>
    /// Only one of the two geometry server items shows: Disable while the server runs, Enable
    /// while it does not. This window has no Fulcrum, club or MoneyZone items for the other flags.
    /// </summary>
    public void UpdateMenuStatus(bool bGeometryServer, bool bFulcrum, bool bNClub, bool bMoneyZone)
    {
        // For example, with bGeometryServer true, Enable is hidden and Disable is shown; false
        // does the reverse. Exactly one of the pair is visible after each call.
        mnuToolsEnableGeometryServer.Visible = !bGeometryServer;
        mnuToolsDisableGeometryServer.Visible = bGeometryServer;
    }

    /// <summary>
    /// Puts one item under Help, Manuals for each file in the Manuals folder of the program's
    /// folder. Its caption is the file name and its Tag the path that mnuHelpManual_Click passes
    /// on. mnuHelpManual0 takes the first file, as the first element of the item array.
    /// </summary>
    public void InitializeManuals()
    {
        string exceptionDetails = string.Empty;
        try
        {
            // Items from an earlier call go first, so the list is rebuilt, not added to.
            for (int nIndex = mnuHelpManuals.DropDownItems.Count - 1; nIndex >= 0; nIndex--)
            {
                // Walking from the end keeps RemoveAt from shifting items the loop has not reached
                // yet. mnuHelpManual0 is kept because it remains the slot for the first file;
                // every other item under Manuals is removed, whatever created it.
                if (!ReferenceEquals(mnuHelpManuals.DropDownItems[nIndex], mnuHelpManual0))
                {
                    mnuHelpManuals.DropDownItems.RemoveAt(nIndex);
                }
            }

            // An empty array stands for a missing folder; the loop below then adds nothing and
            // both menu items end up hidden.
            string[] asFiles = new string[0];
            // Application.StartupPath is the executable's folder, so the list does not depend on
            // the current directory.
            string sFolder = System.IO.Path.Combine(Application.StartupPath, "Manuals");
            if (System.IO.Directory.Exists(sFolder))
            {
                // GetFiles returns every file in the folder, of any extension, but none from
                // subfolders. Its order is not fixed, which is why the sort follows.
                asFiles = System.IO.Directory.GetFiles(sFolder);
                // Sorts in ordinal, case-insensitive order. For example, Setup.pdf, charts.pdf and
                // Alerts.txt come out as Alerts.txt, charts.pdf, Setup.pdf, and that is the order
                // of the menu.
                Array.Sort(asFiles, StringComparer.OrdinalIgnoreCase);
            }

            for (int nIndex = 0; nIndex < asFiles.Length; nIndex++)
            {
                // For the first file the existing item, already in the menu, is reused; only the
                // later files create and add new items.
                ToolStripMenuItem oItem = mnuHelpManual0;
                if (nIndex > 0)
                {
                    oItem = new ToolStripMenuItem();
                    // The names run mnuHelpManual1, mnuHelpManual2 and so on, continuing from
                    // mnuHelpManual0.
                    oItem.Name = "mnuHelpManual" + Conversions.ToString(nIndex);
                    // New items are wired to mnuHelpManual_Click here; this method does not wire
                    // mnuHelpManual0.
                    oItem.Click += new EventHandler(mnuHelpManual_Click);
                    mnuHelpManuals.DropDownItems.Add(oItem);
                }
                // The caption drops the folder and the extension, so guide.pdf and guide.txt both
                // show as guide and differ only in their Tag paths.
                oItem.Text = System.IO.Path.GetFileNameWithoutExtension(asFiles[nIndex]);
                // Tag holds the full path exactly as GetFiles returned it.
                oItem.Tag = asFiles[nIndex];
            }
            // With no files, mnuHelpManual0 keeps its earlier caption and Tag but is hidden, and
            // so is the Manuals menu itself.
            mnuHelpManual0.Visible = asFiles.Length > 0;
            mnuHelpManuals.Visible = asFiles.Length > 0;
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// This window holds no symbol-list items, so there is nothing to fill.
    /// </summary>
    public void InitializeSymbolLists(bool bOmniScansInitialized)
    {
    }

    /// <summary>
    /// This window holds no profile items, so there is nothing to fill.
    /// </summary>
    public void InitializeProfileList()
    {
    }

    /// <summary>
    /// Puts one item under Test, Measurements for each ProgID, below the separator. Its caption is
    /// the ProgID, which mnuTestMeasurementSpecific_Click passes on.
    /// </summary>
    public void InitializeTestMenus(ref string[] asProgIDs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // Items from an earlier call go first, so the list is rebuilt, not added to.
            int nFirst = mnuTestMeasurements.DropDownItems.IndexOf(mnuTestMeasurementsSeparator) + 1;
            // nFirst is the position just after the separator, and every item from there on counts
            // as generated. For example, with three fixed items and the separator at index 3,
            // nFirst is 4, and items at index 4 are removed until only four remain. The separator
            // must be in this drop-down; otherwise IndexOf returns -1, nFirst becomes 0 and every
            // item is removed.
            while (mnuTestMeasurements.DropDownItems.Count > nFirst)
            {
                mnuTestMeasurements.DropDownItems.RemoveAt(nFirst);
            }

            // A null array adds nothing and leaves the separator hidden; the ref parameter is only
            // read, never assigned.
            if (asProgIDs != null)
            {
                foreach (string sProgID in asProgIDs)
                {
                    // Null and empty entries are skipped without leaving a gap in the numbering of
                    // the item names.
                    if (!string.IsNullOrEmpty(sProgID))
                    {
                        ToolStripMenuItem oItem = new ToolStripMenuItem();
                        // The suffix counts only the items added so far. For { "A", null, "B" }, A
                        // becomes mnuTestMeasurementSpecific0 and B becomes
                        // mnuTestMeasurementSpecific1.
                        oItem.Name = "mnuTestMeasurementSpecific" + Conversions.ToString(mnuTestMeasurements.DropDownItems.Count - nFirst);
                        oItem.Text = sProgID;
                        // Each rebuild creates new items, so each new item gets its own handler
                        // subscription.
                        oItem.Click += new EventHandler(mnuTestMeasurementSpecific_Click);
                        mnuTestMeasurements.DropDownItems.Add(oItem);
                    }
                }
            }
            // The separator shows only when at least one ProgID item follows it.
            mnuTestMeasurementsSeparator.Visible = mnuTestMeasurements.DropDownItems.Count > nFirst;
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Starts or stops the timers that keep the charts and data going. tmrTesting and tmrExit are
    /// left alone: they run only when their own Enabled properties ask for them.
    /// </summary>
    public void EnableTimers(bool bEnable)
    {
        // All five timers get the same value whatever their earlier state, so EnableTimers(true)
        // also restarts a timer that was switched off on its own through its property.
        tmrProcessCmds.Enabled = bEnable;
        tmrRender.Enabled = bEnable;
        tmrEODUpdate.Enabled = bEnable;
        tmrAnimation.Enabled = bEnable;
        tmrProcessSymbol.Enabled = bEnable;
    }

    /// <summary>
    /// Sets every menu and every item under it, so enabling again brings back the submenus too.
    /// This window has no Pro or EliteTrader items for the other two flags.
    /// </summary>
    public void EnableMenus(bool bEnable, bool bPro, bool bEliteTrader)
    {
        // Enabling here overrides earlier per-item settings such as
        // mnuToolsInitializeDatafeedEnabled and mnuToolsDisconnectEnabled. Those must be set again
        // after EnableMenus(true) if the items are to stay disabled.
        EnableMenuItems(mnuMain.Items, bEnable);
    }

    public void EnableMenusForLabmode(bool bEnable)
    {
        // Does the same as EnableMenus; lab mode gets no separate treatment in this window.
        EnableMenuItems(mnuMain.Items, bEnable);
    }

    /// <summary>
    /// Walks the menu tree depth first: each item is set, then the drop-down of each
    /// ToolStripMenuItem is walked. Separators and other non-menu items are set but have no
    /// drop-down to follow. Visible is never touched, so hidden items stay hidden.
    /// </summary>
    private void EnableMenuItems(ToolStripItemCollection oItems, bool bEnable)
    {
        foreach (ToolStripItem oItem in oItems)
        {
            oItem.Enabled = bEnable;
            if (oItem is ToolStripMenuItem)
            {
                EnableMenuItems(((ToolStripMenuItem)oItem).DropDownItems, bEnable);
            }
        }
    }

    // The caption the window starts with, the program's name.
    private string msCaption;

    /// <summary>
    /// The window's caption names the open profile; with none open it is the program's name
    /// alone.
    /// </summary>
    public void SetProfileCaption(string sProfile, string sProfilePath, bool bOpen)
    {
        // For example, with msCaption Trader and the profile Growth open, the caption becomes
        // Trader - Growth. When no profile is open, or the name is empty, the caption goes back to
        // msCaption alone.
        if (bOpen && !string.IsNullOrEmpty(sProfile))
        {
            Text = msCaption + " - " + sProfile;
        }
        else
        {
            Text = msCaption;
        }
    }

    //AUDIO
    private System.Media.SoundPlayer moSoundPlayer;

    /// <summary>
    /// Only one sound plays at a time. The player held in moSoundPlayer is stopped and disposed
    /// before a new one is created for sPath.
    /// </summary>
    public void PlayWAVFile(string sPath)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // Stopping first ends any sound still playing from the previous call before the field
            // is overwritten.
            StopWAVFile();
            moSoundPlayer = new System.Media.SoundPlayer(sPath);
            // Play returns without waiting for the sound to finish. If it throws, moSoundPlayer
            // already holds the new player, and the next PlayWAVFile or StopWAVFile call disposes
            // it.
            moSoundPlayer.Play();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            // Passes false as the last argument, where the menu and timer handlers pass true.
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, false);
            ProjectData.ClearProjectError();
        }
    }

    public void StopWAVFile()
    {
        // When no sound has been started, the field is null and the call does nothing.
        if (moSoundPlayer != null)
        {
            moSoundPlayer.Stop();
            moSoundPlayer.Dispose();
            // Setting the field to null makes a second call do nothing and keeps PlayWAVFile from
            // stopping a player that is already disposed.
            moSoundPlayer = null;
        }
    }

    //***************************************************************************************
    //IVTMDIMainUI PROPERTIES
    //The members whose names Form already uses are implemented explicitly.

    /// <summary>
    /// 0 normal, 1 minimized, 2 maximized: the same numbers as FormWindowState.
    /// </summary>
    int IVTMDIMainUI.WindowState
    {
        // For example, Maximized reads as 2, and setting 1 minimizes the window. The cast itself
        // does not check the range.
        get => (int)WindowState;
        set => WindowState = (FormWindowState)value;
    }

    /// <summary>
    /// Caption is this form's Text, the same property SetProfileCaption writes, so a caption set
    /// here is replaced on the next SetProfileCaption call.
    /// </summary>
    string IVTMDIMainUI.Caption
    {
        get => Text;
        set => Text = value;
    }

    void IVTMDIMainUI.Move(float fX, float fY)
    {
        // The values are pixels for Location. Math.Round rounds halves to even, so 10.5 gives 10
        // and 11.5 gives 12. The checked cast throws OverflowException for NaN or for values
        // outside the int range, and nothing here catches it.
        Location = new System.Drawing.Point(checked((int)Math.Round(fX)), checked((int)Math.Round(fY)));
    }

    void IVTMDIMainUI.Size(float fWidth, float fHeight)
    {
        // Uses the same rounding and overflow rule as Move, applied to the window's outer size.
        Size = new System.Drawing.Size(checked((int)Math.Round(fWidth)), checked((int)Math.Round(fHeight)));
    }

    /// <summary>
    /// The scale is the pixel area that holds the child windows, with 0,0 at its top left.
    /// </summary>
    float IVTMDIMainUI.ScaleLeft => 0f;

    /// <summary>
    /// Always 0, like ScaleLeft; coordinates start at the top-left corner of the child area.
    /// </summary>
    float IVTMDIMainUI.ScaleTop => 0f;

    /// <summary>
    /// Width and height are read from the current child area on every access, so they follow
    /// resizing.
    /// </summary>
    float IVTMDIMainUI.ScaleWidth => ChildArea().Width;

    float IVTMDIMainUI.ScaleHeight => ChildArea().Height;

    /// <summary>
    /// An MDI container hosts its child windows in an MdiClient control. Its ClientRectangle is in
    /// its own coordinates, so it starts at 0,0 and leaves out the menu strip and anything else
    /// docked around it. Without an MdiClient, the form's own client rectangle is used.
    /// </summary>
    private System.Drawing.Rectangle ChildArea()
    {
        foreach (Control oControl in Controls)
        {
            if (oControl is MdiClient)
            {
                return oControl.ClientRectangle;
            }
        }
        return ClientRectangle;
    }

    /// <summary>
    /// Horizontal conversions use the display's DpiX and the 120-twip character width.
    /// </summary>
    float IVTMDIMainUI.ScaleX(float fX, short nFromScale, short nToScale)
    {
        return ConvertScale(fX, nFromScale, nToScale, false);
    }

    /// <summary>
    /// Vertical conversions use DpiY and the 240-twip character height.
    /// </summary>
    float IVTMDIMainUI.ScaleY(float fY, short nFromScale, short nToScale)
    {
        return ConvertScale(fY, nFromScale, nToScale, true);
    }

    /// <summary>
    /// The scale codes are Visual Basic's ScaleMode numbers: 1 twips, 2 points, 3 pixels,
    /// 4 characters, 5 inches, 6 millimeters, 7 centimeters, 8 himetric. This window's own scale
    /// (0 user, 9 and 10 container) is pixels.
    /// </summary>
    private float ConvertScale(float fValue, short nFromScale, short nToScale, bool bVertical)
    {
        float fDpi;
        // A Graphics object is created on each call only to read the DPI, and the using block
        // disposes it at once.
        using (System.Drawing.Graphics oGraphics = CreateGraphics())
        {
            fDpi = bVertical ? oGraphics.DpiY : oGraphics.DpiX;
        }
        // The value is first turned into inches of the source unit, then into the target unit. For
        // example, at 96 dpi, 1440 twips from code 1 to code 3 gives 1440 / 1440 * 96 = 96 pixels,
        // and 3 characters across from code 4 to code 3 gives 3 / 12 * 96 = 24 pixels.
        return (float)(fValue / UnitsPerInch(nFromScale, bVertical, fDpi) * UnitsPerInch(nToScale, bVertical, fDpi));
    }

    /// <summary>
    /// Returns how many of the given unit make one inch. Pixels, codes 0, 9 and 10, and any code
    /// not listed fall to the default case and use the DPI passed in.
    /// </summary>
    private static double UnitsPerInch(short nScale, bool bVertical, float fDpi)
    {
        switch (nScale)
        {
            case 1:
                return 1440.0;
            case 2:
                return 72.0;
            case 4:
                // A character is 120 twips wide and 240 twips high.
                return bVertical ? 6.0 : 12.0;
            case 5:
                return 1.0;
            case 6:
                // 25.4 millimeters make an inch, so converting 254 from code 6 to code 5 gives 10
                // inches.
                return 25.4;
            case 7:
                return 2.54;
            case 8:
                // A himetric unit is a hundredth of a millimeter, so 2540 of them make an inch.
                return 2540.0;
            default:
                // The DPI comes from ConvertScale: DpiX or DpiY, depending on direction.
                return fDpi;
        }
    }

    //------------------------------------------------------
    //----SYMBOL FINDER
    //------------------------------------------------------

    /// <summary>
    /// A key typed elsewhere goes into the symbol box as if typed there: Backspace takes off the
    /// last character, a printable key is added at the end.
    /// </summary>
    public void txtSymbolKeyPress(short nKey)
    {
        // 8 is Backspace: it removes one character from the end and does nothing when the box is
        // empty.
        if (nKey == 8)
        {
            if (txtSymbol.TextLength > 0)
            {
                txtSymbol.Text = txtSymbol.Text.Substring(0, txtSymbol.TextLength - 1);
            }
        }
        else if (nKey >= 32)
        {
            // Codes from 32 up are added as the character with that code; for example, 65 adds A.
            // Other codes below 32, Enter among them, are dropped, so this path never submits the
            // symbol the way txtSymbol_KeyPress does.
            txtSymbol.AppendText(Conversions.ToString(Strings.ChrW(nKey)));
        }
        // Moving the caret to the end after either edit lets real typing continue from after the
        // new text.
        txtSymbol.SelectionStart = txtSymbol.TextLength;
        // Focus is requested only when the box can take it; a hidden or disabled box cannot be
        // focused.
        if (txtSymbol.Visible && txtSymbol.Enabled)
        {
            txtSymbol.Focus();
        }
    }

    public void txtSymbolMove(float fX, float fY)
    {
        // Uses the same rounding and overflow rule as IVTMDIMainUI.Move, applied to the box's
        // location within its parent.
        txtSymbol.Location = new System.Drawing.Point(checked((int)Math.Round(fX)), checked((int)Math.Round(fY)));
    }

    public void txtSymbolSize(float fWidth, float fHeight)
    {
        // Uses the same rounding and overflow rule, applied to the box's width and height.
        txtSymbol.Size = new System.Drawing.Size(checked((int)Math.Round(fWidth)), checked((int)Math.Round(fHeight)));
    }

    /// <summary>
    /// Only Visible changes; EnableMenus still sets Enabled on the hidden items.
    /// </summary>
    public bool mnuTestVisible
    {
        get => mnuTest.Visible;
        set => mnuTest.Visible = value;
    }

    public bool mnuFileImportDataVisible
    {
        get => mnuFileImportData.Visible;
        set => mnuFileImportData.Visible = value;
    }

    public bool mnuViewBrokerageChecked
    {
        get => mnuViewBrokerage.Checked;
        set => mnuViewBrokerage.Checked = value;
    }

    public bool mnuViewPositionsChecked
    {
        get => mnuViewPositions.Checked;
        set => mnuViewPositions.Checked = value;
    }

    public string mnuToolsInitializeDatafeedCaption
    {
        get => mnuToolsInitializeDatafeed.Text;
        set => mnuToolsInitializeDatafeed.Text = value;
    }

    /// <summary>
    /// EnableMenus also sets this item's Enabled, so whichever of the two runs last decides.
    /// </summary>
    public bool mnuToolsInitializeDatafeedEnabled
    {
        get => mnuToolsInitializeDatafeed.Enabled;
        set => mnuToolsInitializeDatafeed.Enabled = value;
    }

    /// <summary>
    /// As with the datafeed item, a later EnableMenus call overwrites this value.
    /// </summary>
    public bool mnuToolsDisconnectEnabled
    {
        get => mnuToolsDisconnect.Enabled;
        set => mnuToolsDisconnect.Enabled = value;
    }

    public bool mnuViewChartsChecked
    {
        get => mnuViewCharts.Checked;
        set => mnuViewCharts.Checked = value;
    }

    public bool mnuViewListChecked
    {
        get => mnuViewList.Checked;
        set => mnuViewList.Checked = value;
    }

    public bool mnuViewList2Checked
    {
        get => mnuViewList2.Checked;
        set => mnuViewList2.Checked = value;
    }

    public bool mnuViewPlaybackFeatureChecked
    {
        get => mnuViewPlaybackFeature.Checked;
        set => mnuViewPlaybackFeature.Checked = value;
    }

    public bool mnuViewPatternsFeatureChecked
    {
        get => mnuViewPatternsFeature.Checked;
        set => mnuViewPatternsFeature.Checked = value;
    }

    public bool mnuTestLocaleResetToEnglishChecked
    {
        get => mnuTestLocaleResetToEnglish.Checked;
        set => mnuTestLocaleResetToEnglish.Checked = value;
    }

    public bool mnuTestLocaleSetToInternationalChecked
    {
        get => mnuTestLocaleSetToInternational.Checked;
        set => mnuTestLocaleSetToInternational.Checked = value;
    }

    /// <summary>
    /// Setting Text here does not raise txtSymbol_KeyPress, so it never submits the symbol.
    /// </summary>
    public string txtSymbolText
    {
        get => txtSymbol.Text;
        set => txtSymbol.Text = value;
    }

    /// <summary>
    /// A disabled or hidden box is not focused by txtSymbolKeyPress, but that method still edits
    /// its text.
    /// </summary>
    public bool txtSymbolEnabled
    {
        get => txtSymbol.Enabled;
        set => txtSymbol.Enabled = value;
    }

    public bool txtSymbolVisible
    {
        get => txtSymbol.Visible;
        set => txtSymbol.Visible = value;
    }

    /// <summary>
    /// An OLE color, as Visual Basic 6 kept it: red in the low byte.
    /// </summary>
    public int txtSymbolBackColor
    {
        // For example, pure red reads as 255 and pure blue as 16711680. A system color such as
        // SystemColors.Window reads as an OLE system-color code rather than an RGB value.
        get => System.Drawing.ColorTranslator.ToOle(txtSymbol.BackColor);
        set => txtSymbol.BackColor = System.Drawing.ColorTranslator.FromOle(value);
    }

    /// <summary>
    /// EnableTimers also sets this switch and the render, EOD, animation and symbol timer switches
    /// below all at once, so whichever call comes last decides.
    /// </summary>
    public bool tmrProcessCmdsEnabled
    {
        get => tmrProcessCmds.Enabled;
        set => tmrProcessCmds.Enabled = value;
    }

    public bool tmrRenderEnabled
    {
        get => tmrRender.Enabled;
        set => tmrRender.Enabled = value;
    }

    public bool tmrEODUpdateEnabled
    {
        get => tmrEODUpdate.Enabled;
        set => tmrEODUpdate.Enabled = value;
    }

    /// <summary>
    /// Within this file, only this property switches tmrTesting; EnableTimers leaves it alone.
    /// </summary>
    public bool tmrTestingEnabled
    {
        get => tmrTesting.Enabled;
        set => tmrTesting.Enabled = value;
    }

    /// <summary>
    /// The getter converts whatever object Tag holds back to a string; the setter stores the string
    /// as it is.
    /// </summary>
    public string tmrTestingTag
    {
        get => Conversions.ToString(tmrTesting.Tag);
        set => tmrTesting.Tag = value;
    }

    /// <summary>
    /// A Windows Forms Timer rejects intervals below 1 with ArgumentOutOfRangeException, and that
    /// exception reaches the caller unhandled from here.
    /// </summary>
    public int tmrTestingInterval
    {
        get => tmrTesting.Interval;
        set => tmrTesting.Interval = value;
    }

    public bool tmrAnimationEnabled
    {
        get => tmrAnimation.Enabled;
        set => tmrAnimation.Enabled = value;
    }

    /// <summary>
    /// Has the same lower limit of 1 millisecond as tmrTestingInterval, with the exception reaching
    /// the caller in the same way.
    /// </summary>
    public int tmrRenderInterval
    {
        get => tmrRender.Interval;
        set => tmrRender.Interval = value;
    }

    public bool tmrProcessSymbolEnabled
    {
        get => tmrProcessSymbol.Enabled;
        set => tmrProcessSymbol.Enabled = value;
    }

    /// <summary>
    /// Within this file, only this property switches tmrExit; EnableTimers does not touch it.
    /// </summary>
    public bool tmrExitEnabled
    {
        get => tmrExit.Enabled;
        set => tmrExit.Enabled = value;
    }
}
