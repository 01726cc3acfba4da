''' <summary>
''' Checks how PhoneParams handles "|"-separated Name=Value params. MergeParams layers three sets,
''' and a later layer's value wins for the same name. StringToAprParams also splits on any line
''' break, drops lines starting with ";" and entries without "=", and keeps later "=" inside a
''' value. In GetDbAprParams, a Nothing row counts as an empty layer. Name lookup ignores case: a
''' missing name reads as "", and SetAprParamValue replaces a value under the stored spelling or
''' appends a new entry. SetAprSkipValue rewrites only entries already inside the "::"-joined
''' \SkipList, and NotSet leaves an entry unchanged.
''' </summary>
Public Class PhoneParamsTests
    <Fact>
    Public Sub MergeParams_ThirdLayerWinsOverSecondOverFirst()
        Dim merged = PhoneParams.MergeParams("A=1|B=2", "B=5|C=6", "A=9")
        Assert.Equal("A=9|B=5|C=6", PhoneParams.SerializeAprParams(merged))
    End Sub

    <Fact>
    Public Sub StringToAprParams_OneALine_DropsCommentsAndEntriesWithoutValue()
        Dim aprParams = PhoneParams.StringToAprParams("A=1" & vbCrLf & ";B=2" & vbLf & "C=x=y" & vbCr & "D")
        Assert.Equal("A=1|C=x=y", PhoneParams.SerializeAprParams(aprParams))
    End Sub

    <Fact>
    Public Sub GetDbAprParams_NothingRowIsAnEmptyLayer()
        Dim table = New DataTable()
        table.Columns.Add("params")
        Dim merged = PhoneParams.GetDbAprParams(table.Rows.Add("A=1|B=2"), Nothing, table.Rows.Add("B=3"))
        Assert.Equal("A=1|B=3", PhoneParams.SerializeAprParams(merged))
    End Sub

    <Fact>
    Public Sub GetAprParamValue_TrimsColonsOnlyWhenADoubleColonEnds()
        Dim aprParams = PhoneParams.StringToAprParams("A=::a:|B=:b:")
        Assert.Equal("a", PhoneParams.GetAprParamValue(aprParams, "a"))
        Assert.Equal(":b:", PhoneParams.GetAprParamValue(aprParams, "B"))
        Assert.Equal("", PhoneParams.GetAprParamValue(aprParams, "C"))
    End Sub

    <Fact>
    Public Sub SetAprParamValue_ReplacesOrAdds()
        Dim aprParams = PhoneParams.StringToAprParams("A=1")
        PhoneParams.SetAprParamValue(aprParams, "a", "2")
        PhoneParams.SetAprParamValue(aprParams, "B", "3")
        Assert.Equal("A=2|B=3", PhoneParams.SerializeAprParams(aprParams))
    End Sub

    <Fact>
    Public Sub SetAprSkipValue_ChangesOnlyAnEntryThatIsThere()
        Dim aprParams = PhoneParams.StringToAprParams("\SkipList=X=always::Y=NEVER")
        PhoneParams.SetAprSkipValue(aprParams, "X", Enums.SkipListValue.EXISTS)
        PhoneParams.SetAprSkipValue(aprParams, "Z", Enums.SkipListValue.NEVER)
        PhoneParams.SetAprSkipValue(aprParams, "Y", Enums.SkipListValue.NotSet)
        Assert.Equal("X=EXISTS::Y=NEVER", PhoneParams.GetAprParamValue(aprParams, "\SkipList"))
    End Sub
End Class
