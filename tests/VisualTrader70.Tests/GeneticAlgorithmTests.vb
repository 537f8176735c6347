Imports System.Data.Common
Imports System.IO
Imports VTGeneticAlgorithmSolver70
Imports VTUtility70
Imports Xunit

Public Class GeneticAlgorithmTests

    ''' <summary>
    ''' A data set "Test" of 60 samples for both directions over three genes where only the first
    ''' decides: a long wins 10 where it is 0.5 or more (the upper of two intervals) and loses 10
    ''' below, a short the other way round; the other two are noise.
    ''' </summary>
    Private Shared Function NewDataSet() As CGeneticAlgorithm
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".mdb")
        Dim oRandom As New Random(7)
        Using oConn As New CADOConnection("Data Source=" & sFile)
            oConn.Open()
            oConn.ExecuteNonQuery("CREATE TABLE [Test_Data] ([SignalType] INTEGER, [ProfitLong] REAL, [ProfitShort] REAL, [APRLong] REAL, [APRShort] REAL, [BarsInTradeLong] INTEGER, [BarsInTradeShort] INTEGER, [SNRLong] REAL, [SNRShort] REAL, [ExcursionLong] REAL, [ExcursionShort] REAL, [WildersRiskLong] REAL, [WildersRiskShort] REAL, [VBATargetLong] REAL, [VBATargetShort] REAL, [Gene1] REAL, [Gene2] REAL, [Gene3] REAL)")
            For i As Integer = 0 To 59
                Using oCommand As DbCommand = oConn.Connection.CreateCommand()
                    oCommand.CommandText = "INSERT INTO [Test_Data] VALUES (0, @p0, -@p0, 1, 1, 5, 5, 1, 1, 1, 1, 1, 1, 1, 1, @p1, @p2, @p3)"
                    For Each oValue As Object In New Object() {If(i >= 30, 10, -10), i / 59, oRandom.NextDouble(), oRandom.NextDouble()}
                        Dim oParameter As DbParameter = oCommand.CreateParameter()
                        oParameter.ParameterName = "@p" & oCommand.Parameters.Count
                        oParameter.Value = oValue
                        oCommand.Parameters.Add(oParameter)
                    Next oValue
                    oCommand.ExecuteNonQuery()
                End Using
            Next i
        End Using
        Return New CGeneticAlgorithm With {.Name = "Test", .Path = sFile, .Genes = 3, .Iterations = 15, .Reinitialize = 5, .DontCare = True,
                                           .NoOfRules = 3, .Discretization = 2, .PopulationSize = 30, .MutationRate = 0.1F,
                                           .FitnessType = CGeneticAlgorithm.enuFitnessType.enuProfit, .RunFor = CGeneticAlgorithm.enuRunFor.enuBoth}
    End Function

    ''' <summary>
    ''' The best rule of a direction (its first in the rules table) as its genes' intervals, -1 where
    ''' a gene does not matter: "1 -1 -1".
    ''' </summary>
    Private Shared Function BestRule(ByVal oGA As CGeneticAlgorithm, ByVal sTable As String) As String
        Using oConn As New CADOConnection("Data Source=" & oGA.Path)
            oConn.Open()
            Dim oRow As DataRow = oConn.GetDataTable("SELECT * FROM [" & sTable & "] ORDER BY [Rule]", sTable).Rows(0)
            Return oRow("Gene1") & " " & oRow("Gene2") & " " & oRow("Gene3")
        End Using
    End Function

    <Fact>
    Public Sub TestRunFindsTheGeneThatDecidesForLongsAndShorts()
        Dim oGA As CGeneticAlgorithm = NewDataSet()

        CoreTests.RunThroughCore(Sub(oCore) Call New frmGARun().Run(oGA, New Integer() {0, 0, 0, 0}, False))

        Assert.Equal("1 -1 -1", BestRule(oGA, "Test_RulesLong"))
        Assert.Equal("0 -1 -1", BestRule(oGA, "Test_RulesShort"))
    End Sub

End Class
