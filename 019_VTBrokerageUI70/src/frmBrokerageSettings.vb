Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' The brokerage settings: the brokers' table, edited in place in its grid, and the brokerage
''' options. GetValues hands back what OK confirmed.
''' </summary>
Public Class frmBrokerageSettings

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Brokerage Settings")
        chkConvertToStopMarket.Text = TL("Convert stop orders to stop market orders")
        chkAutoEnter.Text = TL("Enter trades automatically")
        chkAutoConnect.Text = TL("Connect on startup")
        chkIgnorePaperBrokerWarnings.Text = TL("Ignore paper broker warnings")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' colBrokers, colForexSpotCodes and colForexContributors are not shown: the brokers' table
    ''' holds what is set here of each broker.
    ''' </summary>
    Public Sub Initialize(ByVal colBrokers As IBrokerClientCollection, ByVal colForexSpotCodes As System.Collections.SortedList, ByVal colForexContributors As System.Collections.SortedList, ByVal dtBrokers As DataTable, _
                          ByVal bConvertToStopMarket As Boolean, ByVal bAutoEnter As Boolean, ByVal bAutoConnect As Boolean, ByVal bIgnorePaperBrokerWarnings As Boolean)
        grdBrokers.DataSource = dtBrokers
        chkConvertToStopMarket.Checked = bConvertToStopMarket
        chkAutoEnter.Checked = bAutoEnter
        chkAutoConnect.Checked = bAutoConnect
        chkIgnorePaperBrokerWarnings.Checked = bIgnorePaperBrokerWarnings
    End Sub

    Public Sub GetValues(ByRef dtBrokers As DataTable, ByRef bConvertToStopMarket As Boolean, ByRef bAutoEnter As Boolean, ByRef bAutoConnect As Boolean, ByRef bIgnorePaperBrokerWarnings As Boolean)
        grdBrokers.EndEdit()
        dtBrokers = CType(grdBrokers.DataSource, DataTable)
        bConvertToStopMarket = chkConvertToStopMarket.Checked
        bAutoEnter = chkAutoEnter.Checked
        bAutoConnect = chkAutoConnect.Checked
        bIgnorePaperBrokerWarnings = chkIgnorePaperBrokerWarnings.Checked
    End Sub

End Class
