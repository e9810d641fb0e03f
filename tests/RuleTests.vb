''' <summary>The rules that the jobs rest on: the score table and the landing speed.</summary>
Public Class RuleTests
    Inherits GameTest

    ''' <summary>
    ''' Each row has the score as its text, then level 1 and a date, the layout the score file uses.
    ''' </summary>
    Private Shared Function Table(ParamArray scores As String()) As ListView
        Dim list As New ListView()
        For Each score In scores
            list.Items.Add(New ListViewItem({score, "1", "01/01/2026"}))
        Next
        Return list
    End Function

    <Fact>
    Public Sub SortValues_OrdersScoresNumericallyHighestFirst()
        Dim list = Table("900", "50", "1000")
        ' Sorting as text would put "900" ahead of "1000", so this order shows the comparison is
        ' numeric.
        MRSCores.Sort_Values(list)
        Assert.Equal({"1000", "900", "50"}, list.Items.Cast(Of ListViewItem).Select(Function(row) row.Text))
    End Sub

    <Fact>
    Public Sub ADDCheckScore_KeepsAnyScoreUnderTenRowsThenOnlyOnesThatBeatARow()
        Dim few = Table("500")
        ' Below ten rows any score is added, however low.
        MRSCores.ADDCheckScore(10, 2, few)
        Assert.Equal(2, few.Items.Count)
        Dim full = Table("100", "200", "300", "400", "500", "600", "700", "800", "900", "1000")
        MRSCores.ADDCheckScore(50, 2, full)
        Assert.Equal(10, full.Items.Count)
        ' With ten rows, 50 beats none and is dropped, while 150 beats 100 and takes the last row
        ' with its level, keeping the count at ten.
        MRSCores.ADDCheckScore(150, 2, full)
        Assert.Equal(10, full.Items.Count)
        Assert.Equal("150", full.Items(9).Text)
        Assert.Equal("2", full.Items(9).SubItems(1).Text)
    End Sub

    <Fact>
    Public Sub LoadScore_WithNoFileLeavesTheTableAsItIs()
        Dim list = Table("700")
        ' The test constructor deleted the Score file, so loading reports False and leaves the
        ' list unchanged.
        Assert.False(MRSCores.Load_Score(list))
        Assert.Equal(1, list.Items.Count)
    End Sub

    <Fact>
    Public Sub Touchdown_At3Or4LandsOnlyWhileACCELIsUnder10AndFasterCrashes()
        Dim game = Fly()
        For Each touch In {(Thrust:=2, Accel:=0, Lands:=True), (Thrust:=2, Accel:=15, Lands:=False), (Thrust:=1, Accel:=0, Lands:=False)}
            Poke(game, "vinto", 0)
            Poke(game, "Perso", 0)
            Place(game, 200, 574, 6, touch.Thrust, touch.Accel)
            Frames(game, 1)
            Assert.Equal(If(touch.Lands, 50, 0), Peek(game, "vinto"))
            Assert.Equal(If(touch.Lands, 0, 50), Peek(game, "Perso"))
        Next
    End Sub
End Class
