' Base for the program's application exceptions. It holds an error code read through ErrorCode and
' offers a shared helper that walks an exception's InnerException chain.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Public MustInherit Class CExceptionBase
    Inherits ApplicationException

#Region " Exception Handling "
	ReadOnly Property ErrorCode() As Integer
		Get
			Dim sNativeStackInfo As String = String.Empty

			Try
				Return mnErrorCode
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sNativeStackInfo), False)
			End Try
		End Get
	End Property
#End Region

#Region " Constants "
	Public Const ERROR_CODE_BASE As Int32 = &H80042710
#End Region

#Region " Member Variables "
	Private mnErrorCode As Integer
#End Region

	Protected Sub New()
	End Sub

	''' <summary>
	''' Passes the message and cause to ApplicationException so that GetInnerException can follow
	''' the chain.
	''' </summary>
	Protected Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
		MyBase.New(sMessage, oInnerException)
	End Sub

#Region " Helper Methods "
	'Common method used by all derived objects to get the inner most exception information
	Public Shared Function GetInnerException(ByVal e As Exception) As Exception
		Dim sNativeStackInfo As String = String.Empty

		' Recurses one level per wrapped exception and returns the first one that has no inner
		' exception, so an exception with none comes back as itself.
		Try
			If e.InnerException Is Nothing Then
				Return e
			Else
				Return GetInnerException(e.InnerException)
			End If
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
			' When the filter accepts the exception, it is logged, control leaves the Try and the
			' function returns Nothing.
			modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sNativeStackInfo), False)
		End Try
	End Function
#End Region

End Class
