/*
 * Forwards error-handling setup and queries to VTBase70.modOTError, each call inside the same
 * try/catch pattern. In each exception filter, SetProjectError first loads the exception into the
 * Visual Basic Err object, then FilterNativeException decides whether the exception is caught and
 * writes native exception details into sExceptionInfo. A caught exception is logged with its Err
 * number, description and combined stack details, after which Err is cleared. An exception the
 * filter rejects leaves the method unhandled.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VTBase70;

namespace VTInteractiveBrokers70
{
    [StandardModule]
    public static class modInteractiveBrokers
    {

        /// <summary>
        /// Runs inside the filters so Err is set before the catch body reads Err().Number and
        /// Description; returning true lets the &amp;&amp; go on to call FilterNativeException.
        /// </summary>
        private static bool SetProjectError(Exception ex)
        {
            ProjectData.SetProjectError(ex);
            return true;
        }

        public static void InitError(string sPath, string sLogFileName)
        {
            string sExceptionInfo = string.Empty;

            try
            {
                VTBase70.modOTError.InitError(sPath, sLogFileName);
            }
            catch (Exception lNetExceptionDummy) when (SetProjectError(lNetExceptionDummy) && VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref sExceptionInfo))
            {
                // Reached only when FilterNativeException returns true. The logged stack is the
                // managed trace followed by the native info the filter wrote into sExceptionInfo.
                VTBase70.modOTError.LogError(lNetExceptionDummy, Information.Err().Number, Information.Err().Description, lNetExceptionDummy.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + sExceptionInfo, false);
                // Resets Err after logging so a later Err() read does not report this error.
                ProjectData.ClearProjectError();
            }
        }

        public static bool ErrorOccurred()
        {
            string sExceptionInfo = string.Empty;
            // Stays false if the forwarded call throws and the exception is caught, so a caught
            // failure reads as no error.
            bool ErrorOccurredRet = default;

            try
            {
                ErrorOccurredRet = VTBase70.modOTError.ErrorOccurred();
            }
            catch (Exception ex) when (SetProjectError(ex) && VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref sExceptionInfo))
            {
                VTBase70.modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + sExceptionInfo, false);
                ProjectData.ClearProjectError();
            }

            return ErrorOccurredRet;
        }

        public static void AddFilterException(string sExceptionTypeName)
        {
            string sExceptionInfo = string.Empty;

            try
            {
                VTBase70.modOTError.AddFilterException(sExceptionTypeName);
            }
            catch (Exception ex) when (SetProjectError(ex) && VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref sExceptionInfo))
            {
                VTBase70.modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + sExceptionInfo, false);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Same as the one-argument overload, but also passes the error number through.
        /// </summary>
        public static void AddFilterException(string sExceptionTypeName, int nErrorNr)
        {
            string sExceptionInfo = string.Empty;

            try
            {
                VTBase70.modOTError.AddFilterException(sExceptionTypeName, nErrorNr);
            }
            catch (Exception ex) when (SetProjectError(ex) && VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ref sExceptionInfo))
            {
                VTBase70.modOTError.LogError(ex, Information.Err().Number, Information.Err().Description, ex.StackTrace + "\r\n\r\nNATIVE EXCEPTION INFO/STACK:\r\n" + sExceptionInfo, false);
                ProjectData.ClearProjectError();
            }
        }
    }
}
