<Assembly: Xunit.v3.Parallelization(Mode:=Xunit.Sdk.ParallelMode.None)>

Public Class StartTests

    Private Shared Sub subExec(ByVal strSQL As String, ParamArray objValues() As Object)
        Using cnn As New NpgsqlConnection(gstrIniオラクル), cmd As New NpgsqlCommand(strSQL, cnn)
            For intI As Integer = 0 To objValues.Length - 1
                cmd.Parameters.AddWithValue("p" & intI, objValues(intI))
            Next
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub StartMakesHandyFoldersAndReadsSettings()
        Assert.True(fncStartMain())
        ' The remaining checks rely on the test clsCommDB.xml: company 1, name 本社, database
        ' mt0601b, MATE 1.
        Assert.True(IO.Directory.Exists(IO.Path.Combine(Application.StartupPath, "Handy", "Data_Bak")))
        Assert.Equal(1, gintIni会社)
        Assert.Equal("本社", gstrIni名称)
        Assert.Contains("Database=mt0601b", gstrIniオラクル)
        Assert.Equal(1, gintIniMATE)
    End Sub

    <Fact>
    Public Sub StartPutsHandyUnderTheUserForSystemType1()
        Dim strFile As String = IO.Path.Combine(Application.StartupPath, "clsCommDB.xml")
        Dim strXml As String = IO.File.ReadAllText(strFile)
        Try
            ' Only SYS_TYPE changes from 0 to 1. The Finally restores the text so later tests,
            ' never run in parallel, see 0 again.
            IO.File.WriteAllText(strFile, strXml.Replace("<SYS_TYPE>0</SYS_TYPE>", "<SYS_TYPE>1</SYS_TYPE>"))
            Assert.True(fncStartMain())
            ' Under SYS_TYPE 1 the Handy folder becomes relative to the user, and Data_Bak appears
            ' under the startup path.
            Assert.Equal("\Users\" & Environment.UserName & "\Handy", C_DIR_HANDY)
            Assert.True(IO.Directory.Exists(IO.Path.Combine(Application.StartupPath, "Users", Environment.UserName, "Handy", "Data_Bak")))
        Finally
            IO.File.WriteAllText(strFile, strXml)
        End Try
    End Sub

    <Fact>
    Public Sub InitDBTakesLimitsFlagsAndRoundingFromTheDatabase()
        Assert.True(fncStartMain())
        gintIni会社 = 99
        Try
            ' For HASU 1 and limits 50, 0 and 30, the assertions expect rounding 1 and limits 50,
            ' 100 and 30, so a 0 limit turns into 100.
            subExec("INSERT INTO SYSTM VALUES (99, 1, 50, 0, 30)")
            '   SUB, VALUE1, VALUE2: 2.5 rounds to 2; SUB 50 has no row and 121's VALUE1 is 0.
            Dim decRows As Decimal(,) = {{40, 2.5D, 0}, {49, 1, 0}, {57, 0, 1}, {120, 1, 0}, {121, 0, 0}, {302, 1, 2}, {305, 3, 4}, {244, 1, 0}}
            For intR As Integer = 0 To decRows.GetUpperBound(0)
                ' Every row goes under MAIN 999, with SUB passed as Long.
                subExec("INSERT INTO SNAME VALUES (99, 999, @p0, @p1, @p2)", CLng(decRows(intR, 0)), decRows(intR, 1), decRows(intR, 2))
            Next
            Assert.Equal("", fncInitDB())
            Assert.Equal(1, gint端数処理)
            Assert.Equal({50, 100, 30}, {gintMax棚卸行番号, gintMax移動行番号, gintMax仕入行番号})
            Assert.Equal(2, gobjSYOHN.mintSyohnTenpoLock)
            Assert.True(gblnColorNameType And Not gblnSizeNameType)
            Assert.True(Not gblnUseHT処理日 And gblnUse売上PC処理日)
            Assert.True(gblnPack発注 And Not gblnPack仕入 And gblnUseMyTax)
            ' The pairs 1,2 and 3,4 match the SUB 302 and 305 rows; the move pair is expected to
            ' stay 0.
            Assert.Equal({1, 2, 0, 0, 3, 4}, {gintRound仕入_原価, gintRound仕入_売価, gintRound移動_原価, gintRound移動_売価, gintRound棚卸_原価, gintRound棚卸_売価})
            ' The database date must agree with the test machine's date.
            Assert.Equal(CInt(Today.ToString("yyyyMMdd")), gintSTART_Date)
        Finally
            subExec("DELETE FROM SYSTM WHERE KAISYA = 99; DELETE FROM SNAME WHERE KAISYA = 99")
        End Try
    End Sub

    <Fact>
    Public Sub InitDBFailsWithoutSystemRowOrDatabase()
        Assert.True(fncStartMain())
        ' Company 98 has no SYSTM row. Replacing Port=5432 makes the next attempt fail to connect,
        ' but only if the connection string contains that exact text.
        gintIni会社 = 98
        Assert.Equal("システムパラメータの取得に失敗しました。強制終了いたします。", fncInitDB())
        gobjCommDB.Xml初期設定.Xmlオラクル = gstrIniオラクル.Replace("Port=5432", "Port=1")
        Assert.Equal("データベースに接続できませんでした。強制終了いたします。", fncInitDB())
    End Sub

End Class
