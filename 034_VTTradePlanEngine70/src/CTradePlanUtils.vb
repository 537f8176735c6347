Imports System
Imports VTBase70
Imports VTReportingEngine70
Imports VTBrokerageUI70
Imports VTUtility70
Imports VTBrokerageUtility70


Friend Class CTradePlanUtils

    Friend Shared ReadOnly Property TemplatePath() As String
        Get
            ' Ends in a backslash so a file name plus TemplateExtension can be appended directly.
            TemplatePath = AppPath & "\TradePlans\"
        End Get
    End Property

    Friend Shared ReadOnly Property TemplateExtension() As String
        Get
            TemplateExtension = ".ott"
        End Get
    End Property

    Friend Shared ReadOnly Property TemplateTableName() As String
        Get
            TemplateTableName = "TemplateData"
        End Get
    End Property

    ''' <summary>
    ''' Maps 0 to "A" through 25 to "Z". Any ID outside 0..25 throws IndexOutOfRangeException.
    ''' </summary>
    Friend Shared Function LegIDToAlpha(ByVal nLegID As Integer) As String

        'Returns a character of the alphabet based on the leg ID
        'which will uniquely identify that leg

        'A = 0, so return the 0 placed character 'A':
        Return "ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()(nLegID)

    End Function


    ''' <summary>
    ''' Returns -1 when oDP is Nothing, has no records, or the mode is not listed. Lab and Game use
    ''' the record found for the simulated market date instead of the last record.
    ''' </summary>
    Public Shared Function GetLastRec(ByVal oDP As CNSDPBase) As Integer

        ' Returns the record# of the last non-time adjusted record.
        '
        ' Arguments:
        '   oDP - Source data object (Any object based on CNSDPBase)

        If Not oDP Is Nothing Then
            If oDP.NumRec > 0 Then
                With goGlobals
                    Select Case .Mode
                        Case enuMode.REAL_MODE, enuMode.REPLAY_MODE, enuMode.SIMULATION_MODE
                            Return oDP.NumRec - 1
                        Case enuMode.LAB_MODE
                            Return oDP.FindRecordByDate(.LabMarketDate)
                        Case enuMode.GAME_MODE
                            Return oDP.FindRecordByDate(.GameMarketDate)
                    End Select
                End With
            End If
        End If
        Return -1
    End Function

    Public Shared Function GetOptionsNowDate() As Date

        With goGlobals

            ' Unlisted modes fall back to the wall-clock date. Only the date part is returned in
            ' every case.
            Select Case .Mode
                Case enuMode.REAL_MODE, enuMode.REPLAY_MODE, enuMode.SIMULATION_MODE
                    Return Now.Date
                Case enuMode.LAB_MODE
                    Return .LabMarketDate.Date
                Case enuMode.GAME_MODE
                    Return .GameMarketDate.Date
                Case Else
                    Return Now.Date
            End Select

        End With
    End Function

End Class
