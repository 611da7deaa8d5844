' Stand-in for the shared clsCommDB library: the settings file (INI\初期設定.xml beside the
' program, Shift_JIS), the database connection, system date, messages, log and slip numbers.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Data.OracleClient

Namespace clsCommDB

    Public Structure XmlIni
        Public Xml会社 As Integer
        Public Xml店舗 As Integer
        Public Xml名称 As String
        Public Xml端末 As Integer
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As Integer
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As Integer
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As Integer
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As Integer
        Public Xml担当Level As String
        Public XmlメンテMode As Integer
        Public Xml実行チェック As Boolean
        Public XmlSuperPassWord As Integer
        Public XmlPrintNo As Integer
        Public Xml検索 As Integer
        Public Xml処理店舗 As Integer
        Public Xmlプリンター As String
        Public Xml週開始曜日 As Integer
        Public Xml履歴実行 As Integer
        Public XmlSYS_TYPE As Integer
        Public XmlSYSTEM_DIR As String
    End Structure

    Public Class mclsCommDB

        Public mstrPATH As String
        Public Xml初期設定 As XmlIni
        Public gintSYS_TYPE As Integer
        Public mstrSYSTEM_DIR As String
        Public mcnnMate As New OracleConnection
        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String
        Public mbln起動終了No_Log As Boolean
        Public mintIdotzSEQ_999 As Integer
        Public mintIdotzSEQ_888 As Integer
        Public mintSirtzSEQ_999 As Integer
        Public mintSirtzSEQ_888 As Integer

        Private ReadOnly mobjSerializer As New XmlSerializer(GetType(XmlIni))

        Private ReadOnly Property IniFile As String
            Get
                Return Path.Combine(mstrPATH, "INI", "初期設定.xml")
            End Get
        End Property

        ''' <summary>
        ''' Reads the settings file. intRtn 1 is an automatic run, which writes no start or end line.
        ''' </summary>
        Public Function pfc共通開始(ByVal intRtn As Integer) As Boolean
            Try
                Using objReader As New StreamReader(IniFile, Encoding.GetEncoding("Shift_JIS"))
                    Xml初期設定 = CType(mobjSerializer.Deserialize(objReader), XmlIni)
                End Using
            Catch ex As Exception
                Return False
            End Try
            gintSYS_TYPE = Xml初期設定.XmlSYS_TYPE
            mstrSYSTEM_DIR = Xml初期設定.XmlSYSTEM_DIR
            mbln起動終了No_Log = (intRtn = 1)
            If Not mbln起動終了No_Log Then psbログ出力("MT0554,開始")
            Return True
        End Function

        Public Function pfcDBOpen() As Boolean
            Return Succeeds(Sub()
                                mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
                                mcnnMate.Open()
                            End Sub)
        End Function

        Public Sub pfcGetSysdate()
            ' now() and a SELECT with no FROM clause are PostgreSQL forms, which run because
            ' OracleConnection here passes the SQL to Npgsql; through System.Data.OracleClient
            ' against Oracle, the same query would take SYSDATE and FROM DUAL.
            Dim dtb As DataTable = Fill(mcnnMate, "SELECT to_char(now(), 'YYYYMMDD') AS D, to_char(now(), 'HH24MISS') AS T")
            mintSYSDATE = CInt(dtb.Rows(0)("D"))
            mintSYSDATE_Time = CInt(dtb.Rows(0)("T"))
        End Sub

        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            Dim dtb As DataTable = Fill(mcnnMate, "SELECT MSG FROM MSG WHERE NO BETWEEN :FROM_NO AND :TO_NO ORDER BY NO", "FROM_NO", intFrom, "TO_NO", intTo)
            If dtb.Rows.Count = 0 Then Return False
            mstrMsg_1 = CStr(dtb.Rows(0)("MSG"))
            Return True
        End Function

        Public Sub psbログ出力(ByVal strLog As String)
            Dim strFile As String = Path.Combine(mstrPATH, Xml初期設定.XmlLOG_PATH, Xml初期設定.XmlLOG)
            Directory.CreateDirectory(Path.GetDirectoryName(strFile))
            File.AppendAllText(strFile, Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strLog & vbCrLf, New UTF8Encoding(False))
        End Sub

        Private Function NextVal(ByVal strSeq As String) As Integer
            ' nextval('name') is the PostgreSQL call for the next sequence number; on Oracle, that
            ' number comes from name.NEXTVAL.
            Return CInt(Scalar(mcnnMate, "SELECT nextval('" & strSeq & "')"))
        End Function

        Public Sub pfcGetIdotzSEQ_999()
            mintIdotzSEQ_999 = NextVal("IDOTZ_SEQ_999")
        End Sub

        Public Sub pfcGetIdotzSEQ_888()
            mintIdotzSEQ_888 = NextVal("IDOTZ_SEQ_888")
        End Sub

        Public Sub pfcGetSirtzSEQ_999()
            mintSirtzSEQ_999 = NextVal("SIRTZ_SEQ_999")
        End Sub

        Public Sub pfcGetSirtzSEQ_888()
            mintSirtzSEQ_888 = NextVal("SIRTZ_SEQ_888")
        End Sub

        ''' <summary>
        ''' Writes the settings back to the settings file and logs the end.
        ''' </summary>
        Public Sub psb共通終了()
            Using objWriter As New StreamWriter(IniFile, False, Encoding.GetEncoding("Shift_JIS"))
                mobjSerializer.Serialize(objWriter, Xml初期設定)
            End Using
            If Not mbln起動終了No_Log Then psbログ出力("MT0554,終了")
        End Sub

    End Class

End Namespace
