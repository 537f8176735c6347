Option Strict On
Option Explicit On

Imports System.Data.Common
Imports VTUtility70

''' <summary>
''' The genetic algorithm that frmGARun runs: it learns trading rules over the genes of a data set,
''' the columns Gene1 to GeneN of the table [Name_Data] in the database at Path. A rule gives each
''' gene of a direction one of Discretization intervals of its range, or -1 where the gene does not
''' matter (DontCare); a sample fits a rule when each gene falls into the rule's interval. A rule's
''' fitness (FitnessType) is taken over the samples it fits. The best rules that meet the minimum
''' requirements (NoOfRules at most) are kept in the rules table, each iteration's average fitness
''' and number of rules in the info table, the genes' ranges in the grid table; one of each for the
''' longs and for the shorts. Errors pass up to the caller, whose handlers log them.
''' </summary>
Public Class CGeneticAlgorithm

    Public Enum enuRunFor
        enuLongs
        enuShorts
        enuBoth
    End Enum

    Public Enum enuFitnessType
        enuProfit
        enuAPR
        enuHitRate
        enuSNR
        enuExcursion
        enuWildersRisk
        enuOmniLanguage
    End Enum

    ''' <summary>
    ''' The directions a gene, or a sample (the data set's SignalType column), is used for.
    ''' </summary>
    Public Enum enuSignalType
        enuDontCareSignalType = 0
        enuLongSignalType = 1
        enuShortSignalType = 2
    End Enum

    ''' <summary>
    ''' The data set: its samples are the table [Name_Data] of the database file Path, with Genes
    ''' genes.
    ''' </summary>
    Public Property Name As String
    Public Property Path As String
    Public Property Genes As Integer
    ''' <summary>
    ''' The run: Iterations iterations (or until stopped, when Manual), the rules behind the good
    ''' ones made random again every Reinitialize iterations, for the directions of RunFor.
    ''' </summary>
    Public Property Iterations As Integer
    Public Property Manual As Boolean
    Public Property Reinitialize As Integer
    Public Property RunFor As enuRunFor
    ''' <summary>
    ''' The population: PopulationSize rules, of which NoOfRules at most are kept; genes in
    ''' Discretization intervals, that may not matter when DontCare; each gene of a child made
    ''' random with the probability MutationRate (0 to 1).
    ''' </summary>
    Public Property PopulationSize As Integer
    Public Property NoOfRules As Integer
    Public Property Discretization As Integer
    Public Property DontCare As Boolean
    Public Property MutationRate As Single
    Public Property FitnessType As enuFitnessType
    ''' <summary>
    ''' The minimum requirements of a rule that is kept (each where enabled; the reward to risk
    ''' where above 0). A hit for the hit rate is a trade of more than ConstraintMinHRProfit.
    ''' </summary>
    Public Property ConstraintMinProfitEnabled As Boolean
    Public Property ConstraintMinProfit As Single
    Public Property ConstraintMinAPREnabled As Boolean
    Public Property ConstraintMinAPR As Single
    Public Property ConstraintMinRewardRisk As Single
    Public Property ConstraintMinHitsEnabled As Boolean
    Public Property ConstraintMinHits As Integer
    Public Property ConstraintMinHitRateEnabled As Boolean
    Public Property ConstraintMinHitRate As Single
    Public Property ConstraintMinHRProfit As Single
    Public Property ConstraintMinNumActiveGenes As Integer
    ''' <summary>
    ''' How the data set was made, shown by the run window: Automatic settings; the samples of the
    ''' backtest period, or (DataPeriod) of BarsPriorTo bars before LastDate.
    ''' </summary>
    Public Property Automatic As Boolean
    Public Property DataPeriod As Boolean
    Public Property BarsPriorTo As Integer
    Public Property LastDate As Date

    Private Shared ReadOnly moRandom As New Random
    ''' <summary>
    ''' Rules by genes (the interval of each gene, -1 where it does not matter), the good ones
    ''' (mnGoodRules) first.
    ''' </summary>
    Private manPopulation(,) As Integer
    Private mafFitness() As Single
    Private manHits() As Integer
    Private mabGood() As Boolean
    Private mnGoodRules As Integer
    Private mafGridMin() As Single
    Private mafGridMax() As Single

    ''' <summary>
    ''' The bracketed name of one of the run's tables: Name_ + sKind + Long or Short.
    ''' </summary>
    Private Function TableName(ByVal sKind As String, ByVal bLong As Boolean) As String
        Return "[" & Replace(Name & "_" & sKind & If(bLong, "Long", "Short"), "]", "]]") & "]"
    End Function

    Private Function OpenDB() As CADOConnection
        Dim oConn As New CADOConnection("Data Source=" & Path)
        oConn.Open()
        Return oConn
    End Function

    ''' <summary>
    ''' Runs sSQL with aoValues as its parameters @p0, @p1 ...; returns the first value it gives.
    ''' </summary>
    Private Shared Function Execute(ByVal oConn As CADOConnection, ByVal sSQL As String, ByVal ParamArray aoValues() As Object) As Object
        Using oCommand As DbCommand = oConn.Connection.CreateCommand()
            oCommand.CommandText = sSQL
            For i As Integer = 0 To aoValues.Length - 1
                Dim oParameter As DbParameter = oCommand.CreateParameter()
                oParameter.ParameterName = "@p" & i
                oParameter.Value = aoValues(i)
                oCommand.Parameters.Add(oParameter)
            Next i
            Return oCommand.ExecuteScalar()
        End Using
    End Function

    Private Sub DropTable(ByVal sKind As String, ByVal bLong As Boolean)
        Using oConn As CADOConnection = OpenDB()
            Execute(oConn, "DROP TABLE IF EXISTS " & TableName(sKind, bLong))
        End Using
    End Sub

    ''' <summary>
    ''' The number of samples of a direction: those of its SignalType and those of both (0).
    ''' </summary>
    Public Function GetDataSetSize(ByVal eRunFor As enuRunFor) As Integer
        Using oConn As CADOConnection = OpenDB()
            Return CInt(Execute(oConn, "SELECT COUNT(*) FROM [" & Replace(Name & "_Data", "]", "]]") & "] WHERE [SignalType] = 0 OR [SignalType] = @p0", _
                                CInt(If(eRunFor = enuRunFor.enuLongs, enuSignalType.enuLongSignalType, enuSignalType.enuShortSignalType))))
        End Using
    End Function

    ''' <summary>
    ''' Puts each gene's values of samples 0 to nLastRec into its interval (0 to Discretization - 1)
    ''' of equal intervals between the gene's smallest and largest value, which SaveGrid keeps.
    ''' False (the direction is not run) where there are no intervals.
    ''' </summary>
    Public Function RescaleDataSet(ByVal nGenes As Integer, ByVal nLastRec As Long, ByRef afData(,) As Single, ByVal bLong As Boolean) As Boolean
        If Discretization < 1 Then Return False
        ReDim mafGridMin(nGenes - 1)
        ReDim mafGridMax(nGenes - 1)
        For g As Integer = 0 To nGenes - 1
            Dim fMin As Single = Single.MaxValue, fMax As Single = Single.MinValue
            For i As Long = 0 To nLastRec
                fMin = Math.Min(fMin, afData(g, CInt(i)))
                fMax = Math.Max(fMax, afData(g, CInt(i)))
            Next i
            mafGridMin(g) = fMin
            mafGridMax(g) = fMax
            For i As Long = 0 To nLastRec
                If fMax > fMin Then afData(g, CInt(i)) = Math.Min(CInt(Math.Floor((afData(g, CInt(i)) - fMin) / (fMax - fMin) * Discretization)), Discretization - 1) Else afData(g, CInt(i)) = 0
            Next i
        Next g
        Return True
    End Function

    ''' <summary>
    ''' Writes the genes' ranges of the last RescaleDataSet to the direction's grid table.
    ''' </summary>
    Public Sub SaveGrid(ByVal nGenes As Integer, ByVal bLong As Boolean)
        Dim sTable As String = TableName("Grid", bLong)
        Using oConn As CADOConnection = OpenDB()
            Execute(oConn, "DROP TABLE IF EXISTS " & sTable)
            Execute(oConn, "CREATE TABLE " & sTable & " ([Gene] INTEGER, [MinValue] REAL, [MaxValue] REAL, [Intervals] INTEGER)")
            For g As Integer = 0 To nGenes - 1
                Execute(oConn, "INSERT INTO " & sTable & " VALUES (@p0, @p1, @p2, @p3)", g + 1, mafGridMin(g), mafGridMax(g), Discretization)
            Next g
        End Using
    End Sub

    ''' <summary>
    ''' A random gene: an interval, or (where allowed, one time in two) -1, not to matter.
    ''' </summary>
    Private Function RandomGene() As Integer
        If DontCare AndAlso moRandom.Next(2) = 0 Then Return -1
        Return moRandom.Next(Discretization)
    End Function

    ''' <summary>
    ''' The first time (bFirst) a population of random rules; later the rules behind the good ones
    ''' are made random again.
    ''' </summary>
    Public Sub InitializePopulation(ByVal bFirst As Boolean, ByVal nGenes As Integer, ByVal bLong As Boolean)
        If bFirst Then
            ReDim manPopulation(PopulationSize - 1, nGenes - 1)
            ReDim mafFitness(PopulationSize - 1)
            ReDim manHits(PopulationSize - 1)
            ReDim mabGood(PopulationSize - 1)
            mnGoodRules = 0
        End If
        For r As Integer = mnGoodRules To PopulationSize - 1
            For g As Integer = 0 To nGenes - 1
                manPopulation(r, g) = RandomGene()
            Next g
            mafFitness(r) = 0
            mabGood(r) = False
        Next r
    End Sub

    ''' <summary>
    ''' Puts the rules of the direction's rules table (of an earlier run) at the front, as the good
    ''' ones.
    ''' </summary>
    Public Sub LoadGoodRules(ByVal bLong As Boolean, ByVal nGenes As Integer)
        Dim oDt As DataTable
        Using oConn As CADOConnection = OpenDB()
            oDt = oConn.GetDataTable("SELECT * FROM " & TableName("Rules", bLong) & " ORDER BY [Rule]", "Rules")
        End Using
        If oDt Is Nothing Then Exit Sub
        mnGoodRules = Math.Min(oDt.Rows.Count, PopulationSize)
        For r As Integer = 0 To mnGoodRules - 1
            For g As Integer = 0 To nGenes - 1
                manPopulation(r, g) = CInt(oDt.Rows(r)("Gene" & (g + 1)))
            Next g
            mafFitness(r) = CSng(oDt.Rows(r)("Fitness"))
            manHits(r) = CInt(oDt.Rows(r)("Hits"))
            mabGood(r) = True
        Next r
    End Sub

    ''' <summary>
    ''' The next generation: the good rules stay; every other place takes the child of two rules
    ''' chosen by tournament (the fitter of two at random), the genes before a random cut from the
    ''' first, the rest from the second, each gene made random at MutationRate.
    ''' </summary>
    Public Sub Evolve(ByVal bLong As Boolean, ByVal nGenes As Integer)
        Dim anNext(,) As Integer = CType(manPopulation.Clone(), Integer(,))
        For r As Integer = mnGoodRules To PopulationSize - 1
            Dim nParent1 As Integer = Tournament(), nParent2 As Integer = Tournament()
            Dim nCut As Integer = moRandom.Next(nGenes + 1)
            For g As Integer = 0 To nGenes - 1
                anNext(r, g) = manPopulation(If(g < nCut, nParent1, nParent2), g)
                If moRandom.NextDouble() < MutationRate Then anNext(r, g) = RandomGene()
            Next g
        Next r
        manPopulation = anNext
    End Sub

    Private Function Tournament() As Integer
        Dim nFirst As Integer = moRandom.Next(PopulationSize), nSecond As Integer = moRandom.Next(PopulationSize)
        Return If(mafFitness(nSecond) > mafFitness(nFirst), nSecond, nFirst)
    End Function

    ''' <summary>
    ''' Each rule's fitness over the samples 0 to nLastRec (anDataSet: genes by samples, in
    ''' intervals) that it fits, and whether it is good: it fits some, is fit (above 0) and meets
    ''' the minimum requirements. Fitness: the average profit, APR, signal to noise ratio or formula
    ''' value (OmniLanguage, the VBATarget column) of a trade; the percentage of hits; the profit
    ''' over the excursion or Wilder's risk.
    ''' </summary>
    Public Sub CalculateFitness(ByVal anDataSet(,) As Single, ByVal afProfit() As Single, ByVal afAPR() As Single, ByVal anBarsInTrade() As Integer, ByVal afSNR() As Single, ByVal afExcursion() As Single, ByVal afWildersRisk() As Single, ByVal afVBATarget() As Single, ByVal nLastRec As Long, ByVal nGenes As Integer)
        For r As Integer = 0 To PopulationSize - 1
            Dim nHits As Integer = 0, nWins As Integer = 0, nActive As Integer = 0
            Dim fProfit As Single = 0, fAPR As Single = 0, fSNR As Single = 0, fExcursion As Single = 0, fWildersRisk As Single = 0, fVBATarget As Single = 0
            For i As Integer = 0 To CInt(nLastRec)
                Dim bFits As Boolean = True
                For g As Integer = 0 To nGenes - 1
                    If manPopulation(r, g) >= 0 AndAlso manPopulation(r, g) <> CInt(anDataSet(g, i)) Then
                        bFits = False
                        Exit For
                    End If
                Next g
                If bFits Then
                    nHits += 1
                    If afProfit(i) > ConstraintMinHRProfit Then nWins += 1
                    fProfit += afProfit(i)
                    fAPR += afAPR(i)
                    fSNR += afSNR(i)
                    fExcursion += Math.Abs(afExcursion(i))
                    fWildersRisk += Math.Abs(afWildersRisk(i))
                    fVBATarget += afVBATarget(i)
                End If
            Next i
            For g As Integer = 0 To nGenes - 1
                If manPopulation(r, g) >= 0 Then nActive += 1
            Next g
            manHits(r) = nHits
            mafFitness(r) = 0
            mabGood(r) = False
            If nHits = 0 Then Continue For
            Select Case FitnessType
                Case enuFitnessType.enuProfit : mafFitness(r) = fProfit / nHits
                Case enuFitnessType.enuAPR : mafFitness(r) = fAPR / nHits
                Case enuFitnessType.enuHitRate : mafFitness(r) = CSng(nWins / nHits * 100)
                Case enuFitnessType.enuSNR : mafFitness(r) = fSNR / nHits
                Case enuFitnessType.enuExcursion : If fExcursion > 0 Then mafFitness(r) = fProfit / fExcursion
                Case enuFitnessType.enuWildersRisk : If fWildersRisk > 0 Then mafFitness(r) = fProfit / fWildersRisk
                Case enuFitnessType.enuOmniLanguage : mafFitness(r) = fVBATarget / nHits
            End Select
            mabGood(r) = mafFitness(r) > 0 AndAlso nActive >= ConstraintMinNumActiveGenes _
                AndAlso (Not ConstraintMinHitsEnabled OrElse nHits >= ConstraintMinHits) _
                AndAlso (Not ConstraintMinProfitEnabled OrElse fProfit / nHits >= ConstraintMinProfit) _
                AndAlso (Not ConstraintMinAPREnabled OrElse fAPR / nHits >= ConstraintMinAPR) _
                AndAlso (Not ConstraintMinHitRateEnabled OrElse nWins / nHits * 100 >= ConstraintMinHitRate) _
                AndAlso (ConstraintMinRewardRisk <= 0 OrElse (fExcursion > 0 AndAlso fProfit / fExcursion >= ConstraintMinRewardRisk))
        Next r
    End Sub

    ''' <summary>
    ''' Orders the population: the good rules first, the fitter first, of two as fit the one with
    ''' more hits; keeps the good ones, each once and NoOfRules at most, at the front and writes
    ''' them to the direction's rules table. nNumRules: their number; fFittest: the first rule's
    ''' fitness. Returns their average fitness (0 without any).
    ''' </summary>
    Public Function OrderByFitness(ByRef nNumRules As Integer, ByVal bLong As Boolean, ByVal nGenes As Integer, ByRef fFittest As Single) As Single
        Dim anOrder As New List(Of Integer)
        Dim anKept As New List(Of Integer)
        Dim fSum As Single = 0
        For r As Integer = 0 To PopulationSize - 1
            anOrder.Add(r)
        Next r
        anOrder.Sort(Function(a, b) If(mabGood(a) <> mabGood(b), mabGood(b).CompareTo(mabGood(a)), _
                                       If(mafFitness(a) <> mafFitness(b), mafFitness(b).CompareTo(mafFitness(a)), manHits(b).CompareTo(manHits(a)))))
        For Each r As Integer In anOrder
            If mabGood(r) AndAlso anKept.Count < NoOfRules AndAlso Not anKept.Exists(Function(k) SameRule(k, r, nGenes)) Then anKept.Add(r)
        Next r
        anOrder.RemoveAll(Function(r) anKept.Contains(r))
        anOrder.InsertRange(0, anKept)

        Dim anPopulation(PopulationSize - 1, nGenes - 1) As Integer
        Dim afFitness(PopulationSize - 1) As Single, anHits(PopulationSize - 1) As Integer, abGood(PopulationSize - 1) As Boolean
        For i As Integer = 0 To PopulationSize - 1
            For g As Integer = 0 To nGenes - 1
                anPopulation(i, g) = manPopulation(anOrder(i), g)
            Next g
            afFitness(i) = mafFitness(anOrder(i))
            anHits(i) = manHits(anOrder(i))
            abGood(i) = mabGood(anOrder(i))
        Next i
        manPopulation = anPopulation
        mafFitness = afFitness
        manHits = anHits
        mabGood = abGood
        mnGoodRules = anKept.Count

        Dim sTable As String = TableName("Rules", bLong)
        Dim sColumns As String = String.Empty, sValues As String = String.Empty
        For g As Integer = 0 To nGenes - 1
            sColumns &= ", [Gene" & (g + 1) & "] INTEGER"
            sValues &= ", @p" & (g + 3)
        Next g
        Using oConn As CADOConnection = OpenDB()
            Execute(oConn, "DROP TABLE IF EXISTS " & sTable)
            Execute(oConn, "CREATE TABLE " & sTable & " ([Rule] INTEGER, [Fitness] REAL, [Hits] INTEGER" & sColumns & ")")
            For i As Integer = 0 To mnGoodRules - 1
                Dim aoValues(nGenes + 2) As Object
                aoValues(0) = i + 1
                aoValues(1) = mafFitness(i)
                aoValues(2) = manHits(i)
                For g As Integer = 0 To nGenes - 1
                    aoValues(g + 3) = manPopulation(i, g)
                Next g
                Execute(oConn, "INSERT INTO " & sTable & " VALUES (@p0, @p1, @p2" & sValues & ")", aoValues)
                fSum += mafFitness(i)
            Next i
        End Using

        nNumRules = mnGoodRules
        fFittest = mafFitness(0)
        If mnGoodRules = 0 Then Return 0
        Return fSum / mnGoodRules
    End Function

    Private Function SameRule(ByVal nRule1 As Integer, ByVal nRule2 As Integer, ByVal nGenes As Integer) As Boolean
        For g As Integer = 0 To nGenes - 1
            If manPopulation(nRule1, g) <> manPopulation(nRule2, g) Then Return False
        Next g
        Return True
    End Function

    ''' <summary>
    ''' Makes the direction's info table anew (empty).
    ''' </summary>
    Public Sub CreateInfoTable(ByVal bLong As Boolean)
        Dim sTable As String = TableName("Info", bLong)
        Using oConn As CADOConnection = OpenDB()
            Execute(oConn, "DROP TABLE IF EXISTS " & sTable)
            Execute(oConn, "CREATE TABLE " & sTable & " ([Iteration] INTEGER, [AvgFitness] REAL, [NumRules] INTEGER, [SignalTypes] TEXT)")
        End Using
    End Sub

    ''' <summary>
    ''' Adds an iteration to the direction's info table, with the genes' signal types it ran on.
    ''' </summary>
    Public Sub SaveInfo(ByVal bLong As Boolean, ByVal nIteration As Integer, ByVal fAvgFitness As Single, ByVal nNumRules As Integer, ByVal anSignalTypes() As Integer)
        Using oConn As CADOConnection = OpenDB()
            Execute(oConn, "INSERT INTO " & TableName("Info", bLong) & " VALUES (@p0, @p1, @p2, @p3)", nIteration, fAvgFitness, nNumRules, String.Join(",", anSignalTypes))
        End Using
    End Sub

    ''' <summary>
    ''' The last iteration in the direction's info table (0 without one).
    ''' </summary>
    Public Sub GetNoOfIterations(ByVal bLong As Boolean, ByRef nIterations As Integer)
        Using oConn As CADOConnection = OpenDB()
            nIterations = 0
            If Not oConn.TableExists(TableName("Info", bLong).Trim("["c, "]"c)) Then Exit Sub
            Dim oLast As Object = Execute(oConn, "SELECT MAX([Iteration]) FROM " & TableName("Info", bLong))
            If Not IsDBNull(oLast) Then nIterations = CInt(oLast)
        End Using
    End Sub

    ''' <summary>
    ''' Fills entry n of the arrays with iteration n of the direction's info table (those that fit).
    ''' </summary>
    Public Sub GetInfo(ByVal bLong As Boolean, ByVal afAvgFitness() As Single, ByVal anNumRules() As Integer)
        Dim oDt As DataTable
        Using oConn As CADOConnection = OpenDB()
            oDt = oConn.GetDataTable("SELECT * FROM " & TableName("Info", bLong), "Info")
        End Using
        If oDt Is Nothing Then Exit Sub
        For Each oRow As DataRow In oDt.Rows
            Dim n As Integer = CInt(oRow("Iteration"))
            If n >= 0 AndAlso n < afAvgFitness.Length AndAlso n < anNumRules.Length Then
                afAvgFitness(n) = CSng(oRow("AvgFitness"))
                anNumRules(n) = CInt(oRow("NumRules"))
            End If
        Next oRow
    End Sub

    Public Sub DeleteGridTable(ByVal bLong As Boolean)
        DropTable("Grid", bLong)
    End Sub

    Public Sub DeleteRulesTable(ByVal bLong As Boolean)
        DropTable("Rules", bLong)
    End Sub

    Public Sub DeleteInfoTable(ByVal bLong As Boolean)
        DropTable("Info", bLong)
    End Sub

End Class
