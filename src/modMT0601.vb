''' <summary>
''' Holds the global state and startup steps for a program that handles handheld-terminal data. It
''' defines the file and folder names under the Handy directory, the field-index enums, one shared
''' object per database table class, and the settings read from the XML configuration and from
''' system tables. fncStartMain must run first: it starts the common database layer, chooses the
''' Handy directory (a per-user path in some setups), creates the folders and copies the XML
''' settings into globals. fncInitDB then opens the database, wires every table object to the same
''' connection and loads system parameters and option flags. The receive-history routines rewrite
''' HtRecv.txt through a temp file and copy it back, subPutLog appends to Handy.Log, and
''' subToArrayHtFormat splits fixed-width terminal records.
''' </summary>
Module modMT0601
    Public Const C_DIR_BACK As String = "\Data_Bak"
    ''' <summary>
    ''' Not a Const because fncStartMain reassigns it. Every history and log path below is built
    ''' from it, so those paths are only right after fncStartMain has run.
    ''' </summary>
    Public C_DIR_HANDY As String = "\Handy"
    ''' <summary>
    ''' Stays empty unless fncStartMain picks the per-user layout, in which case it holds the user
    ''' prefix without the trailing \Handy.
    ''' </summary>
    Public gstrUserDir As String = ""
    Public Const C_FILE_HT As String = "Ht.dat"
    Public Const C_FILE_URI As String = "Uri.dat"
    Public Const C_FILE_HTALL As String = "HtALL.dat"
    Public Const C_FILE_URIALL As String = "UriALL.dat"
    Public Const C_FILE_HT_ERR As String = "HtErr.dat"
    Public Const C_FILE_HT_TEMP As String = "HtTemp.dat"
    ''' <summary>
    ''' Comma-delimited receive history under the Handy directory. subReMake履歴 and sub受信履歴_削除記入
    ''' rewrite it in place by way of C_FILE_履歴TEMP.
    ''' </summary>
    Public Const C_FILE_履歴 As String = "HtRecv.txt"
    Public Const C_FILE_BAIHEN As String = "HtBaihen.dat"
    ''' <summary>
    ''' Scratch file for those rewrites. Each rewrite deletes it first and copies it over the
    ''' history file at the end, but never removes it afterwards.
    ''' </summary>
    Public Const C_FILE_履歴TEMP As String = "履歴TEMP.txt"
    Public Const C_FILE_LOG As String = "Handy.Log"

    Public Const C_KUBN_URIAGE As String = "01" '売上の区分
    Public Const C_URIAGE_MEISAI As String = "60" '売変
    Public Const C_URIAGE_GOUKEI As String = "61" '売変
    Public Const C_GOUKEI_END As String = "0"
    Public Const C_URI_KETA As Integer = 113

#Region "構造体"

    ''' <summary>
    ''' Members count up from 0 with no gaps, so DATA13 is 26 and FLG_END is 27, one past the last
    ''' data index.
    ''' </summary>
    Public Enum Field_G As Integer
        D_KUBN = 0              '0 ﾃﾞｰﾀ区分

        S_DATE                  '1 収集日時
        TENPO                   '2 店番
        REGNO                   '3 号機
        KUBN                    '4 区分
        KYAKU                   '5 客数
        CCD                     '6
        DDATE                   '7 伝票日付
        DENP                    '8 伝票番号

        GYO                     '9 行番号
        TANTO                   '10 担当者
        KYKSO                   '11 客層
        UTIME                   '12 売上時刻

        DKUBN                   '13 伝区分
        DATA1                   '14　各区分ヘッダー行
        DATA2                   '15　
        DATA3                   '16　
        DATA4                   '17　
        DATA5                   '18　
        DATA6                   '19　
        DATA7                   '20　
        DATA8                   '21　
        DATA9                   '22　
        DATA10                  '23　
        DATA11                  '24　
        DATA12                  '25　
        DATA13                  '26　

        FLG_END 'データ終わり


    End Enum

    ''' <summary>
    ''' Field_M has no CCD slot, so from DDATE on its indexes are one lower than the same names in
    ''' Field_G. For example, DDATE is 6 here and 7 there.
    ''' </summary>
    Public Enum Field_M As Integer
        D_KUBN = 0              '0 ﾃﾞｰﾀ区分
        S_DATE                  '1 収集日時
        TENPO                   '2 店番
        REGNO                   '3 号機
        KUBN                    '4 区分
        KYAKU                   '5 客数
        DDATE                   '6 伝票日付
        DENP                    '7 伝票番号
        GYO                     '8 行番号
        TANTO                   '9 担当者
        BUMON                   '10 部門
        KYKSU                   '11 希望客数
        JAN                     '12 JANコード
        MIX                     '13 特売区分
        TOKUBAI                 '14 特売区分
        TAXKUBN                 '15 消費税区分
        KOSU                    '16 個数
        DKIN                    '17 通常売上金額（内税）
        DKINS                   '18 通売消費税
        UKIN                    '19 特売売上金額（内税）
        UKINS                   '20 特売消費税
        URKIN                   '21 売上金額計（内税）
        URKINS                  '22 売上計消費税
        URKEI                   '23 売上金額（外税）
        URKEIS                  '24 売上消費税（外税）
        NKUBN                   '25 値下区分
        NEBK                    '26 値下金額（内税）
        NEBKS                   '27 値下消費税（内税）
        SKEIANBN                '28 小計按分額
        MIXANBN                 '29 特売按分額
        TAXANBN                 '30 消費税按分額
        KYKSO                   '31 客層
        UTIME                   '32 売上時刻

    End Enum

    ''' <summary>
    ''' Indexes 0 to 13 into the array filled by subToArrayHtFormat. The order here is the order of
    ''' the fixed-width fields in a terminal record.
    ''' </summary>
    Public Enum HtFldNum As Integer
        区分 = 0
        店番
        号機
        汎用
        商品
        数量
        日付
        時刻
        担当
        仕入
        帳合
        原価
        売価
        部門FLG
    End Enum

#End Region

    ''' <summary>
    ''' Only this object and gobj共通4Out5in are created when the module loads. The table objects
    ''' below stay Nothing until fncInitDB assigns them.
    ''' </summary>
    Public gobjCommDB As New clsCommDB.mclsCommDB
    ''' <summary>
    ''' fncInitDB creates each of these and gives each one gobjCommDB's connection and a reference
    ''' to gobjCommDB itself.
    ''' </summary>
    Public gobjHACF As clsHACF.mclsHACF
    Public gobjTNATZ As clsTNAT.ClsTNAT
    Public gobjIDOTZ As clsIDOT.ClsIDOT
    Public gobjSITZ As clsSITZ.ClsSITZ
    Public gobjURTZ As clsURTZ.ClsURTZ
    Public gobjTENPO As clsTENPO.mclsTENPO
    Public gobjSYOHN As clsSYOHN.mclsSYOHN
    Public gobjSIIRE As clsSIIRE.mclsSIIRE
    Public gobjBUMON As clsBUMON.mclsBUMON
    Public gobjSETMF As clsSETMF.mclsSETMF
    Public gobjSYOHN_H As clsSYOHN_H.mclsSYOHN_H
    Public gobjTAXMF As clsTAXMF.mclsTAXMF
    Public gobjMaker As clsMAKER.mclsMAKER
    Public gobj共通TAX As cls共通.mclsTAX
    Public gobj共通JAN As cls共通.mClsＪＡＮ管理
    ''' <summary>
    ''' Created at load. fncInitDB does not give it a connection or a gobjCommDB reference.
    ''' </summary>
    Public gobj共通4Out5in As New cls共通.mcls4Out5in
    Public gobjSName As clsSNAME.mclsSNAME
    Public gobjHACY As clsHACY.ClsHACY
    Public gobjSystem As clsSYSTM.mclsSYSTM
    Public gobjHinban As clsHINBAN.mclsHINBAN
    Public gobjKmf As clsKMF.mclsKMF

    Public gstrName As String = "NNS_MATE"
    Public gstrVER As String = ""
    Public gstrPGMID As String = "MT0601B"

#Region "iniファイル"
    ''' <summary>
    ''' Everything in this region is copied once from gobjCommDB.Xml初期設定 by fncStartMain and holds
    ''' type defaults until then.
    ''' </summary>
    Public gintIni会社 As Integer   ''　会社毎のINI
    Public gintIni店舗 As Integer   ''　会社毎のINI
    Public gstrIni名称 As String
    Public gintIni端末 As Integer   ''　端末毎のINI
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long     ''　ユーザー毎のINI
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gstrIniプリンター As String = ""
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gintIni週開始曜日 As Integer
    Public gintIni合計検証 As Integer
    Public gintIni複数実行 As Integer
    Public gintIni履歴実行 As Integer
    Public gintIniMATE As Integer
    Public gintIni発仕分配 As Integer
    Public gintIni伝票変更Pass As Integer
    Public gintIni伝票削除Pass As Integer
    Public gintIni下代表示 As Integer
#End Region
    Public gstrAPL_PATH As String

    Public gcolFフリー As Color = Color.Black
    Public gcolF新規 As Color = Color.FromArgb(40, 255, 40)
    Public gcolF変更 As Color = Color.FromArgb(255, 130, 0)
    Public gcolF削除 As Color = Color.FromArgb(255, 0, 130)
    Public gcolF印字 As Color = Color.FromArgb(0, 130, 255)
    Public gcolBフリー As Color = Color.FromArgb(235, 235, 235)
    Public gcolB新規 As Color = Color.FromArgb(190, 255, 190)
    Public gcolB変更 As Color = Color.FromArgb(255, 255, 190)
    Public gcolB削除 As Color = Color.FromArgb(255, 190, 255)
    Public gcolB印字 As Color = Color.FromArgb(190, 255, 255)

    ''' <summary>
    ''' Default maximum line counts. fncInitDB replaces each one only when the system table gives a
    ''' positive value.
    ''' </summary>
    Public gintMax棚卸行番号 As Integer = 100
    Public gintMax移動行番号 As Integer = 100
    Public gintMax仕入行番号 As Integer = 100
    Public gblnErrOK As Boolean = False
    Public gdtbHTdat As DataTable
    Public gstrRcvUriFile As String = ""
    ''' <summary>
    ''' Set by fncInitDB from option row 57 (VALUE1 &gt; 0). The same row's VALUE2 drives
    ''' gblnUse売上PC処理日.
    ''' </summary>
    Public gblnUseHT処理日 As Boolean = False

    '   パックON/OFF
    Public gblnPack棚卸 As Boolean = False
    ''' <summary>
    ''' Each pack flag comes from its own option row, 120 to 126, and is True only when that row is
    ''' found and its VALUE1 is above zero.
    ''' </summary>
    Public gblnPack発注 As Boolean = False
    Public gblnPack仕入 As Boolean = False
    Public gblnPack売変 As Boolean = False
    Public gblnPack移動 As Boolean = False
    Public gblnPack返品 As Boolean = False
    Public gblnPack廃棄 As Boolean = False
    Public gblnMate2UseSyohn As Boolean = False

    '   上代金額処理
    Public gintRound仕入_原価 As Integer = 0
    ''' <summary>
    ''' fncInitDB fills these in pairs from option rows 302 to 305: VALUE1 goes to the 原価 setting
    ''' and VALUE2 to the 売価 setting. A missing row leaves both at 0.
    ''' </summary>
    Public gintRound仕入_売価 As Integer = 0
    Public gintRound移動_原価 As Integer = 0
    Public gintRound移動_売価 As Integer = 0
    Public gintRound売上_原価 As Integer = 0
    Public gintRound売上_売価 As Integer = 0
    Public gintRound棚卸_原価 As Integer = 0
    Public gintRound棚卸_売価 As Integer = 0

    Public gblnFTP As Boolean = False

    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintPC処理日 As Integer
    Public gint端数処理 As Integer
    Public gintDataKeta As Integer
    Public gintUseCYOUAI As Integer
    Public gblnUsePriceIn As Boolean
    ''' <summary>
    ''' Read from option row 40 in fncInitDB and passed on to gobjSYOHN.mintSyohnTenpoLock.
    ''' </summary>
    Public gintSyohnTenpoLock As Integer
    Public gblnColorNameType As Boolean
    Public gblnSizeNameType As Boolean
    Public gblnUseMyTax As Boolean = False
    Public gintHT処理日 As Integer
    Public gblnUse売上PC処理日 As Boolean = False
    Public gdtbSort As DataTable

    ''' <summary>
    ''' Returns False only when the common start call fails, after showing a warning. In that case
    ''' no directories are created and no settings are copied. On True, C_DIR_HANDY, gstrUserDir and
    ''' all the Ini globals are set.
    ''' </summary>
    Public Function fncStartMain() As Boolean

        Dim str As String
        Dim strMessage As String = ""

        gstrAPL_PATH = Application.StartupPath
        ' The common layer's path is set before pfc共通開始 is called. The Handy path below is also
        ' based on this startup folder.
        gobjCommDB.mstrPATH = Application.StartupPath
        '共通開始処理
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            strMessage = "プログラム開始できませんでした。強制終了いたします。"
            MessageBox.Show(strMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' Reset to the shared layout each time, so only the version check below can switch to a
        ' per-user path.
        C_DIR_HANDY = "\Handy"
        gstrUserDir = ""
        ' Reads the version resource of clsCommDB.dll in the startup folder. This is the file
        ' version, not the version of any loaded assembly.
        Dim info As FileVersionInfo = _
        FileVersionInfo.GetVersionInfo(gstrAPL_PATH & "\clsCommDB.dll")
        If Val(info.ProductVersion.Replace(".", "")) >= 2050 Then
            If gobjCommDB.gintSYS_TYPE = 1 Then
                ' With SYS_TYPE 1, Handy lives under \USER_DIR\USER_ID below the startup folder,
                ' so each user gets separate history and log files.
                C_DIR_HANDY = "\" & gobjCommDB.mstrUSER_DIR & "\" & gobjCommDB.gstrUSER_ID & "\Handy"
                gstrUserDir = "\" & gobjCommDB.mstrUSER_DIR & "\" & gobjCommDB.gstrUSER_ID
            End If
        End If
        ' CreateDirectory also creates any missing parent folders, so the nested per-user path is
        ' built in one call. Data_Bak is then created inside it.
        str = gstrAPL_PATH & C_DIR_HANDY
        If My.Computer.FileSystem.DirectoryExists(str) = False Then
            My.Computer.FileSystem.CreateDirectory(str)
        End If
        str = gstrAPL_PATH & C_DIR_HANDY & C_DIR_BACK
        If My.Computer.FileSystem.DirectoryExists(str) = False Then
            My.Computer.FileSystem.CreateDirectory(str)
        End If

        ' A one-time copy: XML changes made while the program runs are not seen by code that reads
        ' these globals.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

        '   保存場所
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni合計検証 = gobjCommDB.Xml初期設定.Xml合計検証
        gintIni複数実行 = gobjCommDB.Xml初期設定.Xml複数実行
        gintIni履歴実行 = gobjCommDB.Xml初期設定.Xml履歴実行
        gintIniMATE = gobjCommDB.Xml初期設定.XmlMATE
        gintIni発仕分配 = gobjCommDB.Xml初期設定.Xml発仕分配
        gintIni伝票変更Pass = gobjCommDB.Xml初期設定.Xml伝票変更Pass
        gintIni伝票削除Pass = gobjCommDB.Xml初期設定.Xml伝票削除Pass
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示

        Return True

    End Function

    ''' <summary>
    ''' Returns an empty string on success, or a message for the caller to show before exiting. The
    ''' database is opened first, then the table objects are built and wired, then system parameters
    ''' and option flags are loaded.
    ''' </summary>
    Public Function fncInitDB() As String

        ' On failure it returns before any table object is created, so they all stay Nothing.
        If gobjCommDB.pfcDBOpen() = False Then
            Return "データベースに接続できませんでした。強制終了いたします。"
        End If

#Region "テーブルクラスインスタンス"
        ' Each call creates fresh instances and replaces any earlier ones.
        gobjHACF = New clsHACF.mclsHACF
        gobjTNATZ = New clsTNAT.ClsTNAT
        gobjIDOTZ = New clsIDOT.ClsIDOT
        gobjSITZ = New clsSITZ.ClsSITZ
        gobjURTZ = New clsURTZ.ClsURTZ
        gobjTENPO = New clsTENPO.mclsTENPO
        gobjSYOHN = New clsSYOHN.mclsSYOHN
        gobjSIIRE = New clsSIIRE.mclsSIIRE
        gobjBUMON = New clsBUMON.mclsBUMON
        gobjSETMF = New clsSETMF.mclsSETMF
        gobjSYOHN_H = New clsSYOHN_H.mclsSYOHN_H
        gobjTAXMF = New clsTAXMF.mclsTAXMF
        gobjMaker = New clsMAKER.mclsMAKER
        gobj共通TAX = New cls共通.mclsTAX
        gobj共通JAN = New cls共通.mClsＪＡＮ管理
        gobjSName = New clsSNAME.mclsSNAME
        gobjHACY = New clsHACY.ClsHACY
        gobjSystem = New clsSYSTM.mclsSYSTM
        gobjHinban = New clsHINBAN.mclsHINBAN
        gobjKmf = New clsKMF.mclsKMF


        ' Every table object is given the same connection object, so all of them work over the one
        ' link that pfcDBOpen opened.
        gobjHACF.mcnnMate = gobjCommDB.mcnnMate
        gobjTNATZ.mcnnMate = gobjCommDB.mcnnMate
        gobjIDOTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = gobjCommDB.mcnnMate
        gobjURTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjTENPO.mcnnMate = gobjCommDB.mcnnMate
        gobjSYOHN.mcnnMate = gobjCommDB.mcnnMate
        gobjSIIRE.mcnnMate = gobjCommDB.mcnnMate
        gobjBUMON.mcnnMate = gobjCommDB.mcnnMate
        gobjSETMF.mcnnMate = gobjCommDB.mcnnMate
        gobjSYOHN_H.mcnnMate = gobjCommDB.mcnnMate
        gobjTAXMF.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjSName.mcnnMate = gobjCommDB.mcnnMate
        gobjHACY.mcnnMate = gobjCommDB.mcnnMate
        gobjSystem.mcnnMate = gobjCommDB.mcnnMate
        gobjHinban.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate

        gobjHACF.mobjcommDB = gobjCommDB
        gobjTNATZ.mobjcommDB = gobjCommDB
        gobjIDOTZ.mobjcommDB = gobjCommDB
        gobjSITZ.mobjcommDB = gobjCommDB
        gobjURTZ.mobjcommDB = gobjCommDB
        gobjTENPO.mobjcommDB = gobjCommDB
        gobjSYOHN.mobjcommDB = gobjCommDB
        gobjSIIRE.mobjcommDB = gobjCommDB
        gobjBUMON.mobjcommDB = gobjCommDB
        gobjSETMF.mobjcommDB = gobjCommDB
        gobjSYOHN_H.mobjcommDB = gobjCommDB
        gobjTAXMF.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjSName.mobjcommDB = gobjCommDB
        gobjHACY.mobjcommDB = gobjCommDB
        gobjSystem.mobjcommDB = gobjCommDB
        gobjHinban.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB


#End Region

        ' Start date and time come from the database layer's clock, not the PC's, and are recorded
        ' once here.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        With gobjSystem

            ' The record array is cleared and the company key is set in element 0. fncシステム_get
            ' then fills element 0 with that company's parameters.
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get() = True Then

                gint端数処理 = .mudtSYSTM(0).mintHASU
                ' Only positive values override the default of 100. For example, TADENGYO 0 keeps
                ' 100 and TADENGYO 50 sets 50.
                If 0 < .mudtSYSTM(0).mintTADENGYO Then
                    gintMax棚卸行番号 = .mudtSYSTM(0).mintTADENGYO
                End If
                If 0 < .mudtSYSTM(0).mintIDDENGYO Then
                    gintMax移動行番号 = .mudtSYSTM(0).mintIDDENGYO
                End If
                If 0 < .mudtSYSTM(0).mintSIDENGYO Then
                    gintMax仕入行番号 = .mudtSYSTM(0).mintSIDENGYO
                End If

            Else

                ' This failure returns before the option flags are read, so they keep their prior
                ' values.
                Return "システムパラメータの取得に失敗しました。強制終了いたします。"

            End If
        End With

        '商品マスター店別管理
        With gobjSName
            ' Every option read follows the same pattern: set company, main 999 and a sub code in
            ' element 0, call fncその他名_get, then read VALUE1 and VALUE2 from element 0.
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
        End With
        ' Defaults to 0 when the row is missing. Convert.ToInt32 rounds a decimal half to even, so
        ' 2.5 gives 2 and 3.5 gives 4.
        gintSyohnTenpoLock = 0
        If gobjSName.fncその他名_get Then
            gintSyohnTenpoLock = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1)
        End If
        ' Passed on whether or not the row was found, so the product object always gets 0 or the
        ' stored value.
        gobjSYOHN.mintSyohnTenpoLock = gintSyohnTenpoLock

        '   品番名称色名
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49
        End With
        gblnColorNameType = False
        ' And evaluates both sides, but the flag turns True only when the fetch succeeded and
        ' VALUE1 is above zero. For example, a found row with VALUE1 = 1 sets it.
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnColorNameType = True
        End If

        '   品番名称サイズ名
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50
        End With
        gblnSizeNameType = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnSizeNameType = True
        End If

        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 57
        End With
        gblnUseHT処理日 = False
        gblnUse売上PC処理日 = False
        ' One row carries two switches: VALUE1 for gblnUseHT処理日 and VALUE2 for gblnUse売上PC処理日.
        ' Both are reset to False first.
        If gobjSName.fncその他名_get Then
            If gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnUseHT処理日 = True
            End If
            If gobjSName.mudtSNAME(0).mdecVALUE2 > 0 Then
                gblnUse売上PC処理日 = True
            End If
        End If

        '   発注パック○←英字
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 120
        End With
        gblnPack発注 = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnPack発注 = True
        End If

        '   仕入パック
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 121
        End With
        gblnPack仕入 = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnPack仕入 = True
        End If

        '   棚卸パック
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 122
        End With
        gblnPack棚卸 = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnPack棚卸 = True
        End If

        '   売変パック
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 123
        End With
        gblnPack売変 = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnPack売変 = True
        End If

        '   返品パック
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 124
        End With
        gblnPack返品 = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnPack返品 = True
        End If

        '   移動パック
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 125
        End With
        gblnPack移動 = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnPack移動 = True
        End If

        '   廃棄パック
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 126
        End With
        gblnPack廃棄 = False
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnPack廃棄 = True
        End If

        '   Mate2.0商品マスタ使用
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 95
        End With
        gblnMate2UseSyohn = False
        ' Row 95 decides whether the Mate2.0 product master is used. It follows the same test as
        ' the pack flags.
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnMate2UseSyohn = True
        End If

        '   原価金額処理
        gintRound仕入_原価 = 0
        gintRound仕入_売価 = 0
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 302
        End With
        If gobjSName.fncその他名_get Then
            ' VALUE1 and VALUE2 are decimals, rounded to whole numbers by Convert.ToInt32 in the
            ' same way as row 40.
            gintRound仕入_原価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1)
            gintRound仕入_売価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE2)
        End If
        gintRound移動_原価 = 0
        gintRound移動_売価 = 0
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 303
        End With
        If gobjSName.fncその他名_get Then
            gintRound移動_原価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1)
            gintRound移動_売価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE2)
        End If

        gintRound売上_原価 = 0
        gintRound売上_売価 = 0
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 304
        End With
        If gobjSName.fncその他名_get Then
            gintRound売上_原価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1)
            gintRound売上_売価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE2)
        End If
        gintRound棚卸_原価 = 0
        gintRound棚卸_売価 = 0
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 305
        End With
        If gobjSName.fncその他名_get Then
            gintRound棚卸_原価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1)
            gintRound棚卸_売価 = Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE2)
        End If

        '   自社税率管理
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 244
        End With
        gblnUseMyTax = False
        ' Row 244 decides whether the company's own tax rate handling is used.
        If gobjSName.fncその他名_get And gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
            gblnUseMyTax = True
        End If

        ' Empty string tells the caller that every step succeeded.
        Return ""

    End Function

    ''' <summary>
    ''' Rewrites the history file row by row. Ten-field rows are widened to thirteen, eleven-field
    ''' rows can get the processing date and result appended, and other rows get a month prefix on
    ''' field 9 when it is short. Rows that fncCheckOldData rejects are dropped.
    ''' </summary>
    Public Sub subReMake履歴(ByVal str処理日 As String, ByVal str処理結果 As String)

        Dim fileRecv As String
        Dim fileTemp As String
        Dim str1Line As String
        Dim strRowData() As String
        Dim strDelimiter As String
        Dim intICnt As Integer

        ' Uses Application.StartupPath while the temp path uses gstrAPL_PATH. They match only
        ' after fncStartMain has set gstrAPL_PATH.
        fileRecv = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\" & C_FILE_履歴
        '   デリミタ
        strDelimiter = ","
        str1Line = ""
        fileTemp = gstrAPL_PATH & C_DIR_HANDY & "\" & C_FILE_履歴TEMP

        '   存在チェック
        If My.Computer.FileSystem.FileExists(fileRecv) = False Then
            ' Without a history file nothing happens and no temp file is created.
            Exit Sub
        End If

        '   存在していたら一度削除
        If My.Computer.FileSystem.FileExists(fileTemp) Then
            My.Computer.FileSystem.DeleteFile(fileTemp)
        End If
        ' The empty temp file is created up front, so it exists even if the loop writes nothing.
        ' Each kept row is then appended to it.
        My.Computer.FileSystem.WriteAllText(fileTemp, "", False, System.Text.Encoding.Default)

        Try
            '   文字コードを指定して開く()
            Using tpf As New Microsoft.VisualBasic.FileIO.TextFieldParser(fileRecv, System.Text.Encoding.Default)

                tpf.SetDelimiters(strDelimiter)

                Do Until tpf.EndOfData
                    '   読み込み
                    strRowData = tpf.ReadFields()
                    str1Line = ""
                    Select Case strRowData.Length
                        ' Ten fields become thirteen: fields 0 to 4, a single space, fields 5 to
                        ' 9, then two "---" placeholders.
                        Case 10
                            'JAN,数量,日付,時刻,担当,仕入,帳合,原価,売価,部門
                            str1Line &= strRowData(0) & ","     'テキストファイル名
                            str1Line &= strRowData(1) & ","     'JAN
                            str1Line &= strRowData(2) & ","     '数量
                            str1Line &= strRowData(3) & ","
                            str1Line &= strRowData(4) & ","
                            str1Line &= " " & ","
                            str1Line &= strRowData(5) & ","
                            str1Line &= strRowData(6) & ","
                            str1Line &= strRowData(7) & ","
                            str1Line &= strRowData(8) & ","
                            str1Line &= strRowData(9) & ","
                            str1Line &= "---" & ","               '品名
                            str1Line &= "---"               '品名
                        ' Eleven-field rows are copied unchanged. When str処理日 is non-empty they
                        ' gain two more fields, making thirteen.
                        Case 11

                            'JAN,数量,日付,時刻,担当,仕入,帳合,原価,売価,部門,品名
                            str1Line &= strRowData(0) & ","     'テキストファイル名
                            str1Line &= strRowData(1) & ","     'JAN
                            str1Line &= strRowData(2) & ","     '数量
                            str1Line &= strRowData(3) & ","
                            str1Line &= strRowData(4) & ","
                            str1Line &= strRowData(5) & ","
                            str1Line &= strRowData(6) & ","
                            str1Line &= strRowData(7) & ","
                            str1Line &= strRowData(8) & ","
                            str1Line &= strRowData(9) & ","
                            str1Line &= strRowData(10)           'テキストファイル名
                            If str処理日 <> "" Then
                                str1Line &= "," & str処理日 & "," & str処理結果
                            End If
                        ' Rows with fewer than 10 fields throw on strRowData(9). That goes to the
                        ' Catch below, which leaves the history file as it was.
                        Case Else
                            ' Val reads only the leading number, so a value starting with 5 gets
                            ' "08/", and one starting with 9 or with no number (0) gets "07/".
                            ' Fields of 15 characters or more are left as they are.
                            If strRowData(9).Length < 15 Then
                                Dim intWk日付 As Integer
                                intWk日付 = Val(strRowData(9))
                                If 8 < intWk日付 Or intWk日付 = 0 Then
                                    strRowData(9) = "07/" & strRowData(9)
                                Else
                                    strRowData(9) = "08/" & strRowData(9)
                                End If
                            End If
                            ' Rejoins every field with commas, so these rows keep their field
                            ' count apart from the prefix change.
                            For intICnt = 0 To strRowData.Length - 2
                                str1Line &= strRowData(intICnt) & ","
                            Next
                            str1Line &= strRowData(strRowData.Length - 1)
                    End Select
                    ' The age check reads the row's date: field 9, or field 8 of a ten-field row, which
                    ' the inserted blank moves to 9. Rows it rejects are dropped from the rewritten file.
                    If fncCheckOldData(strRowData(If(strRowData.Length = 10, 8, 9))) = True Then
                        ' Appends one line per kept row, opening and closing the temp file each
                        ' time.
                        My.Computer.FileSystem.WriteAllText(fileTemp, str1Line & vbNewLine, True, System.Text.Encoding.Default)
                    End If

                Loop
            End Using
        Catch ex As Exception
            Dim strMsg As String
            strMsg = "受信履歴の表示処理失敗 ： " & ex.Message
            ' The error message is shown to the user here, and nothing is written to the log.
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On any error the temp file is deleted, so the copy below is skipped and the history
            ' file is left as it was.
            If My.Computer.FileSystem.FileExists(fileTemp) Then
                My.Computer.FileSystem.DeleteFile(fileTemp)
            End If
        End Try
        ' If every row was dropped, the empty temp file empties the history file.
        If My.Computer.FileSystem.FileExists(fileTemp) Then
            ' Overwrites the history file with the rebuilt rows. The temp file remains until the
            ' next rewrite deletes it.
            My.Computer.FileSystem.CopyFile(fileTemp, fileRecv, True)
        End If
    End Sub

    ''' <summary>
    ''' Marks eleven-field rows as deleted by appending ",---,削除", which makes them thirteen fields.
    ''' With blnURI True it marks rows whose field 7 reads as a non-zero number; with False it marks
    ''' rows where field 7 is zero. All other rows pass through unchanged, and no rows are dropped
    ''' by age.
    ''' </summary>
    Public Sub sub受信履歴_削除記入(ByVal blnURI As Boolean)

        Dim fileRecv As String
        Dim fileTemp As String
        Dim str1Line As String
        Dim strRowData() As String
        Dim strDelimiter As String
        Dim intICnt As Integer
        Dim blnWk As Boolean

        fileRecv = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\" & C_FILE_履歴
        '   デリミタ
        strDelimiter = ","
        str1Line = ""
        fileTemp = gstrAPL_PATH & C_DIR_HANDY & "\" & C_FILE_履歴TEMP

        '   存在チェック
        If My.Computer.FileSystem.FileExists(fileRecv) = False Then
            Exit Sub
        End If

        '   存在していたら一度削除
        If My.Computer.FileSystem.FileExists(fileTemp) Then
            ' Removed so that the appends below build a fresh file instead of adding to an old
            ' one.
            My.Computer.FileSystem.DeleteFile(fileTemp)
        End If

        '   文字コードを指定して開く()
        Using tpf As New Microsoft.VisualBasic.FileIO.TextFieldParser(fileRecv, System.Text.Encoding.Default)

            tpf.SetDelimiters(strDelimiter)

            Do Until tpf.EndOfData
                '   読み込み
                strRowData = tpf.ReadFields()
                str1Line = ""
                blnWk = False
                ' Only eleven-field rows can be marked. Rows already marked have thirteen fields
                ' and pass through, so a second call does not mark them twice.
                If strRowData.Length = 11 Then
                    If blnURI = True Then
                        ' For example, field 7 "120" gives 120 and is marked when blnURI is True,
                        ' while an empty field gives 0 and is marked when blnURI is False.
                        If Val(strRowData(7)) <> 0 Then
                            blnWk = True
                        End If
                    Else
                        If Val(strRowData(7)) = 0 Then
                            blnWk = True
                        End If
                    End If
                End If
                If blnWk = True Then
                    str1Line &= strRowData(0) & ","     'テキストファイル名
                    str1Line &= strRowData(1) & ","     'JAN
                    str1Line &= strRowData(2) & ","     '数量
                    str1Line &= strRowData(3) & ","
                    str1Line &= strRowData(4) & ","
                    str1Line &= strRowData(5) & ","
                    str1Line &= strRowData(6) & ","
                    str1Line &= strRowData(7) & ","
                    str1Line &= strRowData(8) & ","
                    str1Line &= strRowData(9) & ","
                    str1Line &= strRowData(10)           'テキストファイル名
                    str1Line &= ",---,削除"
                Else
                    ' Unmarked rows are rejoined field by field with commas.
                    For intICnt = 0 To strRowData.Length - 2
                        str1Line &= strRowData(intICnt) & ","
                    Next
                    str1Line &= strRowData(strRowData.Length - 1)
                End If
                ' Unlike subReMake履歴, this method has no Try: a read or write error goes to the
                ' caller before the copy below, leaving the history file as it was.
                My.Computer.FileSystem.WriteAllText(fileTemp, str1Line & vbNewLine, True, System.Text.Encoding.Default)
            Loop
        End Using

        ' If the history file had no rows, the temp file is never created, so this check leaves
        ' the history file untouched.
        If My.Computer.FileSystem.FileExists(fileTemp) Then
            My.Computer.FileSystem.CopyFile(fileTemp, fileRecv, True)
        End If
    End Sub

    ''' <summary>
    ''' Appends one line, built as the current time, " : " and the message, creating the file if
    ''' needed. The Handy folder must already exist, which fncStartMain ensures.
    ''' </summary>
    Public Sub subPutLog(ByVal strSummary As String)

        Dim strLogPath As String
        Dim strPutLogStr As String

        strLogPath = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\" & C_FILE_LOG
        ' Now.ToString uses the current culture's date format, so the format of log timestamps
        ' follows the PC's settings.
        strPutLogStr = Now.ToString & " : " & strSummary & vbNewLine
        My.Computer.FileSystem.WriteAllText(strLogPath, strPutLogStr, True, System.Text.Encoding.Default)

    End Sub

    ''' <summary>
    ''' Returns False only when the text has a space at index 8 and its first eight characters,
    ''' prefixed with "20", parse to a date earlier than two months before today. In every other
    ''' case it returns True and the row is kept.
    ''' </summary>
    Private Function fncCheckOldData(ByVal strRecvDate As String) As Boolean

        Dim intPosi As Integer
        Dim strWk2Mnth As String

        Try
            ' With no space, IndexOf gives -1 and the row is kept without any date test.
            intPosi = strRecvDate.IndexOf(" "c)
            If intPosi = 8 Then
                strWk2Mnth = "20" & strRecvDate.Substring(0, 8)
                ' CDate parses using the current culture. Text it cannot parse throws, and that is
                ' caught below.
                If CDate(strWk2Mnth) < Today.AddMonths(-2) Then
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a Nothing argument, is written to Handy.Log, and the row is
            ' still kept.
            subPutLog("履歴ﾌｧｲﾙの受信日付ﾁｪｯｸ :" & strRecvDate & "  " & ex.Message)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Splits one fixed-width terminal record into strRowData(0) to (13), in the same order as
    ''' HtFldNum, starting at the first character of the line. Widths
    ''' come from frmMT0601.gudtMyIni. The caller must pass an array of at least 14 elements. A line
    ''' shorter than the sum of the widths makes Substring throw, and the exception is not caught
    ''' here.
    ''' </summary>
    Public Sub subToArrayHtFormat(ByVal str1Line As String, ByRef strRowData() As String)

        Dim intPosi As Integer
        ' The widths are read from the form's default instance each time this runs, so they
        ' reflect whatever gudtMyIni holds at that moment.
        With frmMT0601
            intPosi = 0           '区分
            strRowData(HtFldNum.区分) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_区分)         '区分
            ' intPosi is a running offset: each field starts where the previous one ended. For
            ' example, with 区分 width 2 and 店番 width 4, 店番 takes characters 2 to 5 and 号機 starts at
            ' 6.
            intPosi += .gudtMyIni.Xml桁数_区分
            strRowData(HtFldNum.店番) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_店番)         '店番
            intPosi += .gudtMyIni.Xml桁数_店番
            strRowData(HtFldNum.号機) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_号機)         '号機
            intPosi += .gudtMyIni.Xml桁数_号機
            strRowData(HtFldNum.汎用) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_汎用)         '汎用
            intPosi += .gudtMyIni.Xml桁数_汎用
            ' The 商品 slot takes its width from the JAN setting.
            strRowData(HtFldNum.商品) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_JAN)          'JAN
            intPosi += .gudtMyIni.Xml桁数_JAN
            strRowData(HtFldNum.数量) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_数量)         '数量
            intPosi += .gudtMyIni.Xml桁数_数量
            strRowData(HtFldNum.日付) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_日付)         '日付
            intPosi += .gudtMyIni.Xml桁数_日付
            strRowData(HtFldNum.時刻) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_時刻)         '時刻
            intPosi += .gudtMyIni.Xml桁数_時刻
            strRowData(HtFldNum.担当) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_担当)         '担当
            intPosi += .gudtMyIni.Xml桁数_担当
            strRowData(HtFldNum.仕入) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_仕入先)       '仕入
            intPosi += .gudtMyIni.Xml桁数_仕入先
            strRowData(HtFldNum.帳合) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_帳合先)       '帳合
            intPosi += .gudtMyIni.Xml桁数_帳合先
            strRowData(HtFldNum.原価) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_原価)         '原価
            intPosi += .gudtMyIni.Xml桁数_原価
            strRowData(HtFldNum.売価) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_売価)         '売価
            intPosi += .gudtMyIni.Xml桁数_売価
            ' The last field does not move the offset, so characters after 部門FLG are ignored. No
            ' field is trimmed, so any padding in the record stays in the values.
            strRowData(HtFldNum.部門FLG) = str1Line.Substring(intPosi, .gudtMyIni.Xml桁数_部門FLG)     '部門FLG
        End With

    End Sub

End Module
