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
    /// Used as the first clause of every catch filter so that the VB runtime's Err object is loaded
    /// with the exception before the filter asks for native details; it always returns true, so
    /// only the second clause decides whether the handler runs.
    /// </summary>
    private static bool RecordProjectError(Exception ex)
    {
        // SetProjectError runs inside the exception filter, that is, before the stack unwinds, so
        // Information.Err() in the handler body already holds this exception's number and
        // description.
        ProjectData.SetProjectError(ex);
        return true;
    }

    /// <summary>
    /// Every handler in this form has the same shape: one call into modMain.goConverted inside a
    /// try, and a filtered catch that logs the fault and clears the VB error state. A copy of the
    /// block for a new menu item has to keep both clauses of the filter and the ClearProjectError
    /// call.
    /// </summary>
    public void mnuTestErrorHandlingIndicatorSolved_Click(object eventSender, EventArgs eventArgs)
    {
        // Filled only by FilterNativeException through the ref parameter; stays empty when the
        // filter adds nothing, and the log then shows the native section header with nothing under
        // it.
        string exceptionDetails = string.Empty;
        try
        {
            // Any exception thrown here reaches the filter first. When FilterNativeException
            // returns false the catch is skipped, and the exception passes on to the caller with
            // the project error still set.
            modMain.goConverted.mnuTestErrorHandlingIndicatorSolvedClick();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            // Marshal.GetExceptionPointers only returns meaningful data while a filter is running,
            // which is why the native details are collected in the when clause and only joined
            // into the log text here.
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            // Reset so that a later reader of Information.Err() does not see this exception as a
            // current error after it has been handled.
            ProjectData.ClearProjectError();
        }
    }

    public void mnuTestErrorHandlingIndicatorUnsolved_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // Same filtered catch as the Solved variant; the two handlers differ only in which
            // goConverted entry point they call.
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
            // Each Solved and Unsolved pair of error-handling tests shares the wrapper, so the
            // logging path is identical whatever the called routine does with its own error.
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
    /// This is the only menu handler that reads its sender. One handler can therefore serve several
    /// menu items, and each item's caption tells the core which measurement to run.
    /// </summary>
    public void mnuTestMeasurementSpecific_Click(object Sender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // The cast throws InvalidCastException when the sender is not a ToolStripItem, for
            // example null or a control raised from somewhere else. That exception goes through
            // the same filter and logging as a failure in the test run itself.
            ToolStripItem _self = (ToolStripItem)Sender;
            // The caption is passed on unchanged, so renaming a menu item changes what the core is
            // asked to run.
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
    /// The timer handlers are private and are wired through the designer, unlike the public menu
    /// handlers. A fault that gets through the filter is still logged, and the timer keeps ticking
    /// because nothing here stops it.
    /// </summary>
    private void tmrEODUpdate_Tick(Object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // Runs on the UI thread on every tick. If one tick is still running when the next is
            // due, the next tick waits until this one returns.
            modMain.goConverted.tmrEODUpdateTimer();
        }
        catch (Exception ex) when (RecordProjectError(ex) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref exceptionDetails))
        {
            modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + exceptionDetails, true);
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Same wrapper as the EOD timer; this tick drives test runs through tmrTestingTimer.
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
    /// Order matters in this handler: the window position is saved before the core exit logic runs,
    /// because the exit path may close or dispose this form.
    /// </summary>
    public void mnuFileExit_Click(object eventSender, EventArgs eventArgs)
    {
        string exceptionDetails = string.Empty;
        try
        {
            // If saving the position throws, the try block is left and mnuFileExitClick never
            // runs, so the program does not exit on that click. The fault is logged when the
            // filter accepts it.
            modUtilityMain.goGlobals.goIni.SaveFormPosition(this);
            // Called last so that the form's current bounds are what ended up on disk.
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

    /// <summary>
    /// Backup, restore and reset of group locations are three separate entry points into the core.
    /// They share only the wrapper and do not share state here.
    /// </summary>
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

    /// <summary>
    /// A failed restore is logged and swallowed when the filter accepts it, so the menu click
    /// returns normally and the user sees only what LogError itself shows.
    /// </summary>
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

    /// <summary>
    /// Data settings and server settings are edited through separate core routines with the same
    /// error wrapper.
    /// </summary>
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
    /// Chart and list views are both opened through goConverted. This form keeps no view state of
    /// its own, so what happens when a view is already open is decided by the core.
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
}
