' Converts split definition records into shared global slots, builds the main DataTable schema,
' and drives the print-range form that this class controls. The converters expect records already
' split into string arrays. Each copies fixed field positions into the radio-box, item, command or
' report-header arrays and converts text to Integer, Long or Boolean. The write-only properties
' store the auto-run flag, start date and store range in globals before the form is shown. The
' form's Shown handler then either waits for input or, in auto-run, fills the store range, adjusts
' the date, runs the job and closes the form.
#Region "共通項目定義"
#End Region
Imports MT0554.ModHACYU_Main


Partial Public Class mFrmMT0554
    Inherits Form


#Region "変数定義"
    '/* 店舗名称Set　Start */
#End Region

#Region "宣言を定義する(データー定義)"


#End Region

#Region "ラジオボックス定義変換処理(1)"

    ''' <summary>
    ''' Copies one radio-box definition record into slot intCnt. Field 0 is not read; fields 1 to 38
    ''' must all be present, and CInt or CBool throws on a field that does not convert.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intCnt As Integer)

        ' Fields 7 to 38 form eight groups of four per check entry: flag, X, Y and caption. Entry
        ' n uses fields 4n+3 to 4n+6, so entry 3 reads fields 15 to 18.
        gudtラジオボックス項目Data(intCnt).mintFlag = CInt(strData(1))
        ' The group name is stored as given. Only the eight check captions are trimmed.
        gudtラジオボックス項目Data(intCnt).mstrGbxNm = strData(2)
        gudtラジオボックス項目Data(intCnt).mintLocationX = CInt(strData(3))
        gudtラジオボックス項目Data(intCnt).mintLocationY = CInt(strData(4))
        gudtラジオボックス項目Data(intCnt).mintSizeWidth = CInt(strData(5))
        gudtラジオボックス項目Data(intCnt).mintSizeHeight = CInt(strData(6))
        ' CBool accepts True or False text. Numeric text gives True when it is nonzero, and other
        ' text throws InvalidCastException.
        gudtラジオボックス項目Data(intCnt).mblnchkNm1Flag = CBool(strData(7))
        gudtラジオボックス項目Data(intCnt).mintchkNm1_X = CInt(strData(8))
        gudtラジオボックス項目Data(intCnt).mintchkNm1_Y = CInt(strData(9))
        gudtラジオボックス項目Data(intCnt).mstrchkNm1 = strData(10).Trim
        gudtラジオボックス項目Data(intCnt).mblnchkNm2Flag = CBool(strData(11))
        gudtラジオボックス項目Data(intCnt).mintchkNm2_X = CInt(strData(12))
        gudtラジオボックス項目Data(intCnt).mintchkNm2_Y = CInt(strData(13))
        gudtラジオボックス項目Data(intCnt).mstrchkNm2 = strData(14).Trim
        gudtラジオボックス項目Data(intCnt).mblnchkNm3Flag = CBool(strData(15))
        gudtラジオボックス項目Data(intCnt).mintchkNm3_X = CInt(strData(16))
        gudtラジオボックス項目Data(intCnt).mintchkNm3_Y = CInt(strData(17))
        gudtラジオボックス項目Data(intCnt).mstrchkNm3 = strData(18).Trim
        gudtラジオボックス項目Data(intCnt).mblnchkNm4Flag = CBool(strData(19))
        gudtラジオボックス項目Data(intCnt).mintchkNm4_X = CInt(strData(20))
        gudtラジオボックス項目Data(intCnt).mintchkNm4_Y = CInt(strData(21))
        gudtラジオボックス項目Data(intCnt).mstrchkNm4 = strData(22).Trim
        gudtラジオボックス項目Data(intCnt).mblnchkNm5Flag = CBool(strData(23))
        gudtラジオボックス項目Data(intCnt).mintchkNm5_X = CInt(strData(24))
        gudtラジオボックス項目Data(intCnt).mintchkNm5_Y = CInt(strData(25))
        gudtラジオボックス項目Data(intCnt).mstrchkNm5 = strData(26).Trim
        gudtラジオボックス項目Data(intCnt).mblnchkNm6Flag = CBool(strData(27))
        gudtラジオボックス項目Data(intCnt).mintchkNm6_X = CInt(strData(28))
        gudtラジオボックス項目Data(intCnt).mintchkNm6_Y = CInt(strData(29))
        gudtラジオボックス項目Data(intCnt).mstrchkNm6 = strData(30).Trim
        gudtラジオボックス項目Data(intCnt).mblnchkNm7Flag = CBool(strData(31))
        gudtラジオボックス項目Data(intCnt).mintchkNm7_X = CInt(strData(32))
        gudtラジオボックス項目Data(intCnt).mintchkNm7_Y = CInt(strData(33))
        gudtラジオボックス項目Data(intCnt).mstrchkNm7 = strData(34).Trim
        gudtラジオボックス項目Data(intCnt).mblnchkNm8Flag = CBool(strData(35))
        gudtラジオボックス項目Data(intCnt).mintchkNm8_X = CInt(strData(36))
        gudtラジオボックス項目Data(intCnt).mintchkNm8_Y = CInt(strData(37))
        gudtラジオボックス項目Data(intCnt).mstrchkNm8 = strData(38).Trim
    End Sub

#End Region

#Region "各項目定義変換処理(2)"

    ''' <summary>
    ''' Copies one item definition record into slot intCnt; field 0 is not read and fields 1 to 18 are
    ''' expected.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intCnt As Integer)

        ' The name is stored untrimmed. Fields 2 to 10 and 15 to 16 go through CInt, so a blank or
        ' non-numeric field there throws.
        gudt項目Data(intCnt).mstrName = strData(1)
        gudt項目Data(intCnt).mintFlag = CInt(strData(2))
        gudt項目Data(intCnt).mintKey = CInt(strData(3))
        gudt項目Data(intCnt).mintPosX = CInt(strData(4))
        gudt項目Data(intCnt).mintPosY = CInt(strData(5))
        gudt項目Data(intCnt).mintIndex = CInt(strData(6))
        gudt項目Data(intCnt).mintTabStop = CInt(strData(7))
        gudt項目Data(intCnt).mintHome = CInt(strData(8))
        gudt項目Data(intCnt).mintOrder = CInt(strData(9))
        gudt項目Data(intCnt).mintNoteFlag = CInt(strData(10))
        gudt項目Data(intCnt).mstrNoteContents = strData(11)
        ' Field 12 is read only when the flag is 1. For any other flag the value is forced to 0
        ' and the field's content is ignored, but fields 13 to 18 must still exist.
        If gudt項目Data(intCnt).mintFlag = 1 Then
            gudt項目Data(intCnt).mintToTxtFlag = CInt(strData(12))
        Else
            gudt項目Data(intCnt).mintToTxtFlag = 0
        End If

        '/* 範囲 */
        If intCnt = 16 Then
            gudt項目Data(intCnt).mstrInitFrom = strData(13)
            gudt項目Data(intCnt).mstrInitTo = strData(14).Trim
        Else
            gudt項目Data(intCnt).mlngInitFrom = CLng(strData(13))
            gudt項目Data(intCnt).mlngInitTo = CLng(strData(14))
        End If

        ' Fields 17 and 18 are copied as given, with no conversion or trim.
        gudt項目Data(intCnt).mintNnsMaxByte = CInt(strData(15))
        gudt項目Data(intCnt).mintCopyFlag = CInt(strData(16))
        gudt項目Data(intCnt).mstrMemo1 = strData(17)
        gudt項目Data(intCnt).mstrMemo2 = strData(18)

    End Sub

#End Region

#Region "Command項目定義変換処理(4)(帳票全共通)"

    ''' <summary>
    ''' Unlike the other converters, this one starts at field 0. Field i goes to command slot i+1,
    ''' so at most five slots (1 to 5) are filled. Fields past index 4 match no Case and are
    ''' ignored.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        Dim intCnt As Integer
        Dim intStart As Integer
        Dim intMaxData As Integer

        intStart = 0
        ' An empty array has an upper bound of -1, so the loop does not run and all command slots
        ' keep their earlier values.
        intMaxData = strData.GetUpperBound(0)

        For intCnt = intStart To intMaxData

            ' With three fields, slots 1 to 3 are set and slots 4 and 5 keep whatever they held
            ' before.
            Select Case intCnt

                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)

                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)

                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)

                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)

                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)

            End Select

        Next intCnt

    End Sub

#End Region

#Region "帳票ヘッダー項目定義変換処理(99)"

    ''' <summary>
    ''' Copies 30 header captions, fields 1 to 30, into slot intCnt; field 0 is not read.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intCnt As Integer)

        ' Captions are copied verbatim without trimming, and any missing field up to index 30
        ' throws IndexOutOfRangeException.
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm1 = strData(1)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm2 = strData(2)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm3 = strData(3)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm4 = strData(4)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm5 = strData(5)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm6 = strData(6)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm7 = strData(7)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm8 = strData(8)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm9 = strData(9)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm10 = strData(10)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm11 = strData(11)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm12 = strData(12)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm13 = strData(13)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm14 = strData(14)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm15 = strData(15)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm16 = strData(16)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm17 = strData(17)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm18 = strData(18)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm19 = strData(19)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm20 = strData(20)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm21 = strData(21)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm22 = strData(22)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm23 = strData(23)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm24 = strData(24)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm25 = strData(25)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm26 = strData(26)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm27 = strData(27)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm28 = strData(28)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm29 = strData(29)
        gudt帳票ヘッダー項目Data(intCnt).mstrHeaderNm30 = strData(30)

    End Sub

#End Region

    '//* 自動起動フラグ Start *//
    Public WriteOnly Property PblnAutoRun() As Boolean
        Set(ByVal value As Boolean)
            ' The Shown handler reads this flag to choose between interactive and auto-run
            ' behaviour, so it must be set before the form is shown.
            gblnAutoRun = value
        End Set
    End Property
    '//* 自動起動フラグ End *//

    '//* 起動時データー Start *//
    Public WriteOnly Property PintRunDate() As Integer
        Set(ByVal value As Integer)
            ' Zero lets the date check apply its own time-of-day rule. A nonzero value is laid out
            ' by the "0000/00/00" mask as 4-2-2 digits, so 12345678 becomes "1234/56/78".
            gintDate = value

        End Set
    End Property
    '//* 起動時データー End *//

    '//* 起動時店舗コード(s) Start *//
    Public WriteOnly Property PintTenpo_S() As Integer
        Set(ByVal value As Integer)
            ' Copied into the hidden store From box only on the auto-run path.
            mintTENPO_S = value
        End Set
    End Property
    '//* 起動時店舗コード(s) End *//

    '//* 起動時店舗コード(e) Start *//
    Public WriteOnly Property PintTenpo_E() As Integer
        Set(ByVal value As Integer)
            ' Copied into the hidden store To box only on the auto-run path, paired with the start
            ' code.
            mintTENPO_E = value
        End Set
    End Property
    '//* 起動時店舗コード(e) End *//

#Region "メインデーターテーブルの定義"

    ''' <summary>
    ''' Clear removes rows but not columns. Adding a column name that already exists throws, so this
    ''' must run only once for a given table instance.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        gdtbMain.Clear()
        ' Declaring clmPK(1) gives a two-element array, one slot for each key column.
        Dim clmPK(1) As DataColumn

        clmPK(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        clmPK(1) = gdtbMain.Columns.Add("JAN", GetType(Long))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        gdtbMain.Columns("JAN").DefaultValue = 0

        ' TENPO and JAN together form the key. Adding a second row with the same store and JAN
        ' pair throws ConstraintException.
        gdtbMain.PrimaryKey = clmPK

        ' Every column below is given a default, so a newly added row holds 0, False or an empty
        ' string rather than DBNull until a value is written.
        gdtbMain.Columns.Add("GROUP", GetType(Integer))
        gdtbMain.Columns("GROUP").DefaultValue = 0

        gdtbMain.Columns.Add("S_TENPO", GetType(Integer))
        gdtbMain.Columns("S_TENPO").DefaultValue = 0

        gdtbMain.Columns.Add("KUBN", GetType(Integer))
        gdtbMain.Columns("KUBN").DefaultValue = 0

        gdtbMain.Columns.Add("Syohn_Get", GetType(Boolean))
        gdtbMain.Columns("Syohn_Get").DefaultValue = False

        gdtbMain.Columns.Add("ZKOSU", GetType(Integer))
        gdtbMain.Columns("ZKOSU").DefaultValue = 0

        ' The Integer literal 0 is converted to the column's Decimal type when assigned as the
        ' default.
        gdtbMain.Columns.Add("UKIN_O", GetType(Decimal))
        gdtbMain.Columns("UKIN_O").DefaultValue = 0

        gdtbMain.Columns.Add("UKINS_O", GetType(Decimal))
        gdtbMain.Columns("UKINS_O").DefaultValue = 0

        gdtbMain.Columns.Add("UKIN_N", GetType(Decimal))
        gdtbMain.Columns("UKIN_N").DefaultValue = 0

        gdtbMain.Columns.Add("UKINS_N", GetType(Decimal))
        gdtbMain.Columns("UKINS_N").DefaultValue = 0

        gdtbMain.Columns.Add("DKIN_O", GetType(Decimal))
        gdtbMain.Columns("DKIN_O").DefaultValue = 0

        gdtbMain.Columns.Add("DKINS_O", GetType(Decimal))
        gdtbMain.Columns("DKINS_O").DefaultValue = 0

        gdtbMain.Columns.Add("DKIN_N", GetType(Decimal))
        gdtbMain.Columns("DKIN_N").DefaultValue = 0

        gdtbMain.Columns.Add("DKINS_N", GetType(Decimal))
        gdtbMain.Columns("DKINS_N").DefaultValue = 0

        gdtbMain.Columns.Add("MEMO", GetType(String))
        gdtbMain.Columns("MEMO").DefaultValue = ""

        gdtbMain.Columns.Add("TAISYO", GetType(Integer))
        gdtbMain.Columns("TAISYO").DefaultValue = 0

        gdtbMain.Columns.Add("IDO_DENP", GetType(Integer))
        gdtbMain.Columns("IDO_DENP").DefaultValue = 0

        gdtbMain.Columns.Add("IDO_DENP_PR", GetType(Integer))
        gdtbMain.Columns("IDO_DENP_PR").DefaultValue = 0

        gdtbMain.Columns.Add("IDO_GYO", GetType(Integer))
        gdtbMain.Columns("IDO_GYO").DefaultValue = 0

        gdtbMain.Columns.Add("BUMON", GetType(Integer))
        gdtbMain.Columns("BUMON").DefaultValue = 0

        gdtbMain.Columns.Add("SIIRE", GetType(Integer))
        gdtbMain.Columns("SIIRE").DefaultValue = 0

        gdtbMain.Columns.Add("MAKER", GetType(Integer))
        gdtbMain.Columns("MAKER").DefaultValue = 0

        gdtbMain.Columns.Add("HINBAN", GetType(String))
        gdtbMain.Columns("HINBAN").DefaultValue = ""

        gdtbMain.Columns.Add("COLOR", GetType(String))
        gdtbMain.Columns("COLOR").DefaultValue = ""

        gdtbMain.Columns.Add("SSIZE", GetType(String))
        gdtbMain.Columns("SSIZE").DefaultValue = ""

        gdtbMain.Columns.Add("COLONO", GetType(Integer))
        gdtbMain.Columns("COLONO").DefaultValue = 0

        gdtbMain.Columns.Add("SIZENO", GetType(Integer))
        gdtbMain.Columns("SIZENO").DefaultValue = 0

        gdtbMain.Columns.Add("KISETU", GetType(Integer))
        gdtbMain.Columns("KISETU").DefaultValue = 0

        gdtbMain.Columns.Add("ITAK", GetType(Integer))
        gdtbMain.Columns("ITAK").DefaultValue = 0

        gdtbMain.Columns.Add("SIRTAX", GetType(Integer))
        gdtbMain.Columns("SIRTAX").DefaultValue = 0

        gdtbMain.Columns.Add("SIRD_DENP", GetType(Integer))
        gdtbMain.Columns("SIRD_DENP").DefaultValue = 0

        gdtbMain.Columns.Add("SIRD_DENP_PR", GetType(Integer))
        gdtbMain.Columns("SIRD_DENP_PR").DefaultValue = 0

        gdtbMain.Columns.Add("SIRD_GYO", GetType(Integer))
        gdtbMain.Columns("SIRD_GYO").DefaultValue = 0

        gdtbMain.Columns.Add("SIRU_DENP", GetType(Integer))
        gdtbMain.Columns("SIRU_DENP").DefaultValue = 0

        gdtbMain.Columns.Add("SIRU_DENP_PR", GetType(Integer))
        gdtbMain.Columns("SIRU_DENP_PR").DefaultValue = 0

        gdtbMain.Columns.Add("SIRU_GYO", GetType(Integer))
        gdtbMain.Columns("SIRU_GYO").DefaultValue = 0

        gdtbMain.Columns.Add("SOUGAKU", GetType(Integer))
        gdtbMain.Columns("SOUGAKU").DefaultValue = 0

        gdtbMain.Columns.Add("TAXKUBN", GetType(Integer))
        gdtbMain.Columns("TAXKUBN").DefaultValue = 0

        gdtbMain.Columns.Add("TAXKIN", GetType(Decimal))
        gdtbMain.Columns("TAXKIN").DefaultValue = 0

        gdtbMain.Columns.Add("CYOUAI", GetType(Decimal))
        gdtbMain.Columns("CYOUAI").DefaultValue = 0

        gdtbMain.Columns.Add("UKIN_NO", GetType(Decimal))
        gdtbMain.Columns("UKIN_NO").DefaultValue = 0

        gdtbMain.Columns.Add("UKINS_NO", GetType(Decimal))
        gdtbMain.Columns("UKINS_NO").DefaultValue = 0

        gdtbMain.Columns.Add("DKIN_NO", GetType(Decimal))
        gdtbMain.Columns("DKIN_NO").DefaultValue = 0

        gdtbMain.Columns.Add("DKINS_NO", GetType(Decimal))
        gdtbMain.Columns("DKINS_NO").DefaultValue = 0

    End Sub

#End Region

#Region "サブデーターテーブルの定義"

    Private Sub subSubDataTable_Set()

    End Sub

#End Region

    'フォームShownイベント
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲

            ' The report field takes one character. NnsOnlyChar limits it to 0 to 4 and 9, which
            ' the range 0 to 9 alone would not, and the message text states that same set.
            .txtレポートFrom.MaxLength = 1
            .txtレポートFrom.NnsMaxByte = 1
            .txtレポートFrom.NnsMinValue = 0
            .txtレポートFrom.NnsMaxValue = 9
            .txtレポートFrom.NnsOnlyChar = "012349"
            .txtレポートFrom.NnsMsg = "入力は 0-4 9 です。"

            ' The store controls are hidden, yet the auto-run path below still writes the store
            ' codes into the hidden text boxes so the run can read them.
            .lbl店舗.Visible = False
            .lbl店舗から.Visible = False
            .txt店舗From.Visible = False
            .cbo店舗From.Visible = False
            .lbl店舗NmFrom.Visible = False
            .txt店舗To.Visible = False
            .cbo店舗To.Visible = False
            .lbl店舗NmTo.Visible = False


            With gobjKakuDoUp
                ' Passes the same auto-run flag to the shared object so it follows this run's
                ' mode.
                .mblnAutoRun = gblnAutoRun

            End With

            '○自動実行
            If gblnAutoRun = False Then

                ' In interactive mode the date field is selected and focused so the user can type
                ' over it at once.
                .txt日付From.SelectAll()
                .txt日付From.Focus()
            Else
                ' Order matters here: logging is switched off, the store range and date are set,
                ' and only then does the run start. Afterwards the cancel flags and logging are
                ' restored and the form closes without waiting for input.
                gobjCommDB.mbln起動終了No_Log = False
                .txt店舗From.Text = CStr(mintTENPO_S)
                .txt店舗To.Text = CStr(mintTENPO_E)
                ' Must come before the run so the run uses the adjusted date.
                Call subAutoRun_Date_check()

                subAutorun_実行処理()
                .mblnChk_Cancel = True
                gobjCommDB.mbln起動終了No_Log = True
                mblnFrmChg_Cancel = True
                ' Hands the form's staff value back to the global before closing, as the Exit
                ' command does.
                glngIni担当者 = .glngIni担当者
                .Close()

            End If

        End With

    End Sub

    ' ------------------------------------------------------------------------------------------
    ' フォーム呼び出し時の処理
    '
    ' ↓↓↓↓↓カスタマイズする箇所↓↓↓↓↓
    ' ------------------------------------------------------------------------------------------
    Private Sub subAutoRun_Date_check()
        Dim dteDate As Date
        Dim intTime As Integer

        With gFrmプリント範囲

            ' The date text is parsed before the branch, so it must hold a valid date even when a
            ' start date was supplied; otherwise CDate throws.
            dteDate = CDate(.txt日付From.Text)

            If gintDate = 0 Then
                ' The "HHmmdd" format gives hours, minutes and day of month. Because the leading
                ' digits are the hour, the test is true exactly from 12:00 on. For example, 13:05
                ' on day 7 gives 130507, which is at least 120000, while 11:59 on day 31 gives
                ' 115931, which is not.
                intTime = CInt(Format(Now, "HHmmdd"))

                If intTime >= 120000 Then
                    ' AddDays rolls over month and year ends, and the result is written back in
                    ' yyyy/MM/dd form.
                    .txt日付From.Text = Format(dteDate.AddDays(1), "yyyy/MM/dd")
                End If
            Else
                ' The supplied start date replaces the field text, and the time of day is not
                ' checked.
                .txt日付From.Text = Format(gintDate, "0000/00/00")

            End If

        End With


    End Sub

    ' コマンドの選択(CommandButtonからのOutメッセージ)
    Public Sub gFrmプリント範囲_Out(ByVal Index As Integer)

        Dim frmHACYU_設定 As FrmHACYU_設定

        ' Before any command is handled, the progress bar is reset and the message area cleared,
        ' so each command starts from an empty display.
        mblnFrmChg_Cancel = True

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6) 'プログレスバー初期化
            .CntFP.mcntFPstrMsg = "" 'メッセージ消去
            .CntFP.cntsubFP_Disp(5)
            Select Case Index
                Case Is = 17 '/* 設定 */
                    ' The settings form is modal. It is disposed once it closes, and panel display
                    ' 1 is then redrawn.
                    frmHACYU_設定 = New FrmHACYU_設定
                    frmHACYU_設定.ShowDialog()
                    frmHACYU_設定.Dispose()
                    frmHACYU_設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)
                Case Is = 1 ' 終　了
                    ' Exit closes the print-range form and then this form. The flags below are
                    ' still reset to False afterwards.
                    mblnFrmChg_Cancel = True
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()
                Case Is = 3 ' クリア
                    mblnFrmChg_Cancel = True

                Case Is = 12 '/* 実行 */

                    ' The job runs only when the condition check passes; otherwise nothing beyond
                    ' the display reset happens.
                    If Fnc実行条件チェック() = True Then

                        With gobjCommDB
                            ' Message 37 supplies the start text shown in the panel while the job
                            ' runs.
                            If .FncGET_MSG(37, 37) = True Then '/* 処理開始時刻の取得 */
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                            gFrmプリント範囲.CntFP.cntsubFP_Disp(5) 'メッセージ更新
                            ' Refresh repaints the panel immediately, so the start message is
                            ' visible before the long-running call below ties up the UI thread.
                            gFrmプリント範囲.CntFP.Refresh()
                        End With

                        Sub実行処理()

                        ' Once the run returns, the message is cleared again so the panel does not
                        ' keep showing the start text.
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = "" 'メッセージ消去
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                    End If

            End Select
            ' Both cancel flags return to False after every command, including Clear and unknown
            ' indexes.
            .mblnChk_Cancel = False
            mblnFrmChg_Cancel = False

        End With

    End Sub

    '各クラスからのテキストインメッセージ転送
    Public Sub gFrmプリント範囲_TxtIn(ByVal Index As Integer)

        Select Case Index
            Case Is = 27
                '/* 再表示処理 */

        End Select

    End Sub

End Class
