/*
 * Holds the main window's menu handlers and its IVTEXE and INSMouseForm members. Init stores an
 * IVTMDIMain in the static modMain.goConverted, and each Click handler forwards to the matching
 * method on that shared object, so this class holds no menu logic of its own. Every handler wraps
 * its call in the same exception filter: it first records the exception in the Visual Basic Err
 * object, then asks modOTError.FilterNativeException whether to handle it, and on true logs it
 * with Err's number and description before clearing Err. MousePointer maps a stored pointer value
 * to a Windows Forms cursor on this form, while MouseIcon only holds a picture.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using VTBase70;

namespace VisualTrader70
{
	public partial class mdiMain : frmDirectX, mdiMain._mdiMain, INSMouseForm, IVTMDIMainUI, IVTEXE
	{
		/// <summary>
		/// Called from a when clause, so it runs while the filter is evaluated, before the stack
		/// unwinds and before any finally block runs. It returns true in every case, so within the
		/// &amp;&amp; it never stops the catch itself and leaves that choice to
		/// FilterNativeException alone.
		/// </summary>
		private static bool SetProjectErrorFilter(Exception exception)
		{
			// Fills Information.Err() from the exception. The catch bodies below read Err's Number
			// and Description for the log, so this call must come before the logging.
			ProjectData.SetProjectError(exception);
			return true;
		}

		public void mnuToolsInitializeDatafeed_Click(object eventSender, EventArgs eventArgs)
		{
			// Declared outside the try so that the filter and the catch body share one variable.
			// It starts empty, FilterNativeException fills it through ref, and the log appends it
			// after the managed stack trace.
			string text = string.Empty;
			// The when clause below runs left to right with a short-circuit &&.
			// SetProjectErrorFilter records the exception first, then Marshal.GetExceptionPointers
			// is read while the filter is still running, and FilterNativeException decides. If it
			// returns false, the catch body does not run, the exception leaves this handler, and
			// Err stays set.
			try
			{
				// All the work for this item runs on the shared core. If goConverted is null, the
				// NullReferenceException is thrown inside the try and takes the same filter and
				// logging path as any other error.
				modMain.goConverted.mnuToolsInitializeDatafeedClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				// Joins the managed stack trace and the native details under a fixed heading. For
				// example, a stack "at A" and a text "B" give "at A\r\n\r\nNATIVE EXCEPTION
				// INFO/STACK:\r\nB". If text is still empty, the log ends with the heading line.
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				// Resets Err after logging, so a later check of Err does not find this error
				// again.
				ProjectData.ClearProjectError();
			}
		}

		public void mnuToolsDisconnect_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// Neither eventSender nor eventArgs is passed on, so the core method learns only
				// that this item fired and not which control raised it.
				modMain.goConverted.mnuToolsDisconnectClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuToolsEnableGeometryServer_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// Enabling and disabling go to two separate core methods. This form keeps no
				// on/off flag, so any state lives behind goConverted.
				modMain.goConverted.mnuToolsEnableGeometryServerClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuToolsDisableGeometryServer_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the counterpart of the enable handler above. It uses the same filter, so
				// a failure while disabling is logged and does not leave this handler when the
				// filter accepts it.
				modMain.goConverted.mnuToolsDisableGeometryServerClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpManual_Click(object Sender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// Unlike the other handlers, this one uses Sender. The cast throws
				// InvalidCastException inside the try if Sender is not a ToolStripItem, and that
				// exception then goes through the same filter.
				ToolStripItem toolStripItem = (ToolStripItem)Sender;
				// The Tag of whichever item raised the click is converted to a string and passed
				// on. This lets one handler serve several menu items, each with its own Tag value.
				modMain.goConverted.mnuHelpManualClick(Conversions.ToString(toolStripItem.Tag));
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpContents_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards with no arguments, like most handlers here. The choice of what to
				// show is made entirely by the core method.
				modMain.goConverted.mnuHelpContentsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpIndicatorsSystems_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the same wrapper shape as the other handlers: only the core method name
				// differs, and errors follow the shared filter and log path.
				modMain.goConverted.mnuHelpIndicatorsSystemsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuWhatsNew_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// Forwards to the core. A failure that FilterNativeException accepts is logged and
				// cleared here, so the menu click ends quietly for the user.
				modMain.goConverted.mnuWhatsNewClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpTutorials_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// The core method receives no item data, so the core decides what the tutorials
				// item opens.
				modMain.goConverted.mnuHelpTutorialsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpVisualTraderHome_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// The same wrapper applies: the call, then the filter that records Err and
				// consults FilterNativeException.
				modMain.goConverted.mnuHelpVisualTraderHomeClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpTechnicalSupport_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core without arguments. Any error it lets escape is logged
				// with both the managed and the native stack.
				modMain.goConverted.mnuHelpTechnicalSupportClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpForum_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// The core does the work. This handler only adds the shared error filter around
				// the call.
				modMain.goConverted.mnuHelpForumClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpRegistration_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the forward to the core method for registration. No state on this form
				// changes here.
				modMain.goConverted.mnuHelpRegistrationClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpAbout_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// Forwards to the core. The final true passed to LogError is the same in every
				// handler of this form.
				modMain.goConverted.mnuHelpAboutClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestAllFullRun_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// The full and short runs are two separate core methods, and this form adds
				// nothing to either besides the error wrapper.
				modMain.goConverted.mnuTestAllFullRunClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestAllShortRun_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the short-run counterpart of the handler above, with an identical error
				// path.
				modMain.goConverted.mnuTestAllShortRunClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestAlerts_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// From here on, the test menu handlers each call one core method of matching name
				// and pass no arguments.
				modMain.goConverted.mnuTestAlertsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestChartBook_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's chart book test method.
				modMain.goConverted.mnuTestChartBookClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestCharting_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's charting test method. Errors that escape it are
				// logged by the shared filter.
				modMain.goConverted.mnuTestChartingClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestDataFeeds_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's data feed test method.
				modMain.goConverted.mnuTestDataFeedsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestSizing_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's sizing test method.
				modMain.goConverted.mnuTestSizingClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestSmoke_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's smoke test method.
				modMain.goConverted.mnuTestSmokeClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestFullTest_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's full test method, which is a separate core method
				// from the full run handled above.
				modMain.goConverted.mnuTestFullTestClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestTBOs_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's method for this test item.
				modMain.goConverted.mnuTestTBOsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestProfiles_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's profiles test method.
				modMain.goConverted.mnuTestProfilesClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestLocaleSetToInternational_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// No locale is set on this form. The change, if any, is made entirely by the core
				// method.
				modMain.goConverted.mnuTestLocaleSetToInternationalClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestLocaleResetToEnglish_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the counterpart of the international-locale handler and calls its own
				// separate core method.
				modMain.goConverted.mnuTestLocaleResetToEnglishClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestEditList_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's edit list test method.
				modMain.goConverted.mnuTestEditListClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestErrorHandlingSolved_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// The solved and unsolved error tests are separate core methods. Whatever error
				// the core lets escape comes back here and meets the filter like any other
				// exception.
				modMain.goConverted.mnuTestErrorHandlingSolvedClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestErrorHandlingUnsolved_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// If this core method throws, the exception is recorded in Err and then logged or
				// passed on, depending on FilterNativeException.
				modMain.goConverted.mnuTestErrorHandlingUnsolvedClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestErrorHandlingExchangeMgrSolved_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the exchange manager variant of the solved error test, using the same
				// wrapper.
				modMain.goConverted.mnuTestErrorHandlingExchangeMgrSolvedClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestErrorHandlingExchangeMgrUnSolved_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the exchange manager variant of the unsolved error test. Any escaping
				// error is handled by the same filter.
				modMain.goConverted.mnuTestErrorHandlingExchangeMgrUnSolvedClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestErrorHandlingGraphsSolved_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the graphs variant of the solved error test.
				modMain.goConverted.mnuTestErrorHandlingGraphsSolvedClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTestErrorHandlingGraphsUnsolved_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This is the graphs variant of the unsolved error test.
				modMain.goConverted.mnuTestErrorHandlingGraphsUnsolvedClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuTools_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// Runs when the Tools menu itself is clicked, before its items drop down.
				modMain.goConverted.mnuToolsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuToolsImportPriorSettings_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's method for importing earlier settings. Nothing is
				// read or written on this form.
				modMain.goConverted.mnuToolsImportPriorSettingsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuToolsOptions_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core's options method.
				modMain.goConverted.mnuToolsOptionsClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		public void mnuHelpDalrizaClub_Click(object eventSender, EventArgs eventArgs)
		{
			string text = string.Empty;
			try
			{
				// This forwards to the core method of matching name, which is the last of the menu
				// handlers.
				modMain.goConverted.mnuHelpDalrizaClubClick();
			}
			catch (Exception exception) when (SetProjectErrorFilter(exception) && modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref text))
			{
				modOTError.LogError(exception, Information.Err().Number, Information.Err().Description, exception.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + text, true);
				ProjectData.ClearProjectError();
			}
		}

		//***************************************************************************************
		//IVTEXE

		/// <summary>
		/// Keeps the application core for every handler of this window; it is set before
		/// CreateMainForm, so the form events that come with creating the window reach it.
		/// </summary>
		public void Init(IVTMDIMain oConverted)
		{
			// goConverted is a static member of modMain, so every handler here reads this one
			// value. A second call to Init replaces the earlier core for all of them.
			modMain.goConverted = oConverted;
		}

		/// <summary>
		/// The main window is this object itself.
		/// </summary>
		public IVTMDIMainUI CreateMainForm()
		{
			// Returns the same instance on each call, so no second window is built, and the
			// caller's IVTMDIMainUI and this IVTEXE are one object.
			return this;
		}

		//***************************************************************************************
		//INSMouseForm

		private enuMousePointers mnMousePointer = enuMousePointers.enuDefault;
		/// <summary>
		/// Starts null and is read only through the MouseIcon getter. Nothing in this class draws
		/// it or turns it into a cursor.
		/// </summary>
		private stdole.IPictureDisp moMouseIcon;

		/// <summary>
		/// Shows the pointer shape on this window. enuCustom would show MouseIcon, which has no
		/// Windows Forms cursor here, so it shows the default pointer.
		/// </summary>
		public enuMousePointers MousePointer
		{
			// Returns the value last assigned, not one derived from Cursor. Reading it back
			// therefore gives the requested value even where two values share a cursor.
			get => mnMousePointer;
			set
			{
				// The value is stored before the mapping, so setting enuCustom reads back as
				// enuCustom even while the form shows Cursors.Default.
				mnMousePointer = value;
				switch (value)
				{
					case enuMousePointers.enuArrow:
						Cursor = Cursors.Arrow;
						break;
					case enuMousePointers.enuCrossHair:
						Cursor = Cursors.Cross;
						break;
					case enuMousePointers.enuIBeam:
						Cursor = Cursors.IBeam;
						break;
					// Two values share one cursor here: enuSizePointer and enuSizeAll both show
					// SizeAll, and only the stored field can tell them apart afterwards.
					case enuMousePointers.enuSizePointer:
					case enuMousePointers.enuSizeAll:
						Cursor = Cursors.SizeAll;
						break;
					case enuMousePointers.enuSizeNESW:
						Cursor = Cursors.SizeNESW;
						break;
					case enuMousePointers.enuSizeNS:
						Cursor = Cursors.SizeNS;
						break;
					case enuMousePointers.enuSizeNWSE:
						Cursor = Cursors.SizeNWSE;
						break;
					case enuMousePointers.enuSizeWE:
						Cursor = Cursors.SizeWE;
						break;
					case enuMousePointers.enuUpArrow:
						Cursor = Cursors.UpArrow;
						break;
					// The wait cursor is set only through this form's Cursor property.
					// Application.UseWaitCursor and Cursor.Current are left untouched.
					case enuMousePointers.enuHourGlass:
						Cursor = Cursors.WaitCursor;
						break;
					case enuMousePointers.enuNoDrop:
						Cursor = Cursors.No;
						break;
					// The arrow with a busy sign, as opposed to the full wait cursor that
					// enuHourGlass shows.
					case enuMousePointers.enuArrowHourGlass:
						Cursor = Cursors.AppStarting;
						break;
					case enuMousePointers.enuArrowQuestion:
						Cursor = Cursors.Help;
						break;
					// Covers enuDefault and every value without a case of its own, so an unlisted
					// value never throws and shows the default cursor.
					default:
						Cursor = Cursors.Default;
						break;
				}
			}
		}

		/// <summary>
		/// Held for the window that takes over the pointer when a move is started here.
		/// </summary>
		public stdole.IPictureDisp MouseIcon
		{
			get => moMouseIcon;
			// Only stores the picture. Setting it does not touch Cursor, even when MousePointer
			// currently holds enuCustom.
			set => moMouseIcon = value;
		}
	}
}
