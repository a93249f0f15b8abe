' Stand-in for the outside clsCommDB library (see README.md): the common start, the settings file
' clsCommDB.xml and the PostgreSQL connection, with only the members that MT0601B calls.
Namespace clsCommDB

    <XmlRoot("初期設定")>
    Public Structure udt初期設定
        Public Xml会社, Xml店舗, Xml端末, Xml複数起動 As Integer
        Public Xml名称, Xml端末名称, Xmlオラクル, Xmlプリンター As String
        Public Xml担当者 As Long
        Public XmlCSV_READ_PATH, XmlCSV_READ_PATHLast, XmlCSV_WRITE_PATH, XmlCSV_WRITE_PATHLast As String
        Public XmlEXCEL_PATH, XmlPDF_PATH, XmlLOG_PATH, XmlLOG As String
        Public XmlCSV_READ_Last, XmlCSV_WRITE_Last As Integer
        Public Xml端末Level, Xml担当Level, XmlメンテMode, XmlSuperPassWord, XmlPrintNo As Integer
        Public Xml実行チェック As Boolean
        Public Xml検索, Xml処理店舗, Xml週開始曜日, Xml合計検証, Xml複数実行, Xml履歴実行 As Integer
        Public XmlMATE, Xml発仕分配, Xml伝票変更Pass, Xml伝票削除Pass, Xml下代表示 As Integer
    End Structure

    Public Class mclsCommDB
        Public mstrPATH As String
        Public Xml初期設定 As udt初期設定
        Public gintSYS_TYPE As Integer
        Public mstrUSER_DIR As String
        Public gstrUSER_ID As String
        Public mcnnMate As NpgsqlConnection
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer

        ''' <summary>
        ''' Reads clsCommDB.xml in mstrPATH. False when it is missing or unreadable.
        ''' </summary>
        Public Function pfc共通開始(ByVal objForm As Object) As Boolean
            Try
                Dim xdoc As XDocument = XDocument.Load(IO.Path.Combine(mstrPATH, "clsCommDB.xml"))
                Xml初期設定 = CType(New XmlSerializer(GetType(udt初期設定)).Deserialize(xdoc.CreateReader()), udt初期設定)
                gintSYS_TYPE = CInt(xdoc.Root.Element("SYS_TYPE"))
                mstrUSER_DIR = CStr(xdoc.Root.Element("USER_DIR"))
            Catch ex As Exception
                Return False
            End Try
            gstrUSER_ID = Environment.UserName
            Return True
        End Function

        ''' <summary>
        ''' Opens mcnnMate with Xmlオラクル as its connection string. False when it cannot.
        ''' </summary>
        Public Function pfcDBOpen() As Boolean
            Try
                mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Reads the database's date and time into mintSYSDATE (yyyymmdd) and mintSYSDATE_Time (hhmmss).
        ''' </summary>
        Public Function pfcGetSysdate() As Boolean
            Using cmd As New NpgsqlCommand("SELECT LOCALTIMESTAMP", mcnnMate)
                Dim dtmNow As Date = CDate(cmd.ExecuteScalar())
                mintSYSDATE = CInt(dtmNow.ToString("yyyyMMdd"))
                mintSYSDATE_Time = CInt(dtmNow.ToString("HHmmss"))
            End Using
            Return True
        End Function
    End Class

    ''' <summary>
    ''' What every table class holds: the program's one connection and its mclsCommDB.
    ''' </summary>
    Public Class mclsTable
        Public mcnnMate As NpgsqlConnection
        Public mobjcommDB As mclsCommDB
    End Class

End Namespace
