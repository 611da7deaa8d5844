' Builds unit-cost confirmation records and transfer slips for this form from row data.
' SubSITZ_Date_Set loads one delivery or return line at a time into the shared gobjSITZ object. It
' resets the header when the line number is 1 and adds each line's price difference into the slip
' totals. FncSitz_Instrt_Go then passes the gathered slip to gobjSITZ for insertion.
' FncKakuDoUp_Furikae_Out re-sorts gdtbMain and groups its rows into transfer slips by IDO_DENP,
' writing them through SubIdoT_Date_Set and FncIDOTZ_Instrt_Go, first for KUBN 1 rows and then for
' KUBN 5 rows.
Imports System.Data.OracleClient
Imports clsCommDB
Imports cls共通処理
Partial Public Class mFrmMT0554
    Inherits System.Windows.Forms.Form
    '************************************************
    '    PROGRAM-ID : 仮売上入荷照合リスト作成処理
    '    PROGRAM 名 : Ver4.0 仮売上2.3から移設　2011.3.4
    '    作   成   : 2006.4.28
    '        VER   : 1.0
    '    変   更   :
    '        VER   : 5.0.1.0 : 2014/06/02 : 業務処理の中で日付変更した場合、変更が反映されないのを修正
    '************************************************

    ''' <summary>
    ''' 移動履歴用データセット処理
    ''' </summary>
    ''' <param name="Row">明細Row</param>
    ''' <param name="intkubn">区分</param>
    ''' <remarks>MOD_START 20070612 見積り高速化対応</remarks>
    Private Sub SubSITZ_Date_Set(ByVal Row As DataRow, ByVal intkubn As Integer)

        ' Line number of the row within its slip, also used directly as the index into .mudtM.
        Dim intGyo As Integer

        With gobjSITZ 'OBJECTの短縮

            '画面の項目を不足データへセット
            Select Case intkubn

                ' Kind 3 reads the SIRD_ columns and kind 4 reads the SIRU_ columns for the
                ' monitor sequence, line number and slip number.
                Case 3  '納品
                    .mintMoniterSEQ = Row("SIRD_DENP_PR")
                    intGyo = Row("SIRD_GYO")

                Case 4  '返品
                    .mintMoniterSEQ = Row("SIRU_DENP_PR")
                    intGyo = Row("SIRU_GYO")
            End Select

            If intGyo = 1 Then
                ReDim .mudtM(-1)
                .mintM_udt_Max = 0

                With .mudtKey
                    .intKAISYA = gintIni会社
                    ' Both the S_DATE and DDATE key dates come from mintdate at the time of the
                    ' call.
                    .intS_DATE = mintdate
                    .intTENPO = Row("TENPO")
                    .intKUBN = intkubn

                    .intSIIRE = Row("SIIRE")
                    .intDDATE = mintdate
                    .intCYOUAI = Row("CYOUAI")
                End With

                Select Case intkubn
                    Case 3  '納品
                        With .mudtKey
                            ' The slip number fills both the sequence and the slip key fields.
                            .intSEQ = Row("SIRD_DENP")
                            .intDENP = Row("SIRD_DENP")
                        End With
                    Case 4  '返品
                        With .mudtKey
                            .intSEQ = Row("SIRU_DENP")
                            .intDENP = Row("SIRU_DENP")
                        End With
                End Select

                With .mudtT
                    .intGYO = 999
                    .decTKOSU = 0
                    .decTDKEI = 0
                    .decTDKEIS = 0
                    .decTDKEIN = 0
                    .decTUKEI = 0
                    .decTUKEIS = 0
                    .decTUKEIN = 0
                    .decSZEI_TAISYO_D = 0
                    .decSZEI_TAISYO_U = 0
                    .decUZEI_TAISYO_D = 0
                    .decUZEI_TAISYO_U = 0
                    .decHZEI_TAISYO_D = 0
                    .decHZEI_TAISYO_U = 0
                    .decNEBIKI = 0
                    .decSORYO = 0
                    .decTAXKIN = Row("TAXKIN")
                    .intITAK = 0
                    .decSKEI = 0
                    .lngTEGATA = 0
                    .intTEDATE = 0
                    .decTESURYO = 0
                    .lngZAN = 0
                    .strMEMO = Row("MEMO")
                    .intDENPR = 0
                    .decTKKEI = 0
                    .decTKKEIS = 0
                    .decTKKEIN = 0
                    .decTPKEIN = 0
                    .decSZEI_TAISYO_K = 0
                    .decTAXKIN = 0
                    .intEXCODE = 0
                    .intEXDATE = 0
                    .decEXRATE = 0
                    .intNDATE = 0
                    .intODATE = 0
                End With

            End If

            'DB登録用データセット
            ReDim Preserve .mudtM(intGyo)
            .mintM_udt_Max = intGyo

            With .mudtM(intGyo)
                .intMKUBN = 0
                .intGYO = intGyo
                .intBGYO = 1
                .lngTANTO = glngIni担当者

                .intMAKER = Row("MAKER")                                        'メーカーコード
                .intBUMON = Row("BUMON")                                        '部門コード
                .lngJAN = Row("JAN")                                            'ＪＡＮコード
                .intTOKUBAI = 0                                                 '特売フラグ
                .intHAHOU = 0                                                   '發注方法
                .intITAK = Row("ITAK")                                          '委託区分
                .intTAXKUBN = Row("SIRTAX")                                     '課税区分
                .decKOSU = 0                                                    '個数
                .decDKIN = 0                                                    '原単価（本体）
                .decDKINS = 0                                                   '原単価（出荷）
                .decDKINN = 0                                                   '原単価（伝票）
                .decUKIN = 0                                                    '売単価（本体）
                .decUKINS = 0                                                   '売単価（出荷）
                .decUKINN = 0                                                   '売単価（伝票）
                .decDKEI = 0                                                    '原単価計（本体）
                .decDKEIS = 0                                                   '原単価計（出荷）
                .decDKEIN = 0                                                   '原単価計（伝票）
                .decUKEI = 0                                                    '売単価計（本体）
                .decUKEIS = 0                                                   '売単価計（出荷）
                .decUKEIN = 0                                                   '売単価計（伝票）
                ' For deliveries, cost fields are filled only when either delivery confirmation
                ' flag is 91; otherwise they stay at the zeros set above.
                If intkubn = 3 AndAlso (gintKAKU_D_DnFlag = 91 Or gintKAKU_D_UpFlag = 91) Then       '原単価確定あり

                    .decDKIN = Row("DKIN_N")                                        '原単価（本体）
                    .decDKINS = Row("DKINS_N")                                      '原単価（出荷）
                    ' Sign-reversed difference of new minus old cost times ZKOSU. For example, new
                    ' 800, old 1000 and ZKOSU 5 give (800 - 1000) * 5 * -1 = 1000, so a price drop
                    ' yields a positive amount.
                    .decDKEI = (CDec(Row("DKIN_N")) - CDec(Row("DKIN_O"))) * CDec(Row("ZKOSU")) * -1      '原単価計（本体）
                    .decDKEIS = (CDec(Row("DKINS_N")) - CDec(Row("DKINS_O"))) * CDec(Row("ZKOSU")) * -1   '原単価計（出荷）

                    ' SOUGAKU = 1 takes the slip-price figures from the shipping values; any other
                    ' value takes them from the body values.
                    If CInt(Row("SOUGAKU")) = 1 Then

                        .decDKINN = .decDKINS       '原単価（伝票）
                        .decDKEIN = .decDKEIS       '原単価（伝票）計

                    Else

                        .decDKINN = .decDKIN        '原単価（伝票）
                        .decDKEIN = .decDKEI        '原単価（伝票）計

                    End If
                End If

                ' Returns mirror the delivery case with the selling-price columns, gated by the
                ' return confirmation flags.
                If intkubn = 4 AndAlso (gintKAKU_U_DnFlag = 91 Or gintKAKU_U_UpFlag = 91) Then       '原単価確定あり

                    .decUKIN = Row("UKIN_N")                                        '売単価（本体）
                    .decUKINS = Row("UKINS_N")                                      '売単価（出荷）
                    .decUKEI = (CDec(Row("UKIN_N")) - CDec(Row("UKIN_O"))) * CDec(Row("ZKOSU")) * -1          '売単価計（本体）
                    .decUKEIS = (CDec(Row("UKINS_N")) - CDec(Row("UKINS_O"))) * CDec(Row("ZKOSU")) * -1       '売単価計（出荷）

                    If CInt(Row("SOUGAKU")) = 1 Then
                        .decUKINN = .decUKINS       'EDI売単価（伝票）
                        .decUKEIN = .decUKEIS       'EDI売単価（伝票）
                    Else
                        .decUKINN = .decUKIN        'EDI売単価（伝票）
                        .decUKEIN = .decUKEI        'EDI売単価（伝票）
                    End If

                End If
                .intZKOSIN = 0
                .intNDATE = 0
                .intchkDelete = 0
                .intHSDate = 0
                .intHTenpo = 0
                .intHSiire = 0
                .intHDenp = 0
                .intHGyo = 0
                .intHSIDate = 0
                .intHSIKosu = 0
                .intHSIDenp = 0
                .intHSIENDDate = 0

                .strHINBAN = Row("HINBAN")                                      '品番
                .intCOLONO = Row("COLONO")                                      'カラー
                .intSIZENO = Row("SIZENO")      'サイズ
                .intKISETU = Row("KISETU")      '季節
                .decKKEI = 0                    '計画個数
                .decKKEIS = 0                   '計画出荷額
                .decKKEIN = 0                   '計画伝票額
                .decPKEIN = 0                   '延伸伝票額　※2009.12.1　追加

                ' Plan amounts copy the cost totals only for deliveries; they are still 0 here
                ' unless the confirmation branch above ran.
                If intkubn = 3 Then
                    .decKKEI = .decDKEI
                    .decKKEIS = .decDKEIS       '計画出荷額
                    .decKKEIN = .decDKEIN       '計画伝票額
                End If

                .intSIENDDATE = 0
                .intNDATE1 = 0

                .intKIKAKCD1 = 0
                .intKIKAKCD2 = 0
                .intKIKAKCD3 = 0
                .intKIKAKCD4 = 0
                .intKIKAKCD5 = 0
                .intKIKAKCD6 = 0
                .intHINKUBN1 = 0
                .intHINKUBN2 = 0
                .intGENKA = 0
                .intPRES = 0
                .intMGyo = 0

                .intHINBAN_Flag = 0
                .intJAN_Flag = 0
                .strNAME = ""

                .strCOLONAME = Row("COLOR")
                .strSIZENAME = Row("SSIZE")

                .intSIRTAX = 0                  '課税区分
                .intTAG_Flag = 0
                .intLABELNO = 0
                .decTAGKOSU = 0
                .intNDATE = 0
                .strBUMONNM = ""

                ' The current JAN is also kept as the old JAN, so the line starts unchanged.
                .lngJan_Old = Row("JAN")        'JANコード
                .decZKOSU_Old = 0               '最終個数
                .decZDKEI_Old = 0               '原単価計
                .decZUKEI_Old = 0               '売単価計
                .intERR = 0                     '問題データ
                .intALL_DKIN_Chg = 0            '一括の原単価訂正値
            End With

            '伝票計用データセット
            With gobjSITZ

                ' Same condition as the detail fill, so the totals only collect differences that
                ' were actually computed for this line.
                If intkubn = 3 AndAlso (gintKAKU_D_DnFlag = 91 Or gintKAKU_D_UpFlag = 91) Then       '原単価確定あり

                    .mudtT.decTDKEI = .mudtT.decTDKEI + gobjSITZ.mudtM(intGyo).decDKEI          '数量×新原単価－数量×旧原単価の差額
                    .mudtT.decTDKEIS = .mudtT.decTDKEIS + gobjSITZ.mudtM(intGyo).decDKEIS      '数量×新原単価－数量×旧原単価の差額（出荷）
                    .mudtT.decTDKEIN = .mudtT.decTDKEIN + gobjSITZ.mudtM(intGyo).decDKEIN      '数量×新原単価－数量×旧原単価の差額（伝票）

                    ' The slip-price difference goes into one tax bucket by SIRTAX: 0 taxable, 1
                    ' exempt, 2 tax-included. Any other value adds to no bucket.
                    Select Case CInt(Row("SIRTAX"))
                        Case 0  '課税

                            .mudtT.decSZEI_TAISYO_D = .mudtT.decSZEI_TAISYO_D + gobjSITZ.mudtM(intGyo).decDKEIN    '課税対象額（納品）

                        Case 1  '非課税

                            .mudtT.decUZEI_TAISYO_D = .mudtT.decUZEI_TAISYO_D + gobjSITZ.mudtM(intGyo).decDKEIN    '対象外額（納品）

                        Case 2  '非課税・税込

                            .mudtT.decHZEI_TAISYO_D = .mudtT.decHZEI_TAISYO_D + gobjSITZ.mudtM(intGyo).decDKEIN    '非課税・税込（売上・対象額）

                    End Select

                    ' These are copies of the running totals, so after each line they hold the
                    ' slip sum so far.
                    .mudtT.decTKKEI = .mudtT.decTDKEI      '合計額（納品）
                    .mudtT.decTKKEIS = .mudtT.decTDKEIS    '合計額（納品）
                    .mudtT.decTKKEIN = .mudtT.decTDKEIN    '合計額（納品）

                    ' Tax is recomputed from the whole taxable total on every line rather than
                    ' added per line, so after the last line it reflects the full slip.
                    If CInt(Row("SOUGAKU")) = 0 And CInt(Row("TAXKUBN")) = 1 Then  '総額表示・内税方式

                        .mudtT.decTAXKIN = FncTaxKIN_Get(.mudtT.decSZEI_TAISYO_D)    '消費税　※納品
                        .mudtT.decSZEI_TAISYO_K = .mudtT.decSZEI_TAISYO_D                '課税対象額　※納品
                        .mudtT.decTAXKKIN = .mudtT.decTAXKIN                        '消費税金額　※納品

                    End If

                End If

                ' Return totals and tax buckets follow the delivery logic, but no tax amount is
                ' recomputed for returns.
                If intkubn = 4 AndAlso (gintKAKU_U_DnFlag = 91 Or gintKAKU_U_UpFlag = 91) Then       '原単価確定あり

                    .mudtT.decTUKEI = .mudtT.decTUKEI + gobjSITZ.mudtM(intGyo).decUKEI          '数量×新原単価－数量×旧原単価の差額（返品）
                    .mudtT.decTUKEIS = .mudtT.decTUKEIS + gobjSITZ.mudtM(intGyo).decUKEIS      '数量×新原単価－数量×旧原単価の差額（返品出荷）
                    .mudtT.decTUKEIN = .mudtT.decTUKEIN + gobjSITZ.mudtM(intGyo).decUKEIN      '数量×新原単価－数量×旧原単価の差額（返品伝票）

                    Select Case CInt(Row("SIRTAX"))
                        Case 0  '課税

                            .mudtT.decSZEI_TAISYO_U = .mudtT.decSZEI_TAISYO_U + gobjSITZ.mudtM(intGyo).decUKEIN    '課税対象額（返品）

                        Case 1  '非課税

                            .mudtT.decUZEI_TAISYO_U = .mudtT.decUZEI_TAISYO_U + gobjSITZ.mudtM(intGyo).decUKEIN    '対象外額（返品）

                        Case 2  '非課税・税込

                            .mudtT.decHZEI_TAISYO_U = .mudtT.decHZEI_TAISYO_U + gobjSITZ.mudtM(intGyo).decUKEIN    '非課税・税込（売上・対象額）

                    End Select

                End If
            End With

        End With

    End Sub

    '履歴用データ登録
    Private Function FncSitz_Instrt_Go() As Boolean

        FncSitz_Instrt_Go = True
        With gobjSITZ
            ' The history-run setting is copied into gobjSITZ before the insert, and the insert's
            ' result becomes this function's result.
            .mblnMoniter = gintIni履歴実行
            FncSitz_Instrt_Go = .FncKAKUDOUP_Insert_Syori()                                         '＊入庫の移動情報を作成する
        End With

    End Function

    'ＤＢ更新用　消費税額取得
    Private Function FncTaxKIN_Get(ByVal decSouData As Decimal) As Decimal

        ' This provisional value is replaced by the computed tax below.
        FncTaxKIN_Get = decSouData

        With gobjTax

            ' The amount, rounding mode mintHasu and rate mintTaxRitu are loaded into the shared
            ' gobjTax before subTAXIN runs.
            .mdecTAXOutData = decSouData
            .mintInType = mintHasu
            .mintTAX = mintTaxRitu
            .subTAXIN()

            ' Tax is taken as what subTAXIN leaves in mdecTAXInData minus the amount passed in.
            FncTaxKIN_Get = .mdecTAXInData - decSouData

        End With

    End Function

    '2.5.3_MOD_START ↑を実行後にMT0554の原単価確定処理が発生した場合、このSUBへ入る。
    Private Function FncKakuDoUp_Furikae_Out() As Boolean

        ' Starts True. A failed slip write sets it to False, which skips the KUBN 5 pass and
        ' triggers the log entry at the end.
        FncKakuDoUp_Furikae_Out = True

        Dim intDENPOld, intDENPNew, i As Integer

        ' Count taken before the re-sort. It stays valid because every row is imported into the
        ' new table.
        Dim lngCntMax As Integer = gdtbMain.Rows.Count
        Dim drwDisp As DataRow

        Dim strSORT As String = "KUBN ," _
                                & " IDO_DENP ," _
                                & " IDO_GYO "

        Dim dtvSort As DataView = gdtbMain.DefaultView
        Dim dtbOut As DataTable = gdtbMain.Clone

        ' Sorting by kind, slip and line puts each slip's rows next to each other in line order.
        ' The slip-change checks below rely on this, or one slip would be written in several
        ' pieces.
        dtvSort.Sort = strSORT
        For Each DRV As DataRowView In dtvSort
            dtbOut.ImportRow(DRV.Row)
        Next

        ' The old rows are cleared only after ImportRow has copied them, so the sorted table keeps
        ' its data.
        gdtbMain.Clear()
        gdtbMain = dtbOut

        ' Company, program, user and terminal are set once on gobjIDOT for every slip written
        ' below.
        With gobjIDOT
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mlngTANTO = glngIni担当者
            .mintTNMTNO = gintIni端末
        End With '2.3.16

        With gFrmプリント範囲

            '~~~ progres_bar initialize
            .CntFP.mcntFPintPbar(0) = lngCntMax
            ' Bar maximum is the row count and progress starts at 0.
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.Refresh()

        End With

        '振替番号取得
        If gintKAKU_U_DnFlag > 0 And gintKAKU_U_DnFlag < 90 _
                Or gintKAKU_D_DnFlag > 0 And gintKAKU_D_DnFlag < 90 Then
            ' Because And binds tighter than Or, this pass runs when either down flag lies between
            ' 1 and 89.
            intDENPOld = 0
            For i = 0 To lngCntMax - 1

                '~~~ progres_bar is running
                If i Mod 10 = 0 Then
                    ' Updates every tenth row, so i = 0, 10, 20 shows 1, 11, 21.
                    gFrmプリント範囲.CntFP.mcntFPintPbar(1) = i + 1
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                    Call gFrmプリント範囲.CntFP.Refresh()
                End If

                drwDisp = gdtbMain.Rows(i)

                If CInt(drwDisp("KUBN")) = 1 _
                    And CInt(drwDisp("IDO_DENP")) > 0 Then

                    ' Only KUBN 1 rows with a positive slip number take part; all others are
                    ' skipped without affecting grouping.
                    intDENPNew = drwDisp("IDO_DENP")

                    ' A new slip number first writes the slip gathered so far. The first slip has
                    ' nothing to write, so intDENPOld = 0 skips it. A failed write stops the loop.
                    If intDENPNew <> intDENPOld Then
                        If intDENPOld = 0 Then
                        ElseIf FncIDOTZ_Instrt_Go() = True Then
                        Else
                            FncKakuDoUp_Furikae_Out = False
                            Exit For
                        End If
                    End If
                    ' The row is added after any flush of the previous slip, so it opens or
                    ' extends the current slip with kind code 11.
                    Call SubIdoT_Date_Set(drwDisp, 11)
                    intDENPOld = intDENPNew

                End If

            Next

            '最終データ書き込み処理
            If intDENPOld > 0 Then

                ' The loop writes a slip only when the next one begins, so the last gathered slip
                ' is written here.
                If FncIDOTZ_Instrt_Go() = True Then
                Else
                    FncKakuDoUp_Furikae_Out = False
                End If

            End If

        End If

        '返品数量確定修正用
        If gintKAKU_U_UpFlag > 0 And gintKAKU_U_UpFlag < 90 _
                Or gintKAKU_D_UpFlag > 0 And gintKAKU_D_UpFlag < 90 Then

            '移動ありの場合に、処理
            If FncKakuDoUp_Furikae_Out = True Then

                ' This pass starts only if nothing failed so far. It resets the slip tracker and
                ' restarts the same progress bar from the first row.
                intDENPOld = 0
                For i = 0 To lngCntMax - 1

                    '~~~ progres_bar is running
                    If i Mod 10 = 0 Then
                        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = i + 1
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
                        Call gFrmプリント範囲.CntFP.Refresh()
                    End If

                    drwDisp = gdtbMain.Rows(i)

                    If CInt(drwDisp("KUBN")) = 5 _
                        And CInt(drwDisp("IDO_DENP")) > 0 Then

                        intDENPNew = drwDisp("IDO_DENP")

                        If intDENPNew <> intDENPOld Then
                            If intDENPOld = 0 Then
                            ElseIf FncIDOTZ_Instrt_Go() = True Then
                            Else
                                FncKakuDoUp_Furikae_Out = False
                                Exit For
                            End If
                        End If
                        ' KUBN 5 rows are added with kind code 12, grouped by slip in the same way
                        ' as the first pass.
                        Call SubIdoT_Date_Set(drwDisp, 12)
                        intDENPOld = intDENPNew

                    End If

                Next

                '最終データ書き込み処理
                If intDENPOld > 0 Then

                    ' Writes the last KUBN 5 slip, which the loop leaves unwritten.
                    If FncIDOTZ_Instrt_Go() = True Then
                    Else
                        FncKakuDoUp_Furikae_Out = False
                    End If

                End If

            End If

        End If

        ' Any failure in either pass is logged once here, while the return value still reports it
        ' to the caller.
        If FncKakuDoUp_Furikae_Out = False Then gobjCommDB.psbログ出力("MT0554振替出力に失敗しました。")

        ' The bar is set to full whether the passes ran, were skipped or failed.
        gFrmプリント範囲.CntFP.mcntFPintPbar(1) = lngCntMax
        gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

        Call gFrmプリント範囲.CntFP.Refresh()

    End Function

End Class
