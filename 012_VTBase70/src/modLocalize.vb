' Runs each message through TranslateString, which currently returns it unchanged, then turns the
' "\n" and "\t" escapes into CR/LF and tab and fills "%1", "%2"… placeholders from the arguments.
' Option Compare Text makes the escape replacements case-insensitive, while placeholders are
' matched with Binary compare.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Module modLocalize
	
	Public Function TL(ByVal sFormat As String, ByVal ParamArray asArguments() As Object) As String ' does token replacement
		
		Dim sNative As String = String.Empty
		
		Try
			sFormat = TranslateString((sFormat))
			sFormat = Replace(sFormat, "\n", vbCrLf)
			sFormat = Replace(sFormat, "\t", Chr(9))

			Dim iIndex As Integer
			' Goes from the last index down so "%10" is filled before "%1" could consume its
			' prefix; with no arguments UBound is -1 and nothing is replaced.
			For iIndex = UBound(asArguments) To 0 Step -1
				If asArguments(iIndex) Is Nothing Then
					sFormat = Replace(sFormat, "%" & iIndex + 1, "(nothing)", 1, -1, CompareMethod.Binary)
				Else
					sFormat = Replace(sFormat, "%" & iIndex + 1, asArguments(iIndex).ToString, 1, -1, CompareMethod.Binary)
				End If
			Next
			TL = sFormat

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNative)
			' If the filter returns True, the error is logged and TL returns Nothing; otherwise
			' the exception propagates to the caller.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Function
	
	Private Function TranslateString(ByVal sFormat As String) As String
		
		TranslateString = sFormat
		
	End Function
	
	Public Sub InitializeLocalization(ByVal sPath As String, ByVal sADOCNS As String)
		
		Dim sNative As String = String.Empty
		
		Try
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, False)
		End Try
	End Sub
End Module
