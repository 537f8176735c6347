' Declares a settings store initialized with a DAO database and a path, with typed save and load
' pairs for dates, strings, booleans, integers, singles and blobs keyed by section and item, plus
' INI file access by path. Every load takes a default argument. The Obsolete attribute makes the
' compiler warn wherever the interface is referenced from .NET code.
Option Strict On
Option Explicit On 
Imports Microsoft.Win32
Imports System.Runtime.InteropServices


<Obsolete("Please use CINI directly. INSINI is only meant to be used in VB60!"), Guid("B26EEA6C-D174-400C-9620-57E78EF0E959")> Public Interface INSINI
       Sub Initialize(ByVal oDB As DAO.Database, ByVal sPath As String)
       Sub DeleteSection(ByVal sSection As String)
	Sub DeleteItem(ByVal sSection As String, ByVal sItem As String)
	Sub Dispose()
	Sub SaveDate(ByVal sSection As String, ByVal sItem As String, ByVal dData As Date)
	Function LoadDate(ByVal sSection As String, ByVal sItem As String, ByVal dDefaultData As Date) As Date
	Sub SaveString(ByVal sSection As String, ByVal sItem As String, ByVal sData As String)
	Function LoadString(ByVal sSection As String, ByVal sItem As String, ByVal sDefaultData As String) As String
	Sub SaveBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bData As Boolean)
	Function LoadBoolean(ByVal sSection As String, ByVal sItem As String, ByVal bDefaultData As Boolean) As Boolean
	''' <summary>
	''' SaveLong and LoadLong use Integer, which is 32 bits in Visual Basic .NET, the same size as
	''' the VB6 Long.
	''' </summary>
	Sub SaveLong(ByVal sSection As String, ByVal sItem As String, ByVal nData As Integer)
	Function LoadLong(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultData As Integer) As Integer
	Sub SaveSingle(ByVal sSection As String, ByVal sItem As String, ByVal fData As Single)
	Function LoadSingle(ByVal sSection As String, ByVal sItem As String, ByVal fDefaultData As Single) As Single
	Sub SaveBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object)
	Function LoadBlob(ByVal sSection As String, ByVal sItem As String, ByVal oBlob As Object) As Object
	''' <summary>
	''' These four take a file path on each call instead of relying on the database given to
	''' Initialize.
	''' </summary>
	Sub SaveStringToIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sValue As String)
	Function LoadStringFromIniVB6(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
	Function LoadStringBooleanFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bDefault As Boolean) As Boolean
	Sub SaveStringBooleanToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal bNewValue As Boolean)
       Function CopyTableDataFromExternalDB(ByVal dbDest As DAO.Database, ByVal sTable As String, ByVal sSourceName As String, ByVal sSection As String) As Boolean
   End Interface
