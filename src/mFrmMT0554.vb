' Acts as a small, borderless launcher form for the print-range dialog. On Load it runs the common
' start-up, opens the Oracle connection or reuses one already open, and shares that connection and
' the common DB object with every master object. It also copies the XML initial settings into
' globals, reads company system and name-table settings, loads the screen-definition XML and
' builds the data tables. On Shown it wires the dialog's events to this form's handlers, hands
' over the item arrays, sets the header and function keys, decides auto-run and shows the dialog
' modally before closing itself. FormClosed writes back some settings, ends the common processing,
' closes the connection only if this form opened it, and releases the shared objects, so Load must
' precede Shown and Shown must precede close.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.Data.OracleClient
Imports NnsTextBox
Imports clsCommDB

Partial Public Class mFrmMT0554
    Inherits System.Windows.Forms.Form

    '------------------------------------------------------------------------------------
    '   Funciton    : mFrmMT0554
    '   Name        : mFrmMT0554
    '   Parameter   :
    '   Comment     :
    '   Uupdate     :
    '------------------------------------------------------------------------------------
    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are disposed only on an explicit Dispose (disposing True), not when
        ' called from finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'mFrmMT0554
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(116, 22)
        Me.ControlBox = False
        Me.ForeColor = System.Drawing.Color.White
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mFrmMT0554"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = ""
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' True only when Load opened the connection itself, so subClose closes it; a connection that
    ''' was already open at Load is left open for its existing owner.
    ''' </summary>
    Private mblnDBOpen As Boolean                                                       'オープン中
    ''' <summary>
    ''' Relative path, later prefixed with the system directory or the application path in
    ''' subXml_画面定義_Read, and also handed to the dialog in Shown.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\MT0554_格下格上適用.xml"                  'XML画面定義ファイル
    Private mstrXml画面定義_File As String                                              'XML画面定義ファイル
    ''' <summary>
    ''' The screen-definition XML is read with this encoding, so the file must be saved as Shift_JIS
    ''' for its Japanese text to deserialize correctly.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = _
            System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Replaced wholesale when the XML is deserialized; Shown reads its printer name to override
    ''' the header's printer slot.
    ''' </summary>
    Public mXml画面定義 As New XmlData()                                                'XML画面定義作成
    ''' <summary>
    ''' One serializer for XmlData is built per form and reused by the XML read.
    ''' </summary>
    Dim serializer As XmlSerializer = _
           New XmlSerializer(GetType(XmlData))

    Private mdecRec_Cnt As Decimal = 0
    Private mdecRec_Cnt_M As Decimal = 0
    Private mdecRec_Cnt_T As Decimal = 0

#Region "データーセットーテーブル"
    '------------------------------------------------------------------------------------
    '   Funciton    : XMLの読込み：XML_File name = "\INI\MT0554_格下格上適用.xml"
    '   Name        : Me.Load(mFrmMT0554_Load)で、 subXml_画面定義_Read()で実行する。
    '   Parameter   : 
    '   Comment     : 
    '   Uupdate     : 
    '------------------------------------------------------------------------------------
    Private Sub subXml_画面定義_Read()

        ' With system type 1 the system directory copy is preferred, and the application folder is
        ' used only when that file does not exist; for example, a missing system copy leaves the
        ' path as the start-up path followed by the relative INI path.
        If gobjCommDB.gintSYS_TYPE = 1 Then
            mstrXml画面定義_File = gobjCommDB.mstrSYSTEM_DIR & mstr画面定義_File
            If System.IO.File.Exists(Me.mstrXml画面定義_File) = False Then
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        Else
            mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
        End If

        ' If the chosen file is also absent, the no-file step runs and the item-data step still
        ' follows, so the form continues either way.
        If System.IO.File.Exists(Me.mstrXml画面定義_File) = True Then

            ' The reader is opened before the Try and is closed on both the success and the
            ' failure path.
            Dim objStreamReader As New StreamReader(Me.mstrXml画面定義_File, Me.Shift_JIS)

            '窓枠項目Dataへ、
            Try
                ' A malformed or mismatched XML throws here and goes to the Catch, skipping the
                ' item-data step.
                Me.mXml画面定義 = CType(serializer.Deserialize(objStreamReader), XmlData)

                objStreamReader.Close()
                ' Item data is built only after a successful deserialize and after the file is
                ' released.
                Call subXml_to_項目Data()

            Catch ex As Exception
                With gobjCommDB
                    ' Message 90/90 is shown only when it can be looked up; either way the
                    ' application then stops.
                    If .FncGET_MSG(90, 90) = True Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With

                ' End terminates the process at once, so FormClosed and subClose do not run on
                ' this path and the connection is not closed by this form.
                objStreamReader.Close()
                End
                Exit Sub
            End Try

        Else
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If

    End Sub

    '----------------------------------------------------------------------
#End Region

#Region "Form定義"


    '------------------------------------------------------------------------------------
    '   Funciton    : mFrmMT0554_FormClosed
    '   Name        : mFrmMT0554_FormClosed
    '   Parameter   :
    '   Comment     :
    '   Uupdate     :
    '------------------------------------------------------------------------------------
    Private Sub mFrmMT0554_FormClosed(ByVal sender As Object, _
     ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Every close of this form, including the one after the dialog returns in Shown, goes
        ' through subClose.
        Call subClose()
    End Sub


    ''' <summary>
    ''' Receives the raw command-line argument text from Command() in Load.
    ''' </summary>
    Private mstrCommand As String                                                   'コマンド受け入れ

    Private mTxtBox As NnsTextBox.NnsTextBox                                        'テキストボックス
    Private mintTag As Integer                                                      'TEXTBOXのTAG
    Private Const C_PGMID As String = "MT0554"                                      'プログラムID

    '------------------------------------------------------------------------------------
    '   Funciton    : subClose
    '   Name        : subClose
    '   Parameter   :
    '   Comment     :
    '   Uupdate     :
    '------------------------------------------------------------------------------------
    Private Sub subClose()
        ' The current operator is written back as five digits (42 becomes "00042") and the level
        ' as one digit, before the common end processing runs.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        '共通クローズ
        gobjCommDB.psb共通終了()

        ' Closes the connection only when this form opened it in Load (see mblnDBOpen).
        If mblnDBOpen = True Then gobjCommDB.mcnnMate.Close()  'DBのクローズ

        ' The shared objects are released after the close, so any later use of these globals in
        ' the process would hit a null reference.
        gobjCommDB = Nothing
        gobjBumon = Nothing                                                            '部門マスター
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjSyohnPR = Nothing
        gobjSiire = Nothing
        gobjTaxMf = Nothing
        gobjSSyohn = Nothing
        gobjKakuDoUp = Nothing
        gFrmMs_Get = Nothing
        gFrmプリント範囲 = Nothing
        gobjIDOT = Nothing
        gobjSITZ = Nothing
    End Sub


#End Region
#Region "Formイベント関連"

    Dim mintStepCo As Integer

    Dim mintZan_S As Integer       '差引残高_始
    Dim mintKYAKU As Integer
    Dim mintHenpin As Integer      '返品
    Dim mintTax As Integer         '消費税
    Dim mintSonota As Integer
    Dim mintHarai As Integer
    Dim mintZan_E As Integer       '差引残高_終

    Dim mintTENPO_S As Integer = 0
    Dim mintTENPO_E As Integer = 99999

    Dim mintdate As Integer     '日付
    Dim mintCd_S As Integer     'コード開始
    Dim mintCd_E As Integer     'コード終了

    Dim mblnSyohn_get As Boolean
    Dim mblnSSyohn_get As Boolean

    Dim mintTenpo As Integer

    Dim mlngJan As Long
    Dim mdecWARITU As Decimal
    Dim mintBaihn As Integer
    Dim mintSyohnUP As Integer
    Dim mintSSyohnUp As Integer
    Dim mintHasu As Integer        '端数処理

    Dim mintTaxRitu As Integer

    Dim mintBakLost_e As Integer
    '------------------------------------------------------------------------------------
    '   Funciton    : mFrmMT0554_Load
    '   Name        : mFrmMT0554_Load
    '   Parameter   :
    '   Comment     :
    '   Update      :
    '------------------------------------------------------------------------------------
    Private Sub mFrmMT0554_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Defaults to 0; set to 1 under auto-run and passed to the common start-up.
        Dim intRtn As Integer

        ' Used as the third header field on the dialog in Shown.
        gstrVER = "Ver " & ProductVersion

        gstrAPL_PATH = Application.StartupPath

        ' The path is set before the common start-up so that it is available to it.
        gobjCommDB.mstrPATH = gstrAPL_PATH                                   'PATHセット

        '共通開始
        If gblnAutoRun Then
            intRtn = 1
        End If
        ' If start-up fails, the user is told and End stops the process immediately.
        If gobjCommDB.pfc共通開始(intRtn) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
            Exit Sub
        End If
        'DBのオープン
        If mcnnMate.State = ConnectionState.Closed Then
            ' A closed connection is opened through the common DB object and adopted here; an
            ' already open one is pushed into the common DB object instead and marked as not
            ' owned.
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
                Exit Sub
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        ' Every master and helper object receives the same connection, so all their queries run on
        ' one session.
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohnPR.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxMf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjKakuDoUp.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        gobjIDOT.mcnnMate = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = gobjCommDB.mcnnMate

        ' Same for the common DB object; the print-range dialog receives it through a differently
        ' named member.
        gobjBumon.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSSyohn.mobjcommDB = gobjCommDB
        gobjSyohnPR.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjTaxMf.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjKakuDoUp.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB


        gobjIDOT.mobjcommDB = gobjCommDB
        gobjSITZ.mobjcommDB = gobjCommDB

        ' The server date and time are fetched first and then kept as the program's start date and
        ' time.
        gobjCommDB.pfcGetSysdate()

        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        ' Initial settings are copied into globals once here; subClose writes only the operator,
        ' level and last CSV write path back.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者

        gintIni複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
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
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni履歴実行 = gobjCommDB.Xml初期設定.Xml履歴実行

        ' Rounding mode stays 0 unless the company's system record is found.
        mintHasu = 0
        With gobjSystm
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get() = True Then
                mintHasu = .mudtSYSTM(0).mintHASU
            End If
        End With

        ' Name-table lookups are keyed by company, main 999 and a sub number; each result is reset
        ' to 0 first, so a missing record leaves the value 0.
        gintInType = 0
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 144
            If .fncその他名_get() = True Then
                gintInType = .mudtSNAME(0).mdecVALUE1
            End If
        End With

        ' Sub 188 supplies two flags from VALUE1 and VALUE2; sub 189 below does the same for a
        ' second pair.
        gintKAKU_U_DnFlag = 0
        gintKAKU_U_UpFlag = 0
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 188
            If .fncその他名_get() = True Then
                gintKAKU_U_DnFlag = .mudtSNAME(0).mdecVALUE1
                gintKAKU_U_UpFlag = .mudtSNAME(0).mdecVALUE2
            End If
        End With


        gintKAKU_D_DnFlag = 0
        gintKAKU_D_UpFlag = 0
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 189
            If .fncその他名_get() = True Then
                gintKAKU_D_DnFlag = .mudtSNAME(0).mdecVALUE1
                gintKAKU_D_UpFlag = .mudtSNAME(0).mdecVALUE2
            End If
        End With

        'Commandデータ
        mstrCommand = Command()

        'xmlの読込み
        Call subXml_画面定義_Read()

        ' The system record is read again to take the period start and closing day for the
        ' company.
        gobjSystm.subシステム_Clear_All()
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME        '期首を取得
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME          '締日を取得

        'マスター設定テーブル
        Call subMainDataTable_Set()


        ' Main tables are set before the sub tables.
        Call subSubDataTable_Set()
    End Sub

#End Region

    '------------------------------------------------------------------------------------
    '   Funciton    : FrmMT0554_Shown
    '   Name        : FrmMT0554_Shown
    '   Parameter   :
    '   Comment     :
    '   Update      :
    '------------------------------------------------------------------------------------
    Private Sub FrmMT0554_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        Dim intcnt As Integer

        ' Raised while the dialog is configured and lowered just before it is shown modally.
        mblnFrmChg_Cancel = True
        With gFrmプリント範囲
            ' Dialog events are routed to this form's handlers; Shown runs once per form, so each
            ' handler is attached once.
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg

            .mstr画面定義_File = mstr画面定義_File
            ' The dialog and this form share the same arrays, so changes made in the dialog are
            ' visible here.
            .gudtCommandData = gudtCommandData
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            .gudt項目Data = gudt項目Data

            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd()

            .Text = gstrPGMID & Replace(Replace(gHeaderTitle, "　", ""), " ", "")

            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' "####0" gives at least one digit with no padding, so store 7 shows as "7"; the
            ' operator is later reformatted as "00000".
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' The printer header slot is overridden only when the XML names a non-blank printer.
            If Len(mXml画面定義.Xmlプリンター.Trim()) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If

            .CntHP.mcntHP_Disp()

            'Ｆキー
            .CntFP.mcntFP_Init()

            ' Only slots 0, 1 and 12 start enabled; 13 and 17 carry labels "F1 " and "F5 " with a
            ' trailing space.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral()
            .CntFP.mcntFPcolFColor(1) = Color.Black
            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink()
            .CntFP.mcntFPcolFColor(3) = Color.Red()
            .CntFP.mcntFPintF_FUNC(5) = False
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示
            .CntFP.mcntFPintF_FUNC(6) = False
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字
            .CntFP.mcntFPintF_FUNC(7) = False
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
            .CntFP.mcntFPintF_FUNC(8) = False
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ

            .CntFP.mcntFPintF_FUNC(12) = True
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White()
            .CntFP.mcntFPcolFColor(12) = Color.Black
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray()
            .CntFP.mcntFPcolFColor(13) = Color.Black
            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray()
            .CntFP.mcntFPcolFColor(17) = Color.Black

            ' Enable flags 1 to 24 are copied into the dialog's key array before the first
            ' display; slot 0 is not copied.
            For intcnt = 1 To 24
                .Fkey(intcnt) = .CntFP.mcntFPintF_FUNC(intcnt)
            Next
            .CntFP.cntsubFP_Disp(1)
            'FKEY
            .mblnChk_Cancel = False
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000") '担当者表示
            .CntHP.mcntHP_Disp()
            ' These overrides win over the copied flags, so F3, 13 and 17 end up enabled even
            ' though their table flags are False, while F5 to F8 stay off.
            .Fkey(1) = True
            .Fkey(3) = True
            .Fkey(5) = False
            .Fkey(6) = False
            .Fkey(7) = False
            .Fkey(8) = False
            .Fkey(12) = True
            .Fkey(13) = True
            .Fkey(17) = True

            ' Keys are applied and auto-run is decided before the modal show, so the dialog sees
            ' the final state.
            .subFkey_Function()
            Call subCommand_処理()
            mblnFrmChg_Cancel = False
            ' Blocks until the dialog closes; the following Close then raises FormClosed and
            ' subClose.
            .ShowDialog()

            ' Under auto-run the common DB object is flagged before close so that end-of-run
            ' logging differs.
            If gblnAutoRun Then
                gobjCommDB.mbln起動終了No_Log = True
            End If
            Me.Close()

        End With
    End Sub


    '------------------------------------------------------------------------------------
    '   Funciton    : subCommand_処理
    '   Name        : subCommand_処理
    '   Parameter   :
    '   Comment     :
    '   Update      :
    '------------------------------------------------------------------------------------
    Private Sub subCommand_処理()

        ' Auto-run already requested at start is kept; otherwise it turns on only when command
        ' entry 1 has text, because a string compared to Nothing also matches an empty string.
        If gblnAutoRun = False Then
            If gudtCommandData(1).mstrConnand = Nothing Then
                gblnAutoRun = False
            Else
                gblnAutoRun = True

            End If

        End If


    End Sub
End Class
