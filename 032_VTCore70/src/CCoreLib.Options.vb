Option Strict Off
Option Explicit On

Imports System.IO
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's options data: the data folder's store (001's goDBCD and goDBUpdates), the download
''' service (the OmniData stand-in over the price-data store) and the options data manager that
''' the process library asks for a symbol's option chain and IV history.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' Sets up the options data at start, once the price-data store is set.
    ''' </summary>
    Private Sub InitializeOptions()
        Dim sDataFolder As String = Path.Combine(msAppPath, "Data")
        Dim oManager As New FenreTec.COptionsDataManager

        FenreTec.modNSDataMain.goDBCD = New FenreTec.CDBCD(sDataFolder)
        FenreTec.modNSDataMain.goDBUpdates = New FenreTec.CDBUpdates(sDataFolder)
        goGlobals.goOmniDataDownload = New OmniData.COmniDataDownload(goGlobals.goLoadSave)
        oManager.Initialize(Path.Combine(sDataFolder, "Database"))
        goGlobals.goOptionsDataManager = oManager
    End Sub

    ''' <summary>
    ''' Ends the options data manager when the program closes.
    ''' </summary>
    Private Sub TerminateOptions()
        If goGlobals.goOptionsDataManager IsNot Nothing Then goGlobals.goOptionsDataManager.Terminate()
    End Sub

End Class
