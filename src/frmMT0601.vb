''' <summary>
''' Main form of the program. Its constructor sets the title to gstrPGMID and reads that program's
''' XML file beside the executable into gudtMyIni. Its Load handler then runs fncStartMain and
''' fncInitDB in that order. The form closes itself when the start returns False, or when the
''' database initialization returns a message, which is shown as a warning first.
''' </summary>
Public Class frmMT0601
    Inherits Form

    ''' <summary>
    ''' The widths of the terminal record's fields, read by subToArrayHtFormat.
    ''' </summary>
    <XmlRoot("MT0601B")>
    Public Structure udtMyIni
        Public Xml桁数_区分 As Integer
        Public Xml桁数_店番 As Integer
        Public Xml桁数_号機 As Integer
        Public Xml桁数_汎用 As Integer
        Public Xml桁数_JAN As Integer
        Public Xml桁数_数量 As Integer
        Public Xml桁数_日付 As Integer
        Public Xml桁数_時刻 As Integer
        Public Xml桁数_担当 As Integer
        Public Xml桁数_仕入先 As Integer
        Public Xml桁数_帳合先 As Integer
        Public Xml桁数_原価 As Integer
        Public Xml桁数_売価 As Integer
        Public Xml桁数_部門FLG As Integer
    End Structure

    Public gudtMyIni As udtMyIni

    Public Sub New()
        Me.Text = gstrPGMID
        '   プログラムの設定ファイル
        Using xrd As XmlReader = XmlReader.Create(IO.Path.Combine(Application.StartupPath, gstrPGMID & ".xml"))
            gudtMyIni = CType(New XmlSerializer(GetType(udtMyIni)).Deserialize(xrd), udtMyIni)
        End Using
    End Sub

    Private Sub frmMT0601_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        If fncStartMain() = False Then
            Me.Close()
            Exit Sub
        End If

        Dim strMessage As String = fncInitDB()
        ' An empty string from fncInitDB means the database is ready; any other text is the reason
        ' to stop.
        If strMessage <> "" Then
            MessageBox.Show(strMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
        End If

    End Sub

End Class
