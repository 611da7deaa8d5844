' Reads price markdown and markup records for one apply date, spreads them across stores, and
' fills a working table from them; it also drives the print-range form's store and date fields.
' The report code in txtレポートFrom sets both the store range shown on the form and, through the same
' value, the store group used to read and expand the records. Sub実行処理 (interactive) and
' subAutorun_実行処理 (unattended) run the same chain: set mintdate from txt日付From, fetch the tax
' rate, read and sort gdtbKakuDoUp, build and sort gdtbMain, then register. The steps share class
' state (Item, mintdate, mintTaxRitu, mdecRec_Cnt, gdtbMain, gdtbKakuDoUp), so mintdate must be
' set before any later step runs.
Option Strict Off
Option Explicit On

Partial Public Class mFrmMT0554
    Inherits System.Windows.Forms.Form

#Region "プリント範囲"
    ''' <summary>
    ''' Lost-focus handler. e names the field that lost focus. Only e = 27, the report code field,
    ''' is handled; it resets the store range and whether the store controls are shown.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)
        '--------------------------------------
        ''       機能：ロストフォーカス時イベント
        ''       引数：e=キー情報
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        With gFrmプリント範囲

            ' mintBakLost_e holds the last field handled. A second lost-focus from the same field
            ' is skipped until another field's event clears the way, so leaving the report field
            ' twice in a row does not reset a store range the user has typed.
            If mintBakLost_e = e Then Exit Sub
            mintBakLost_e = e

            Select Case e
                '--> レポート
                Case 27
                    ' CInt throws on a blank or non-numeric report code. Codes not listed here
                    ' leave the store fields and visibility as they were. The fixed ranges must
                    ' match the code bands tested in SubgdtbMain_In_syori.
                    Select Case CInt(.txtレポートFrom.Text)
                        ' Code 0 keeps the full range but shows the store controls and puts the
                        ' cursor in store From, with its text selected so typing replaces the
                        ' default.
                        Case 0  '売上日報（帳票中止）
                            .txt店舗From.Text = "0"
                            .txt店舗To.Text = "99999"
                            .lbl店舗.Visible = True
                            .lbl店舗から.Visible = True
                            .txt店舗From.Visible = True
                            .cbo店舗From.Visible = True
                            .lbl店舗NmFrom.Visible = True
                            .txt店舗To.Visible = True
                            .cbo店舗To.Visible = True
                            .lbl店舗NmTo.Visible = True
                            .txt店舗From.Focus()
                            .txt店舗From.SelectAll()
                        ' Codes 1 to 3 fix a band of 100 store codes and hide the controls so the
                        ' band cannot be edited; for example, code 2 gives 200 to 299.
                        Case 1  'ＧＭＳ売上日報
                            .txt店舗From.Text = "100"
                            .txt店舗To.Text = "199"
                            .lbl店舗.Visible = False
                            .lbl店舗から.Visible = False
                            .txt店舗From.Visible = False
                            .cbo店舗From.Visible = False
                            .lbl店舗NmFrom.Visible = False
                            .txt店舗To.Visible = False
                            .cbo店舗To.Visible = False
                            .lbl店舗NmTo.Visible = False
                        Case 2  'ＫＭ売上日報
                            .txt店舗From.Text = "200"
                            .txt店舗To.Text = "299"
                            .lbl店舗.Visible = False
                            .lbl店舗から.Visible = False
                            .txt店舗From.Visible = False
                            .cbo店舗From.Visible = False
                            .lbl店舗NmFrom.Visible = False
                            .txt店舗To.Visible = False
                            .cbo店舗To.Visible = False
                            .lbl店舗NmTo.Visible = False
                        Case 3  'ＳＭ売上日報
                            .txt店舗From.Text = "300"
                            .txt店舗To.Text = "399"
                            .lbl店舗.Visible = False
                            .lbl店舗から.Visible = False
                            .txt店舗From.Visible = False
                            .cbo店舗From.Visible = False
                            .lbl店舗NmFrom.Visible = False
                            .txt店舗To.Visible = False
                            .cbo店舗To.Visible = False
                            .lbl店舗NmTo.Visible = False
                        ' Codes 4 and 9 read every store (0 to 99999) with the controls hidden.
                        Case 4  '全店売上日報
                            .txt店舗From.Text = "0"
                            .txt店舗To.Text = "99999"
                            .lbl店舗.Visible = False
                            .lbl店舗から.Visible = False
                            .txt店舗From.Visible = False
                            .cbo店舗From.Visible = False
                            .lbl店舗NmFrom.Visible = False
                            .txt店舗To.Visible = False
                            .cbo店舗To.Visible = False
                            .lbl店舗NmTo.Visible = False
                        Case 9  '月別生産性管理表（帳票中止）
                            .txt店舗From.Text = "0"
                            .txt店舗To.Text = "99999"
                            .lbl店舗.Visible = False
                            .lbl店舗から.Visible = False
                            .txt店舗From.Visible = False
                            .cbo店舗From.Visible = False
                            .lbl店舗NmFrom.Visible = False
                            .txt店舗To.Visible = False
                            .cbo店舗To.Visible = False
                            .lbl店舗NmTo.Visible = False
                    End Select

            End Select
        End With

    End Sub
    ''' <summary>
    ''' No statements run for any key, so text changes on the form cause no action here.
    ''' </summary>
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        '--------------------------------------
        ''       機能：テキスト変更
        ''       引数：e=キー情報
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------

    End Sub
    ''' <summary>
    ''' Returns at once while mblnFrmChg_Cancel is True. Cases 1 to 5 hold no statements, so no
    ''' button change alters state; the four handlers below follow the same pattern.
    ''' </summary>
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        '--------------------------------------
        ''       機能：ラジオボタン変更
        ''       引数：e=キー情報
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        If mblnFrmChg_Cancel = True Then Exit Sub

        With gFrmプリント範囲
            Select Case e
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
            End Select
        End With
    End Sub
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        '--------------------------------------
        ''       機能：ラジオボタン変更
        ''       引数：e=キー情報
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        If mblnFrmChg_Cancel = True Then Exit Sub

        With gFrmプリント範囲
            Select Case e
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
            End Select
        End With
    End Sub

    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        '--------------------------------------
        ''       機能：ラジオボタン変更
        ''       引数：e=キー情報
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        If mblnFrmChg_Cancel = True Then Exit Sub

        Select Case e
            Case 4
            Case 5
            Case 1
            Case 2
            Case 3
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        '--------------------------------------
        ''       機能：チェックボックス１変更
        ''       引数：e=キー情報
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        If mblnFrmChg_Cancel = True Then Exit Sub

        Select Case e
            Case 4
            Case 5
            Case 1
            Case 2
            Case 3
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        '--------------------------------------
        ''       機能：チェックボックス２変更
        ''       引数：e=キー情報
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        If mblnFrmChg_Cancel = True Then Exit Sub

        Select Case e
            Case 4
            Case 5
            Case 1
            Case 2
            Case 3
        End Select
    End Sub

    ''' <summary>
    ''' Fills the date fields from the year-month in txt年月From and the report code. CInt throws if
    ''' either text is blank or not numeric once its slashes are removed.
    ''' </summary>
    Private Sub Sub日付設定処理()
        Dim lngJyoken1 As Integer
        Dim lngJyoken2 As Integer
        Dim strTmp As String

        With gFrmプリント範囲
            strTmp = .txt年月From.Text
            strTmp = Replace(strTmp, "/", "")
            lngJyoken2 = CInt(strTmp)
            lngJyoken1 = CInt(.txtレポートFrom.Text)

            ' Code 88 makes the To month equal the From month and shows the day From controls. It
            ' then hands week start, fiscal start and closing day to gobj日付管理 before the form's
            ' two conversion routines are called.
            If lngJyoken1 = 88 Then
                .txt年月To.Text = .txt年月From.Text
                .txt日付From.Visible = True
                .cbo日付From.Visible = True

                ' -- オブジェクト引き渡し条件
                gobj日付管理.mint週開始 = gintIni週開始曜日
                gobj日付管理.mint期首 = gint期首
                gobj日付管理.mint締日 = gint締日

                Call .subSYyyyMm_To_SDate()
                Call .subEYyyyMm_To_EDate()
            Else
                ' For any other code, the report code itself is used as the day of month for the
                ' To date; 99 means month-end.
                Call subTxT日付To_Set(lngJyoken1)
                .txt日付From.Visible = False
                .cbo日付From.Visible = False
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds txt日付To from the YYYYMM digits in txt年月From and a day number. The digits are
    ''' multiplied by 100 and the day is added, then the result is formatted as "0000/00/00".
    ''' </summary>
    Private Sub subTxT日付To_Set(ByVal intDD As Integer)
        ' -- 日付設定処理

        Dim strTmp As String
        Dim dtmDate As Date
        Dim intMatu As Integer
        Dim lngJyoken As Integer

        With gFrmプリント範囲
            strTmp = .txt年月From.Text
            strTmp = Replace(strTmp, "/", "")
            lngJyoken = CInt(strTmp)
            ' The first of the month is built only to call DaysInMonth, so February gives 28 or 29
            ' days as the year requires.
            dtmDate = CDate(Format(lngJyoken * 100 + 1, "0000/00/00"))
            intMatu = System.DateTime.DaysInMonth(dtmDate.Year, dtmDate.Month)
            ' 99 takes the month's last day; any other intDD is added as the day without a range
            ' check, so 15 gives YYYYMM15.
            If intDD = 99 Then
                .txt日付To.Text = Format(lngJyoken * 100 + intMatu, "0000/00/00")
            Else
                .txt日付To.Text = Format(lngJyoken * 100 + intDD, "0000/00/00")
            End If
        End With
    End Sub


#End Region

#Region "実行処理"
    ''' <summary>
    ''' Checks the apply date before a run. A date other than today needs a Yes from the user; No
    ''' makes the function return False.
    ''' </summary>
    Private Function Fnc実行条件チェック() As Boolean
        '--------------------------------------
        ''       機能：入力内容の実行条件チェック
        ''       引数：無し
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        Dim blnRet As Boolean
        Dim strMsg As String
        Dim strビジネスロジック領域 As String
        Dim lngJyoken As Integer
        Dim lngData As Integer

        blnRet = True

        With gFrmプリント範囲

            '-- 適用日付
            strビジネスロジック領域 = .txt日付From.Text
            strビジネスロジック領域 = Replace(strビジネスロジック領域, "/", "")
            lngJyoken = CInt(strビジネスロジック領域)
            ' The apply date with slashes removed is compared as an integer with mintSYSDATE, so
            ' both must be in the same eight-digit day form.
            lngData = gobjCommDB.mintSYSDATE
            If lngJyoken <> lngData Then

                '-- 質問メッセージをだす
                strMsg = "この適用日( " & Format(lngJyoken, "0000/00/00") & " ) は、本日分ではありません。" & vbCrLf
                ' The leading spaces push the second line of the question to the right in the
                ' message box.
                strMsg = strMsg & "                                                    適用してもよろしいですか。"
                If MessageBox.Show(strMsg, "確認", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                    blnRet = False
                End If
            End If
        End With

        Fnc実行条件チェック = blnRet
    End Function

    ''' <summary>
    ''' Interactive run. mintdate is set first because the tax lookup and the read key both use it.
    ''' The result of the final registration step is not checked here.
    ''' </summary>
    Private Sub Sub実行処理()
        '--------------------------------------
        ''       機能：プリント実行処理
        ''       引数：無し
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        '
        Dim strビジネスロジック領域 As String
        '
        With gFrmプリント範囲
            strビジネスロジック領域 = .txt日付From.Text
            strビジネスロジック領域 = Replace(strビジネスロジック領域, "/", "")
            mintdate = CInt(strビジネスロジック領域)
        End With

        ' -- 消費税取得
        Call SubTax_Ritu_Get(mintdate)
        ' -- 格下格上データー取得処理
        Call Fnc適用データ取得処理()
        ' -- 自動実行完了メッセージ：件数
        mdecRec_Cnt = gdtbKakuDoUp.Rows.Count
        '
        If mdecRec_Cnt > 0 Then
            '-- 実行処理
            If Fnc適用データ処理() = True Then
                ' -- 格下格上データー実行登録
                Call Fnc適用データ実行処理()
            End If
        Else
            With gobjCommDB
                ' Message 15,15 goes to the status area only if the fetch succeeds, but the
                ' message box shows mstrMsg_1 in either case.
                If .FncGET_MSG(15, 15) Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
                MsgBox(.mstrMsg_1)
            End With
            ' In this file, cntsubFP_Disp(5) pairs with mcntFPstrMsg and cntsubFP_Disp(6) pairs
            ' with mcntFPintPbar.
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            Call gobjCommDB.psbログ出力("MT0554," & "実行すべき格下格上データーはありませんでした。 ," & "適用日付 : " & CStr(mintdate))
        End If
    End Sub

    ''' <summary>
    ''' Unattended variant. It shows no dialogs, and every outcome, including failures, goes only
    ''' to the log.
    ''' </summary>
    Private Sub subAutorun_実行処理()
        '--------------------------------------
        ''       機能：自動実行（ＯＶＥＲ実行処理）
        ''       引数：無し
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        Dim strビジネスロジック領域 As String
        '
        With gFrmプリント範囲
            ' Same date setup as the interactive run; a blank or non-numeric date throws before
            ' anything is logged.
            strビジネスロジック領域 = .txt日付From.Text
            strビジネスロジック領域 = Replace(strビジネスロジック領域, "/", "")
            mintdate = CInt(strビジネスロジック領域)
        End With
        ' -- 消費税取得
        Call SubTax_Ritu_Get(mintdate)
        ' -- 格下格上データー取得処理
        Call Fnc適用データ取得処理()
        ' -- 自動実行完了メッセージ：件数
        mdecRec_Cnt = gdtbKakuDoUp.Rows.Count
        '
        If mdecRec_Cnt > 0 Then
            '-- 実行処理
            If Fnc適用データ処理() = True Then
                ' -- 格下格上データー実行登録
                If Fnc適用データ実行処理() = False Then
                    ' Each stage writes its own log text with the apply date, so the log shows
                    ' whether reading, building or registering failed.
                    Call gobjCommDB.psbログ出力("MT0554," & "自動実行 ," & "格下格上データー実行処理中にエラーです。 ," & "適用日付 : " & CStr(mintdate))
                End If
            Else
                Call gobjCommDB.psbログ出力("MT0554," & "自動実行 ," & "格下格上データー内部処理中にエラーです。 ," & "適用日付 : " & CStr(mintdate))
            End If
        Else
            Call gobjCommDB.psbログ出力("MT0554," & "自動実行 ," & "実行すべき格下格上データーはありませんでした。 ," & "適用日付 : " & CStr(mintdate))
        End If

    End Sub


    ''' <summary>
    ''' Sets mintTaxRitu from the tax master row for company gintIni会社 and code 1. If the row check
    ''' fails, mintTaxRitu keeps its previous value.
    ''' </summary>
    Private Sub SubTax_Ritu_Get(ByVal intDate As Integer)
        '--------------------------------------
        ''       機能：
        ''       引数：無し
        ''     戻り値：無し
        ''   機能説明：
        '' 備考解説　　：
        ''--------------------------------------
        Dim blnRet As Boolean

        With gobjTaxMf
            .mintKAISYA = gintIni会社
            .mintCD = 1
            blnRet = .fncTAXMF_Check()
            If blnRet = True Then
                ' A change date of 0 (none set) or one later than intDate keeps the old rate
                ' RITU1. If ZDATE equals intDate, RITU2 applies from that day on. CInt rounds a
                ' fractional rate to a whole number.
                If .mintZDATE = 0 Or .mintZDATE > intDate Then
                    mintTaxRitu = CInt(.mdecRITU1)
                Else
                    mintTaxRitu = CInt(.mdecRITU2)
                End If
            End If
        End With

    End Sub

#Region "        内部処理"

    ' --> 実行処理
    Private Function Fnc適用データ処理() As Boolean
        ' Turns each read record into one or more gdtbMain rows and then orders gdtbMain by TENPO
        ' and KUBN. Every path returns True.
        Dim blnRet As Boolean = True
        Dim dtwMaxRow As Integer
        Dim w As Integer
        Dim drowWork As DataRow
        Dim strSortKey As String
        Dim dtbSort As DataTable
        Dim dtvMeisaiSort As DataView
        Dim drwvMeisaiSort As DataRowView
        '

        dtwMaxRow = gdtbKakuDoUp.Rows.Count
        With gFrmプリント範囲

            ''--- 全件処理メセージ
            .CntFP.mcntFPstrMsg = "格下格上データー処理中です。"
            .CntFP.cntsubFP_Disp(5)
            ' Slot 0 of the progress bar holds the maximum and slot 1 the current position.
            .CntFP.mcntFPintPbar(0) = dtwMaxRow
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()

            gdtbMain.Clear()
            For w = 0 To dtwMaxRow - 1

                '=== 10件ごとにプログレスバーの表示を更新する
                If (w Mod 10) = 0 Then
                    .CntFP.mcntFPintPbar(1) = w + 1
                    .CntFP.cntsubFP_Disp(6)
                    .CntFP.Refresh()
                End If

                drowWork = gdtbKakuDoUp.Rows(w)

                ' Item is shared state that the expansion routines below read. A DBNull in any of
                ' these columns throws when it is converted to the field's type.
                Item.intTenpoG = drowWork("GRUP")
                Item.intTenpo = drowWork("TENPO")
                Item.intKubn = drowWork("KUBN")
                Item.lngJAN = drowWork("JAN")
                Item.decUkin_O = drowWork("UKIN_O")
                Item.decUkin_N = drowWork("UKIN_N")
                Item.decUkinS_O = drowWork("UKINS_O")
                Item.decUkinS_N = drowWork("UKINS_N")
                Item.decDkin_O = drowWork("DKIN_O")
                Item.decDkin_N = drowWork("DKIN_N")
                Item.decDkinS_O = drowWork("DKINS_O")
                Item.decDkinS_N = drowWork("DKINS_N")
                Item.strMemo = drowWork("MEMO")
                Item.intTaisyo = drowWork("TAISYO")
                Item.strHinban = drowWork("HINBAN")
                Item.strColor = drowWork("COLOR")
                Item.strSsize = drowWork("SSIZE")
                Item.intBumon = drowWork("BUMON")
                Item.intSiire = drowWork("SIIRE")
                Item.intMaker = drowWork("MAKER")
                Item.intColono = drowWork("COLONO")
                Item.intSizeno = drowWork("SIZENO")
                Item.intkisetu = drowWork("KISETU")

                ' Only records with a positive new selling price are expanded; records at zero or
                ' below are skipped.
                If Item.decUkin_N > 0 Then
                    Call SubgdtbMain_In_syori()
                End If
            Next w

            .CntFP.mcntFPintPbar(1) = dtwMaxRow
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()

            strSortKey = "TENPO , KUBN "
            dtvMeisaiSort = gdtbMain.DefaultView
            ' Clone copies the schema and key but no rows. Sorting the DefaultView does not
            ' reorder Rows, so rows are imported in view order to make the new order real.
            dtbSort = gdtbMain.Clone
            '
            dtvMeisaiSort.Sort = strSortKey
            '
            For Each drwvMeisaiSort In dtvMeisaiSort
                dtbSort.ImportRow(drwvMeisaiSort.Row)
            Next drwvMeisaiSort
            '
            gdtbMain.Clear()
            ' gdtbMain now points to the sorted copy; the old table was cleared only after its
            ' rows had been imported.
            gdtbMain = dtbSort
            '
            '-- ステータスバー消す
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
        End With

        Fnc適用データ処理 = blnRet
    End Function

    ''' <summary>
    ''' Expands the current record by its group. Group 0 uses the record's own store. Groups 1 to 3
    ''' repeat for each store code in the band, and group 4 repeats for every store; other group
    ''' values add nothing. For example, with store codes 150, 210, 250 and 310, group 2 calls
    ''' SubgdtbMain_In_Syohn for 210 and 250.
    ''' </summary>
    Private Sub SubgdtbMain_In_syori()
        'clsSyohn.mclsSyohn
        Dim dtwMaxRow As Integer
        Dim R As Integer
        Dim drowWork As DataRow
        '
        gdtbTenpo = gFrmプリント範囲.gdtbTenpo
        dtwMaxRow = gdtbTenpo.Rows.Count
        '
        Select Case Item.intTenpoG
            Case 0 '---全て
                Call SubgdtbMain_In_Syohn()
            Case 1 '---ＧＭＳ
                For R = 0 To dtwMaxRow - 1
                    drowWork = gdtbTenpo.Rows(R)
                    '
                    If CInt(drowWork("CD")) >= 100 And CInt(drowWork("CD")) < 200 Then
                        ' Item.intTenpo is overwritten for each matching store; the next record
                        ' resets it from its own TENPO column.
                        Item.intTenpo = drowWork("CD")
                        Call SubgdtbMain_In_Syohn()
                    End If
                Next R
            Case 2 '---ＫＭ
                For R = 0 To dtwMaxRow - 1
                    drowWork = gdtbTenpo.Rows(R)
                    '
                    If CInt(drowWork("CD")) >= 200 And CInt(drowWork("CD")) < 300 Then
                        Item.intTenpo = drowWork("CD")
                        Call SubgdtbMain_In_Syohn()
                    End If
                Next R
            Case 3 '---ＳＭ
                For R = 0 To dtwMaxRow - 1
                    drowWork = gdtbTenpo.Rows(R)
                    '
                    If CInt(drowWork("CD")) >= 300 And CInt(drowWork("CD")) < 400 Then
                        Item.intTenpo = drowWork("CD")
                        Call SubgdtbMain_In_Syohn()
                    End If
                Next R
            Case 4 '---全店
                For R = 0 To dtwMaxRow - 1
                    drowWork = gdtbTenpo.Rows(R)
                    '
                    Item.intTenpo = drowWork("CD")
                    Call SubgdtbMain_In_Syohn()
                Next R
        End Select
    End Sub

    ''' <summary>
    ''' Adds or updates the gdtbMain row keyed by store and JAN. Rows.Find with a two-value array
    ''' needs gdtbMain's primary key to be those two columns in that order.
    ''' </summary>
    Private Sub SubgdtbMain_In_Syohn()
        'clsSyohn.mclsSyohn
        '
        Dim strSyohn_Key(1) As Object
        Dim drowFind As DataRow
        Dim Sv_Tenpo As Integer
        '
        Sv_Tenpo = 0
        ' Sv_Tenpo is the base code of the store's band, for example 215 gives 200. Stores outside
        ' 100 to 399 give 0.
        If Item.intTenpo >= 100 And Item.intTenpo < 200 Then
            Sv_Tenpo = 100
        ElseIf Item.intTenpo >= 200 And Item.intTenpo < 300 Then
            Sv_Tenpo = 200
        ElseIf Item.intTenpo >= 300 And Item.intTenpo < 400 Then
            Sv_Tenpo = 300
        End If
        '
        strSyohn_Key(0) = Item.intTenpo
        strSyohn_Key(1) = Item.lngJAN
        '
        drowFind = gdtbMain.Rows.Find(strSyohn_Key)
        '
        If drowFind Is Nothing Then
            ' -- 新データー
            drowFind = gdtbMain.NewRow
            ' New row: old prices and attributes come from the first product lookup that succeeds,
            ' in order: the store itself, then the band base store, then store 0.
            drowFind("GROUP") = Item.intTenpoG
            drowFind("TENPO") = Item.intTenpo
            drowFind("JAN") = Item.lngJAN
            '
            With gobjSyohn
                .mintKaisya = gintIni会社
                .mintTenpo = Item.intTenpo
                .mlngCd = Item.lngJAN
                '
                If .fncSyohn_Check = True Then

                    '-- 商品データーにあり

                    drowFind("SYOHN_Get") = True
                    '
                    If .Fnc在庫売価原価取得() Then

                        ' Only a hit on the store itself keeps its stock quantity; the two
                        ' fallbacks below set stock to 0. If the price fetch fails, the old-value
                        ' columns stay unset.
                        drowFind("ZKOSU") = .mdecZKOSU

                        Call SubgdtbMain_In_NewSyohn_UpDate(drowFind)
                    End If
                Else
                    '-- 商品データーにない
                    '-- JANがプラチナラベルかチェック
                    .mintTenpo = Sv_Tenpo
                    .mlngCd = Item.lngJAN
                    '
                    If .fncSyohn_Check = True Then
                        '-- 商品データーにあり
                        drowFind("S_TENPO") = Sv_Tenpo

                        If .Fnc在庫売価原価取得() Then

                            drowFind("ZKOSU") = 0
                            Call SubgdtbMain_In_NewSyohn_UpDate(drowFind)
                        End If
                    Else
                        ' The store 0 lookup skips fncSyohn_Check and calls the price fetch
                        ' directly.
                        .mintTenpo = 0
                        .mlngCd = Item.lngJAN
                        ' -- 共通から取得する
                        If .Fnc在庫売価原価取得() Then
                            drowFind("ZKOSU") = 0
                            Call SubgdtbMain_In_NewSyohn_UpDate(drowFind)
                        End If
                    End If
                End If
            End With
            '
            ' -- 変動するデーター
            Call SubgdtbMain_In_Syohn_UpDate(drowFind)
            ' The row is added only after all its columns are set. A later record with the same
            ' store and JAN takes the Else path and overwrites only the changing values, so the
            ' last record wins.
            gdtbMain.Rows.Add(drowFind)
        Else
            '-- 変動するデーター
            Call SubgdtbMain_In_Syohn_UpDate(drowFind)
        End If
    End Sub

    ''' <summary>
    ''' Copies old prices and attributes from element 0 of mudtSYOHN, filled by the last Fnc在庫売価原価取得
    ''' call; that is why every call here comes right after a successful fetch. Color and size are
    ''' trimmed. KIKAKCD1 to 3 go to SOUGAKU, TAXKUBN and CYOUAI in that order.
    ''' </summary>
    Private Sub SubgdtbMain_In_NewSyohn_UpDate(ByVal RowFind As DataRow)
        'clsSYOHN.mclsSYOHN
        With gobjSyohn
            RowFind("UKIN_O") = .mudtSYOHN(0).mdecUKIN
            RowFind("UKINS_O") = .mudtSYOHN(0).mdecUKINS
            RowFind("DKIN_O") = .mudtSYOHN(0).mdecDKIN
            RowFind("DKINS_O") = .mudtSYOHN(0).mdecDKINS
            RowFind("BUMON") = .mudtSYOHN(0).mintBUMON
            RowFind("SIIRE") = .mudtSYOHN(0).mintSIIRE
            RowFind("MAKER") = .mudtSYOHN(0).mintMAKER
            RowFind("HINBAN") = .mudtSYOHN(0).mstrHINBAN
            RowFind("COLOR") = Trim(.mudtSYOHN(0).mstrCOLOR)
            RowFind("SSIZE") = Trim(.mudtSYOHN(0).mstrSSIZE)
            RowFind("COLONO") = .mudtSYOHN(0).mintCOLONO
            RowFind("SIZENO") = .mudtSYOHN(0).mintSIZENO
            RowFind("KISETU") = .mudtSYOHN(0).mintKISETU
            RowFind("ITAK") = .mudtSYOHN(0).mintITAK
            RowFind("SIRTAX") = .mudtSYOHN(0).mintSIRTAX
            RowFind("SOUGAKU") = .mudtSYOHN(0).mintKIKAKCD1
            RowFind("TAXKUBN") = .mudtSYOHN(0).mintKIKAKCD2
            RowFind("CYOUAI") = .mudtSYOHN(0).mintKIKAKCD3
        End With
    End Sub

    ''' <summary>
    ''' Writes the record's new values and also its old values into the *_NO columns. These are kept
    ''' apart from the *_O columns taken from the product master, so both sets of old prices sit
    ''' side by side.
    ''' </summary>
    Private Sub SubgdtbMain_In_Syohn_UpDate(ByVal RowFind As DataRow)
        RowFind("KUBN") = Item.intKubn
        RowFind("UKIN_N") = Item.decUkin_N
        RowFind("UKINS_N") = Item.decUkinS_N
        RowFind("DKIN_N") = Item.decDkin_N
        RowFind("DKINS_N") = Item.decDkinS_N
        RowFind("MEMO") = Item.strMemo
        RowFind("TAISYO") = Item.intTaisyo

        RowFind("UKIN_NO") = Item.decUkin_O
        RowFind("UKINS_NO") = Item.decUkinS_O
        RowFind("DKIN_NO") = Item.decDkin_O
        RowFind("DKINS_NO") = Item.decDkinS_O
    End Sub

    ''' <summary>
    ''' 格下格上データー取得
    ''' </summary>
    ''' <returns>TRUE 取得ｵｯｹｰ　FALSE ﾀﾞﾒ</returns>
    ''' <remarks></remarks>
    Private Function Fnc適用データ取得処理() As Boolean
        ' Clears gdtbKakuDoUp, reads into it, and replaces it with a copy sorted by DENP then GYO.
        ' If the read reports failure, the table is left as the read left it and True is still
        ' returned.
        Dim blnRet As Boolean = True
        Dim dtbSort As DataTable
        Dim dtvMeisaiSort As DataView
        Dim strSortKey As String
        Dim drwvMeisaiSort As DataRowView
        '
        strSortKey = " DENP , GYO "

        ' Clearing first stops rows from an earlier run from mixing with this read.
        gdtbKakuDoUp.Clear()

        ' -- 変更データー取得
        If Fnc適用データ取得処理_Go() = True Then
            '
            '-- 取得データー
            mdecRec_Cnt = gdtbKakuDoUp.Rows.Count
            '
            If mdecRec_Cnt > 0 Then
                dtvMeisaiSort = gdtbKakuDoUp.DefaultView
                ' Same clone-and-import pattern as the gdtbMain sort, since a view sort does not
                ' reorder the table's rows.
                dtbSort = gdtbKakuDoUp.Clone
                '
                dtvMeisaiSort.Sort = strSortKey
                '
                For Each drwvMeisaiSort In dtvMeisaiSort
                    dtbSort.ImportRow(drwvMeisaiSort.Row)
                Next drwvMeisaiSort
                '
                gdtbKakuDoUp.Clear()
                gdtbKakuDoUp = dtbSort

            End If
        End If

        ' -- 終
        Fnc適用データ取得処理 = blnRet
    End Function

    ''' <summary>
    ''' Builds the read key from company, mintdate, group and store range, then fills gdtbKakuDoUp.
    ''' mintdate must already be set. For codes 1 to 3 the range is the fixed band written by the
    ''' lost-focus handler.
    ''' </summary>
    Private Function Fnc適用データ取得処理_Go() As Boolean
        '--------------------------------------
        ''       機能：
        ''       引数：無し
        ''       戻値：取得結果
        ''     機能説明：
        ''     備考　　：
        ''--------------------------------------
        Dim blnRet As Boolean = True
        '
        With gobjKakuDoUp
            .mudtKEY.mintKAISYA = gintIni会社
            .mudtKEY.mintSDATE = mintdate
            ' The report code doubles as the store group key for the read. Its values 0 to 4
            ' select the expansion in SubgdtbMain_In_syori.
            .mudtKEY.mintGRUP = CInt(gFrmプリント範囲.txtレポートFrom.Text)
            ' CInt throws if a store field is blank or not numeric; codes 0, 4 and 9 set 0 and
            ' 99999 by default.
            .mudtKEY.intTenpoFrom = CInt(gFrmプリント範囲.txt店舗From.Text)
            .mudtKEY.intTenpoTo = CInt(gFrmプリント範囲.txt店舗To.Text)
            '
            blnRet = .FncKakuDoUp_Read_実行(gdtbKakuDoUp)
        End With

        Fnc適用データ取得処理_Go = blnRet
    End Function

#End Region

#End Region

End Class '---　この行は消さない！
