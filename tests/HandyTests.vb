''' <summary>
''' Tests for the handy-terminal helpers: rewriting the received history HtRecv.txt, marking rows as
''' deleted, appending to Handy.Log and splitting a fixed-width record. Each history test first runs
''' fncStartMain through fncWriteHistory, then calls a helper and compares the file's lines.
''' </summary>
Public Class HandyTests

    ''' <summary>
    ''' The backslash makes the slashes literal whatever the culture, so these rows carry today's
    ''' date and count as recent, unlike the 20/01/01 rows.
    ''' </summary>
    Private ReadOnly strRecent As String = Today.ToString("yy\/MM\/dd") & " 10:00:00"

    ''' <summary>
    ''' Starts as the program does, writes HtRecv.txt in the Handy folder and returns its path.
    ''' </summary>
    Private Shared Function fncWriteHistory(ByVal ParamArray strLines() As String) As String
        Assert.True(fncStartMain())
        Dim strFile As String = IO.Path.Combine(Application.StartupPath, "Handy", "HtRecv.txt")
        IO.File.WriteAllLines(strFile, strLines, System.Text.Encoding.Default)
        Return strFile
    End Function

    <Fact>
    Public Sub ReMakeHistoryBringsRowsTo13FieldsAndDropsOldOnes()
        Dim strFile As String = fncWriteHistory("A.dat,1,2,3,4,5,6,7," & strRecent & ",9",
                                                "B.dat,1,2,3,4,5,6,7,8," & strRecent & ",10",
                                                "C.dat,1,2,3,4,5,6,7,8,20/01/01 10:00:00,10,---,---",
                                                "D.dat,1,2,3,4,5,6,7,20/01/01 10:00:00,9")
        ' The 10-field row A gains a blank sixth field and "---,---", and the 11-field row B gains
        ' the given date and "OK", both reaching 13 fields. The rows dated 20/01/01 are dropped.
        subReMake履歴("26/12/16", "OK")
        Assert.Equal({"A.dat,1,2,3,4, ,5,6,7," & strRecent & ",9,---,---",
                      "B.dat,1,2,3,4,5,6,7,8," & strRecent & ",10,26/12/16,OK"}, IO.File.ReadAllLines(strFile))
    End Sub

    <Fact>
    Public Sub ReMakeHistoryKeeps11FieldsWithoutDateAndPrefixesShortDates()
        Dim strFile As String = fncWriteHistory("B.dat,1,2,3,4,5,6,7,8," & strRecent & ",10",
                                                "C.dat,1,2,3,4,5,6,7,8,12/01,10,---,---",
                                                "D.dat,1,2,3,4,5,6,7,8,05/20,10,---,---")
        ' With an empty date and result, B stays at 11 fields. The short dates 12/01 and 05/20 are
        ' kept and expected back as 07/12/01 and 08/05/20.
        subReMake履歴("", "")
        Assert.Equal({"B.dat,1,2,3,4,5,6,7,8," & strRecent & ",10",
                      "C.dat,1,2,3,4,5,6,7,8,07/12/01,10,---,---",
                      "D.dat,1,2,3,4,5,6,7,8,08/05/20,10,---,---"}, IO.File.ReadAllLines(strFile))
    End Sub

    <Fact>
    Public Sub ReMakeHistoryEmptiesAnAllOldHistory()
        Dim strFile As String = fncWriteHistory("C.dat,1,2,3,4,5,6,7,8,20/01/01 10:00:00,10,---,---")
        subReMake履歴("", "")
        Assert.Empty(IO.File.ReadAllLines(strFile))
        ' With no lines an empty file is written, and remaking it must leave it empty.
        fncWriteHistory()
        subReMake履歴("", "")
        Assert.Empty(IO.File.ReadAllLines(strFile))
    End Sub

    <Fact>
    Public Sub DeleteMarkMarksSalesOrOtherRowsOnce()
        Dim strSales As String = "A.dat,1,2,3,4,5,6,100,8," & strRecent & ",10"
        Dim strOther As String = "B.dat,1,2,3,4,5,6,0,8," & strRecent & ",10"
        Dim strDone As String = "C.dat,1,2,3,4,5,6,100,8," & strRecent & ",10,26/12/16,OK"
        Dim strFile As String = fncWriteHistory(strSales, strOther, strDone)
        ' The second call proves marking happens once. True marks only row A, whose eighth field
        ' is 100. False then marks B, whose eighth field is 0. C already has 13 fields and is
        ' never touched.
        sub受信履歴_削除記入(True)
        sub受信履歴_削除記入(True)
        Assert.Equal({strSales & ",---,削除", strOther, strDone}, IO.File.ReadAllLines(strFile))
        sub受信履歴_削除記入(False)
        Assert.Equal({strSales & ",---,削除", strOther & ",---,削除", strDone}, IO.File.ReadAllLines(strFile))
    End Sub

    <Fact>
    Public Sub PutLogAppendsOneLine()
        Assert.True(fncStartMain())
        Dim strFile As String = IO.Path.Combine(Application.StartupPath, "Handy", "Handy.Log")
        ' Counting existing lines lets the check hold whether or not the log already exists.
        Dim intBefore As Integer = If(IO.File.Exists(strFile), IO.File.ReadAllLines(strFile).Length, 0)
        subPutLog("受信開始")
        Dim strLines() As String = IO.File.ReadAllLines(strFile)
        Assert.Equal(intBefore + 1, strLines.Length)
        Assert.EndsWith(" : 受信開始", strLines.Last())
    End Sub

    <Fact>
    Public Sub HtFormatSplitsARecordByTheWidthsOfTheSettings()
        ' The lengths 2,3,2,10,13,5,8,6,4,6,6,9,9,1 must equal the widths in the settings file, 84
        ' characters in all.
        Dim strFields() As String = {"01", "123", "02", "ABCDEFGHIJ", "4901234567890", "00005", "20261216",
                                     "101500", "0001", "000123", "000456", "000000100", "000000198", "1"}
        Dim strRowData(13) As String
        subToArrayHtFormat(String.Concat(strFields), strRowData)
        Assert.Equal(strFields, strRowData)
        Assert.Equal("4901234567890", strRowData(HtFldNum.商品))
        ' Dropping the first character leaves 83, so the test expects the last cut to run past the
        ' end.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() subToArrayHtFormat(String.Concat(strFields).Substring(1), strRowData))
    End Sub

End Class
