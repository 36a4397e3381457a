Imports Xunit
Imports MyCommonLibrary
Imports EField = MyCommonLibrary.ClassExcel03RefreshString.ClassEField

Public Class RefreshStringTests

    ''' <summary>
    ''' Two column-spec rows for topic T1 supply key captions, CNAME for Chinese and ENAME for
    ''' English.
    ''' </summary>
    Private Shared Function Spec() As DataTable
        Spec = New DataTable
        Spec.Columns.Add("topic_id")
        Spec.Columns.Add("CNAME")
        Spec.Columns.Add("ENAME")
        Spec.Rows.Add("T1", "C1", "E1")
        Spec.Rows.Add("T1", "C2", "E2")
    End Function

    <Fact>
    Public Sub RefreshStringHoldsKeysGroupsAndOptions()
        Dim mRefresh As New ClassExcel03RefreshString With {.eAdvancedDateOption = True, .eMacroName = "Fmt"}
        mRefresh.eArrField = {New EField("Amt", "AMT", "T1", "DOUBLE", 3), New EField("Qty", "QTY", "T1", "INT")}
        mRefresh.eCOID(False) = "B3"
        Dim mLines As String() = Split(mRefresh.GetRefreshString(), vbNewLine)
        ' The group's first number 3 is the first field's key count, which puts three string key
        ' columns COID, MDATE and KEY3 before the fields. DOUBLE and INT map to Double and Int32,
        ' and every line but the last ends in ###.
        Assert.Equal({"tFormatSetting=0###", "tFormatExcel=1###", "tRankingField=###",
                      "tSearchString=3|||0|||T1|||AMT,QTY,###",
                      "tFieldType=System.String|||System.String|||System.String|||System.Double|||System.Int32|||###",
                      "tFieldName=COID|||MDATE|||KEY3|||Amt|||Qty|||###",
                      "tLockIDDateCell=B3,N###", "tDescending=Y###", "tLastestDate=N###", "tAdvancedDateOptions=Y###",
                      "tLastestDataInEachField=N|||N###", "tAdvancedFilter=###", "tIDCompanyView=###", "tFunction=###", "tMacroName=Fmt"}, mLines)
        ' With no fields the whole string is empty.
        Assert.Equal("", New ClassExcel03RefreshString().GetRefreshString())
    End Sub

    <Fact>
    Public Sub FieldsGroupByTopicInDescendingOrder()
        Dim mRefresh As New ClassExcel03RefreshString
        ' Each group holds the key count, the index of its first field in the array, the topic and
        ' the comma-ended field codes. The Nothing still counts toward the index. Field b, given
        ' no key count, joins a's group, while c and d split on their counts, and groups come out
        ' highest count first.
        Dim mGroups As String() = mRefresh.ConvertFieldageToArray({New EField("a", "v1", "T1", "CHAR", 2), New EField("b", "v2", "T1"), Nothing, New EField("c", "v3", "T2", "CHAR", 3), New EField("d", "v3", "T2", "CHAR", 1)})
        Assert.Equal({"3|||3|||T2|||v3,", "2|||0|||T1|||v1,v2,", "1|||4|||T2|||v3,"}, mGroups)
        Assert.Equal("3|||3|||T2|||v3,@@@2|||0|||T1|||v1,v2,@@@1|||4|||T2|||v3,", mRefresh.GenerateQueryStringSet(mGroups))
        ' A leading Nothing makes the start index 1.
        Assert.Equal({"1|||1|||PX|||BD,"}, mRefresh.ConvertFieldageToArray({Nothing, New EField("Bid", "BD", "PX", "CHAR", 1)}))
        mRefresh.eArrField = {New EField("Open", "OP", "PX", "CHAR", 1), Nothing, New EField("Close", "CL", "PX", "CHAR", 1)}
        Dim mString As String = mRefresh.GetRefreshString()
        ' A Nothing between fields is skipped in both lines, and key count 1 leaves only COID
        ' before the fields.
        Assert.Contains("tSearchString=1|||0|||PX|||OP,CL,###", mString)
        Assert.Contains("tFieldName=COID|||Open|||Close|||###", mString)
    End Sub

    <Fact>
    Public Sub ColumnNamesGetNumberedSuffixes()
        Dim mTable As New DataTable
        mTable.Columns.Add("Amt")
        mTable.Columns.Add("Amt_1")
        Dim mRefresh As New ClassExcel03RefreshString
        ' Suffixes count up from _1 until the name is free, and a free name stays as it is.
        Assert.Equal("Amt_2", mRefresh.eGetUniqueColumnName(mTable, "Amt"))
        Assert.Equal("Qty", mRefresh.eGetUniqueColumnName(mTable, "Qty"))
        ' Repeated display names in one new table get the same suffixes.
        Dim mCreated As DataTable = mRefresh.eCreateTable(0, {New EField("Amt", "A", "T1"), New EField("Amt", "B", "T1")})
        Assert.Equal({"Amt", "Amt_1"}, mCreated.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
    End Sub

    <Fact>
    Public Sub KeyCaptionsComeFromTheColumnSpecInTheChosenLanguage()
        ' Topic T1 has only two spec rows, so the third key caption repeats the last one with _0
        ' added.
        For Each mCase In {Tuple.Create("TCHINESE", "C1|||C2|||C2_0|||Amt|||"), Tuple.Create("ENGLISH", "E1|||E2|||E2_0|||Amt|||")}
            Dim mRefresh As New ClassExcel03RefreshString With {.eColumn_spec = Spec(), .eLanguage = mCase.Item1}
            mRefresh.eArrField = {New EField("Amt", "AMT", "T1", "DOUBLE", 3)}
            Assert.Contains("tFieldName=" & mCase.Item2 & "###", mRefresh.GetRefreshString())
        Next
        Dim mMissing As New ClassExcel03RefreshString With {.eColumn_spec = Spec()}
        mMissing.eArrField = {New EField("Amt", "AMT", "ZZ", "DOUBLE", 2)}
        ' With no spec rows for the topic, the key captions are only the suffixes _0 and _1.
        Assert.Contains("tFieldName=_0|||_1|||Amt|||###", mMissing.GetRefreshString())
    End Sub
End Class
