Imports System.Data.OracleClient

'------------------------------------------------------------------------------------
'   共通モジュール : 共有オブジェクト・設定値・画面定義の置き場と起動処理
'------------------------------------------------------------------------------------
Public Module ModHACYU_Main

    '共有オブジェクト
    Public gobjCommDB As New clsCommDB.mclsCommDB
    Public gobjSystm As New clsSystm.mclsSystm
    Public gobjSname As New clsSname.mclsSname
    Public gobjSyohn As New clsSyohn.mclsSyohn
    Public gobjSyohnPR As New clsSYOHNPR.mclsSYOHNPR
    Public gobjTaxMf As New clsTaxMf.mclsTaxMf
    ''' <summary>
    ''' FncTaxKIN_Get sets mdecTAXOutData, mintInType and mintTAX on this shared object, calls
    ''' subTAXIN, and reads back mdecTAXInData. Each call overwrites the inputs left by the previous
    ''' call.
    ''' </summary>
    Public gobjTax As New cls共通処理.clsTax
    Public gobj日付管理 As New cls共通処理.cls日付管理
    Public gobjKakuDoUp As New clsKakuDoUp.mclsKakuDoUp
    ''' <summary>
    ''' Before transfer slips are written, this object receives the company, program id, staff and
    ''' terminal.
    ''' </summary>
    Public gobjIDOT As New clsIDOT.mclsIDOT
    Public gobjSITZ As New clsSITZ.mclsSITZ
    Public gobjBumon As New clsBumon.mclsBumon
    Public gobjSiire As New clsSiire.mclsSiire
    Public gobjSSyohn As New clsSSyohn.mclsSSyohn
    Public gFrmMs_Get As New FrmMs_Get.FrmMs_Get
    ''' <summary>
    ''' The output passes drive this form's CntFP progress bar. Index 0 holds the row total and
    ''' index 1 the current row, refreshed every tenth row.
    ''' </summary>
    Public gFrmプリント範囲 As New Frmプリント範囲.Frmプリント範囲
    ''' <summary>
    ''' Shared password dialog. The settings form shows it modally and then compares its
    ''' mintPassWord with gintIniSuperPassWord; any other value closes that form.
    ''' </summary>
    Public gobjPassWord As New FrmPassWord.FrmPassWord

    'データベース
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Shared transaction. FncUpDate_syohn hands this same object to gobjSyohn and gobjSyohnPR, so
    ''' the price update and the price-history insert for a product run inside one transaction.
    ''' </summary>
    Public mtrnOracle As OracleTransaction

    'データテーブル
    Public gdtbMain As New DataTable
    Public gdtbKakuDoUp As New DataTable
    Public gdtbTenpo As DataTable

    '格下格上データー１件分
    Public Structure ItemData
        Public intTenpoG As Integer
        Public intTenpo As Integer
        Public intKubn As Integer
        Public lngJAN As Long
        Public decUkin_O As Decimal
        Public decUkin_N As Decimal
        Public decUkinS_O As Decimal
        Public decUkinS_N As Decimal
        Public decDkin_O As Decimal
        Public decDkin_N As Decimal
        Public decDkinS_O As Decimal
        Public decDkinS_N As Decimal
        Public strMemo As String
        Public intTaisyo As Integer
        Public strHinban As String
        Public strColor As String
        Public strSsize As String
        Public intBumon As Integer
        Public intSiire As Integer
        Public intMaker As Integer
        Public intColono As Integer
        Public intSizeno As Integer
        Public intkisetu As Integer
    End Structure
    Public Item As ItemData

    '画面定義
    Public gudt項目Data(27) As Frmプリント範囲.udt項目Data
    Public gudtチェックボックス項目Data(2) As Frmプリント範囲.udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As Frmプリント範囲.udtボックス項目Data
    Public gudtCommandData(5) As Frmプリント範囲.udtCommandData

    Public Structure udt帳票ヘッダー項目Data
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data

    '初期設定ファイルの値
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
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
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    ''' <summary>
    ''' Compared for equality with the value entered in gobjPassWord. Any other value closes the
    ''' settings screen.
    ''' </summary>
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    ''' <summary>
    ''' Assigned to gobjSITZ.mblnMoniter before every history insert. The Integer converts to
    ''' Boolean, so 0 gives False and any other value gives True.
    ''' </summary>
    Public gintIni履歴実行 As Integer

    '起動・処理の状態
    Public gblnAutoRun As Boolean
    Public gintDate As Integer
    ''' <summary>
    ''' Written as the program id into gobjIDOT, gobjSITZ and the product price history.
    ''' </summary>
    Public gstrPGMID As String = "MT0554"
    Public gstrAPL_PATH As String
    Public gstrVER As String
    Public gHeaderTitle As String
    Public gstrPrinterNm As String
    Public gintInType As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    ''' <summary>
    ''' The four flags choose the output passes. A value of 91 enables the price-confirm slip
    ''' output: the D flags drive the SIRD slips and the U flags drive the SIRU slips. A value from
    ''' 1 to 89 enables the transfer output instead. The Dn flags select the KUBN 1 rows and the Up
    ''' flags select the KUBN 5 rows. For example, gintKAKU_D_DnFlag = 91 sends KUBN 1 SIRD slips,
    ''' while 5 routes KUBN 1 rows to transfer section 11. A value of 0 enables neither.
    ''' </summary>
    Public gintKAKU_U_DnFlag As Integer
    Public gintKAKU_U_UpFlag As Integer
    Public gintKAKU_D_DnFlag As Integer
    Public gintKAKU_D_UpFlag As Integer
    Public mblnFrmChg_Cancel As Boolean

    'ファンクションキーの色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Wheat
    Public gcolFＣＳＶ As Color = Color.Black

    ' ShowDialog rather than Application.Run: F1 closes this form from inside the range screen's
    ' modal loop, after which Mono's Application.Run would never return.
    Public Sub Main()
        Call New mFrmMT0554().ShowDialog()
    End Sub

End Module
