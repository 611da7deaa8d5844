' Applies the price-down/price-up data held in gdtbMain as a chain of stages, each shown on the
' gFrmプリント範囲.CntFP progress display. The first two stages re-sort gdtbMain and stamp slip numbers
' and line numbers onto qualifying rows, fetching numbers through gobjCommDB. Then one Oracle
' transaction is begun on mcnnMate and shared through mtrnOracle with gobjIDOT, gobjSITZ,
' gobjSyohn, gobjSyohnPR and gobjKakuDoUp while the remaining stages run in a fixed order. The
' first stage to return False stops the chain. The transaction is committed and success logged
' only when every stage returns True.
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports ORACLE = System.Data.OracleClient

Partial Public Class mFrmMT0554
    Inherits System.Windows.Forms.Form

#Region " 変数宣言 "

#End Region

#Region "　商品マスター及び他データー作成処理 "
    ''---------------------------------------------------------------------------------------------------------------
    ''''' <summary>
    ''''' 商品マスター及び他データー作成処理
    ''''' </summary>
    ''''' <returns>Boolean</returns>
    ''''' <remarks></remarks>
    ''---------------------------------------------------------------------------------------------------------------
    Private Function Fnc適用データ実行処理() As Boolean
        ' Holds the overall result: it starts True, and the failing stage's Else branch sets it
        ' False so the rest of the chain is skipped.
        Dim flgOK As Boolean

        flgOK = True
        ' Each stage follows the same pattern: set the CntFP message, redisplay and Refresh so the
        ' text appears before the long-running call, then run the stage.
        With gFrmプリント範囲
            .CntFP.mcntFPstrMsg = "格下格上データー振替処理中です。"
            .CntFP.cntsubFP_Disp(5)
            .CntFP.Refresh()
            ' The transfer and purchase numbering stages run before BeginTransaction, so their
            ' sequence fetches through gobjCommDB are not part of the transaction committed below.
            If FncKakuDOUP_Frikae_Syori() Then
                .CntFP.mcntFPstrMsg = "格下格上データー仕入処理中です。"
                .CntFP.cntsubFP_Disp(5)
                .CntFP.Refresh()
                If FncKakuDOUP_Sitz_Syori() Then
                    ' Both helper objects are reinitialised before the new transaction is handed
                    ' to them, so they do not reuse values from an earlier run.
                    gobjIDOT.Sub初期設定()
                    gobjSITZ.Sub初期設定()
                    ' From here on every write goes through this one transaction: it is stored in
                    ' mtrnOracle, given to gobjIDOT and gobjSITZ here, and passed on to the
                    ' product and price-change objects inside the later stages.
                    mtrnOracle = mcnnMate.BeginTransaction
                    gobjIDOT.mtrnOracle = mtrnOracle
                    gobjSITZ.mtrnOracle = mtrnOracle
                    .CntFP.mcntFPstrMsg = "格下格上データー新規商品処理中です。"
                    .CntFP.cntsubFP_Disp(5)
                    .CntFP.Refresh()
                    If FncKakuDoUp_NEW_Syohn() Then
                        .CntFP.mcntFPstrMsg = "格下格上データー商品処理中です。"
                        .CntFP.cntsubFP_Disp(5)
                        .CntFP.Refresh()
                        If FncKakuDoUp_UpDate_Syohn() Then
                            .CntFP.mcntFPstrMsg = "格下格上データー振替作成処理中です。"
                            .CntFP.cntsubFP_Disp(5)
                            .CntFP.Refresh()
                            If FncKakuDoUp_Furikae_Out() Then
                                .CntFP.mcntFPstrMsg = "格下格上データー仕入作成処理中です。"
                                .CntFP.cntsubFP_Disp(5)
                                .CntFP.Refresh()
                                If FncKakuDoUp_Sitz_Out() Then
                                    .CntFP.mcntFPstrMsg = "格下格上データー後処理中です。"
                                    .CntFP.cntsubFP_Disp(5)
                                    .CntFP.Refresh()
                                    ' An empty Then branch means success: flgOK stays True. Every
                                    ' Else below records a failure of the matching stage.
                                    If FncKakuDoUp_End_UpDate() Then

                                    Else
                                        flgOK = False
                                    End If
                                Else
                                    flgOK = False
                                End If
                            Else
                                flgOK = False
                            End If
                        Else
                            flgOK = False
                        End If
                    Else
                        flgOK = False
                    End If
                Else
                    flgOK = False
                End If
            Else
                flgOK = False
            End If
            ''---処理終了---
            .CntFP.mcntFPstrMsg = ""
            ' The progress message is cleared whether or not the chain succeeded.
            .CntFP.cntsubFP_Disp(5)
            .CntFP.Refresh()

            If flgOK = True Then
                mtrnOracle.Commit()
                ' The logged data count is the row count of gdtbKakuDoUp, not of gdtbMain. The
                ' apply date comes from mintdate.
                gobjCommDB.psbログ出力("MT0554," & "格下格上適用は正常終了しました。 ," & _
                                "適用日付 : " & mintdate & " ," & _
                                "データー数 : " & Format(gdtbKakuDoUp.Rows.Count, "0"))
                ' In automatic runs the success message box is suppressed, so no user interaction
                ' is needed. The log line is still written.
                If gblnAutoRun = False Then
                    MsgBox("格下格上適用は正常終了しました。")
                End If
            End If
        End With
        Return flgOK
    End Function
    ''-------------------------------------------------------------------------------
    ''
    '' 格下格上ファイルの更新
    ''
    ''-------------------------------------------------------------------------------
    Private Function FncKakuDoUp_End_UpDate() As Boolean

        ' Final stage: loads the key values into gobjKakuDoUp and runs its update. It joins the
        ' shared transaction, so its changes are committed or not together with all earlier
        ' stages.
        Dim flgOK As Boolean                    '' データ更新結果
        flgOK = True
        With gobjKakuDoUp

            ''---格下格上クラスのプロパティーの設定 画面情報---
            .mblnOutmtrnOracle = True                                           '' トランザクション("1"=トランザクション実行する)
            ' mblnOutmtrnOracle = True together with the shared mtrnOracle makes the update part
            ' of the transaction begun in Fnc適用データ実行処理, not a separate unit.
            .mtrnOracle = mtrnOracle                                            '' トランザクション

            ''--入力条件
            .mudtKEY.mintKAISYA = gintIni会社                               '' 格下格上取引先コード
            .mudtKEY.mintSDATE = mintdate                                   '' 適用デイト
            .mintTNMTNO = gintIni端末                                       '' 端末番号
            .mstrPGMID = gstrPGMID                                          '' PgmID

            ' The group and store range are read straight from the form's text boxes. CType to
            ' Integer throws InvalidCastException for blank or non-numeric text, and no exception
            ' is caught in this method.
            .mudtKEY.mintGRUP = CType(gFrmプリント範囲.txtレポートFrom.Text, Integer)
            .mudtKEY.intTenpoFrom = CType(gFrmプリント範囲.txt店舗From.Text, Integer)
            .mudtKEY.intTenpoTo = CType(gFrmプリント範囲.txt店舗To.Text, Integer)

            ''---格下格上ファイルの更新---
            flgOK = .FncKakuDoUp_UpDate_実行()
        End With

        ' Only the failure is logged here. The caller logs success after commit.
        If flgOK = False Then
            gobjCommDB.psbログ出力("MT0554格下格上ファイルの更新に失敗しました。")
        End If
        Return flgOK
    End Function

#Region "　格下格上振替商品移動処理 "

    ''---------------------------------------------------------------------------------------------------------------
    ''''' <summary>
    ''''' 格下格上振替商品移動処理
    ''''' </summary>
    ''''' <returns>Boolean</returns>
    ''''' <remarks></remarks>
    ''---------------------------------------------------------------------------------------------------------------
    Private Function FncKakuDOUP_Frikae_Syori() As Boolean

        ' Rebuilds gdtbMain in KUBN, TENPO, JAN order, then runs the price-down and price-up
        ' transfer numbering passes in that order. The numbering passes depend on this order,
        ' because each store's rows must be adjacent for a slip to cover them.
        Dim foreachRow As DataRowView
        Dim flgOK As Boolean   '' データ更新結果
        Dim tdtbTemp As DataTable
        Dim tdvTenpo As DataView
        Dim tstrSORT As String
        flgOK = True
        tstrSORT = "KUBN , TENPO , JAN "
        tdvTenpo = gdtbMain.DefaultView
        ' Clone copies only the schema. The rows are then imported one by one in the view's sorted
        ' order, so the new table's physical row order is the sorted order.
        tdtbTemp = gdtbMain.Clone
        '' ***** 店舗順にソート *****
        tdvTenpo.Sort = tstrSORT
        For Each foreachRow In tdvTenpo
            tdtbTemp.ImportRow(foreachRow.Row)
        Next foreachRow
        ' The old table is emptied and gdtbMain is repointed to the sorted copy. Code indexing
        ' gdtbMain.Rows by position from here on therefore sees sorted order.
        gdtbMain.Clear()
        gdtbMain = tdtbTemp
        '' ***** 商品異動ファイル書込処理 *****
        If FncKakuDo_Frikae_Syori() Then
            If FncKakuUp_Frikae_Syori() Then

            Else
                flgOK = False
            End If
        Else
            flgOK = False
        End If

        Return flgOK
    End Function

    ''' <summary>
    ''' Numbers the price-down (KUBN = 1) rows for movement slips. Each qualifying row gets the
    ''' current slip number in IDO_DENP, an optional history slip number in IDO_DENP_PR, and its
    ''' line number in IDO_GYO.
    ''' </summary>
    Private Function FncKakuDo_Frikae_Syori() As Boolean
        Dim flgOK As Boolean   '' データ更新結
        flgOK = True
        Dim intOLD_DENP As Integer
        Dim intOLD_DENP_PR As Integer
        Dim lngCount As Integer
        Dim lngmax As Integer
        Dim intOLD_TENPO As Integer
        Dim intTENPO As Integer
        Dim intGYO As Integer
        Dim drwRow As DataRow
        lngmax = gdtbMain.Rows.Count
        With gFrmプリント範囲
            ' Sets the progress bar maximum to the row count and the position to zero.
            ' FncKakuUp_Frikae_Syori reuses this maximum.
            .CntFP.mcntFPintPbar(0) = lngmax
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
            ' And binds tighter than Or, so the test reads: U flag in 1..89, or D flag in 1..89. A
            ' value of 0 or 90 and above on both flags skips the whole pass.
            If gintKAKU_U_DnFlag > 0 And gintKAKU_U_DnFlag < 90 Or _
            gintKAKU_D_DnFlag > 0 And gintKAKU_D_DnFlag < 90 Then
                ' ------------------------------------------------------------------------------------------------------
                '     更新前(変更前商品値段でダミー倉庫へ振替)
                '         KUBN = 1
                '         D締まで、U締までのが大きい方
                ' ------------------------------------------------------------------------------------------------------
                intOLD_TENPO = -1
                ' Because intOLD_TENPO starts at -1, which is never a store code, the first
                ' qualifying row always fetches a new slip number.
                intGYO = 0
                For lngCount = 0 To lngmax - 1
                    ' The bar is refreshed only on rows 0, 10, 20, and so on, showing lngCount +
                    ' 1, to limit repainting cost on large tables.
                    If lngCount Mod 10 = 0 Then
                        .CntFP.mcntFPintPbar(1) = lngCount + 1
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()
                    End If
                    drwRow = gdtbMain.Rows(lngCount)
                    ' Only rows with KUBN 1, TAISYO 0 and a positive ZKOSU are numbered. All other
                    ' rows keep whatever IDO_* values they already had.
                    If CInt(drwRow("KUBN")) = 1 And CInt(drwRow("TAISYO")) = 0 And CDec(drwRow("ZKOSU")) > 0 Then

                        ' A row whose old and new UKIN and DKIN are both unchanged is skipped
                        ' without consuming a line number or updating intOLD_TENPO.
                        If CDec(drwRow("UKIN_O")) = CDec(drwRow("UKIN_N")) And _
                        CDec(drwRow("DKIN_O")) = CDec(drwRow("DKIN_N")) Then
                            Continue For
                        End If

                        intTENPO = drwRow("TENPO")
                        If intTENPO <> intOLD_TENPO Or intGYO > 99 Then
                            gobjCommDB.pfcGetIdotzSEQ_999()
                            intOLD_DENP = gobjCommDB.mintIdotzSEQ_999
                            ' The history sequence is fetched only when gintIni履歴実行 is 1.
                            ' Otherwise intOLD_DENP_PR keeps its Integer default of 0, and 0 is
                            ' written to IDO_DENP_PR.
                            If gintIni履歴実行 = 1 Then
                                gobjCommDB.pfcGetIdotzSEQ_888()
                                intOLD_DENP_PR = gobjCommDB.mintIdotzSEQ_888
                            End If

                            intGYO = 0
                        End If

                        intGYO = intGYO + 1
                        ' Every row written between two fetches shares one IDO_DENP. This relies
                        ' on the KUBN, TENPO, JAN sort, because without it a store reappearing
                        ' later would open an extra slip.
                        drwRow("IDO_DENP") = intOLD_DENP
                        drwRow("IDO_DENP_PR") = intOLD_DENP_PR
                        drwRow("IDO_GYO") = intGYO
                        intOLD_TENPO = intTENPO
                    End If
                Next
                ' The bar is set to full after the loop, because the periodic refresh can stop up
                ' to nine rows short.
                .CntFP.mcntFPintPbar(1) = lngmax
                .CntFP.cntsubFP_Disp(6)
                .CntFP.Refresh()
            End If
        End With
        Return flgOK
    End Function

    ''' <summary>
    ''' Price-up (KUBN = 5) counterpart of FncKakuDo_Frikae_Syori, gated on the up flags instead of
    ''' the down flags. It writes the same IDO_* columns, but starts its own slip and line counters,
    ''' so KUBN 5 rows never share a slip with KUBN 1 rows.
    ''' </summary>
    Private Function FncKakuUp_Frikae_Syori() As Boolean
        Dim flgOK As Boolean   '' データ更新結
        flgOK = True
        Dim intOLD_DENP As Integer
        Dim intOLD_DENP_PR As Integer
        Dim lngCount As Integer
        Dim lngmax As Integer
        Dim intOLD_TENPO As Integer
        Dim intTENPO As Integer
        Dim intGYO As Integer
        Dim drwRow As DataRow
        lngmax = gdtbMain.Rows.Count
        With gFrmプリント範囲
            ' As in the down pass, And binds before Or, so either up flag being in 1..89 enables
            ' the pass.
            If gintKAKU_U_UpFlag > 0 And gintKAKU_U_UpFlag < 90 Or _
       gintKAKU_D_UpFlag > 0 And gintKAKU_D_UpFlag < 90 Then

                ' ------------------------------------------------------------------------------------------------------
                '     更新前(後処理)
                '         KUBN = 5 = 格上
                '         U締めのみ対象、改訂日＞＝U締めまで、
                '         ある場合、1行しか無い
                ' ------------------------------------------------------------------------------------------------------
                intOLD_TENPO = -1
                ' No bar maximum is set before this loop. The bars during the loop use the maximum
                ' left by FncKakuDo_Frikae_Syori, which was the same gdtbMain row count.
                intGYO = 0
                For lngCount = 0 To lngmax - 1
                    If lngCount Mod 10 = 0 Then
                        .CntFP.mcntFPintPbar(1) = lngCount + 1
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()
                    End If
                    drwRow = gdtbMain.Rows(lngCount)
                    ' The same filter as the down pass, but for KUBN 5. Unchanged-price rows are
                    ' skipped without using a line number.
                    If CInt(drwRow("KUBN")) = 5 And CInt(drwRow("TAISYO")) = 0 And CDec(drwRow("ZKOSU")) > 0 Then

                        If CDec(drwRow("UKIN_O")) = CDec(drwRow("UKIN_N")) And _
                        CDec(drwRow("DKIN_O")) = CDec(drwRow("DKIN_N")) Then
                            Continue For
                        End If

                        intTENPO = drwRow("TENPO")
                        ' Slip breaks follow the same rule as the down pass: a store change or
                        ' more than 99 lines already on the slip.
                        If intTENPO <> intOLD_TENPO Or intGYO > 99 Then
                            gobjCommDB.pfcGetIdotzSEQ_999()
                            intOLD_DENP = gobjCommDB.mintIdotzSEQ_999
                            If gintIni履歴実行 = 1 Then
                                gobjCommDB.pfcGetIdotzSEQ_888()
                                intOLD_DENP_PR = gobjCommDB.mintIdotzSEQ_888
                            End If


                            intGYO = 0
                        End If

                        intGYO = intGYO + 1
                        drwRow("IDO_DENP") = intOLD_DENP
                        drwRow("IDO_DENP_PR") = intOLD_DENP_PR
                        drwRow("IDO_GYO") = intGYO
                        intOLD_TENPO = intTENPO
                    End If
                Next
            End If
            ' After this pass the bar is left with its maximum at the row count and its position
            ' at zero, ready for the next stage.
            .CntFP.mcntFPintPbar(0) = lngmax
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
        End With
        Return flgOK
    End Function


#End Region
#Region "　格下格上仕入送信対象分 "

    ''---------------------------------------------------------------------------------------------------------------
    ''''' <summary>
    ''''' 格下格上仕入処理
    ''''' </summary>
    ''''' <returns>Boolean</returns>
    ''''' <remarks></remarks>
    ''---------------------------------------------------------------------------------------------------------------
    Private Function FncKakuDOUP_Sitz_Syori() As Boolean

        ' Re-sorts gdtbMain by KUBN, TENPO, SIIRE, JAN and runs the purchase-slip numbering passes
        ' for price-down and then price-up rows. ImportRow carries the IDO_* values set in the
        ' transfer stage into the new table. SIIRE is added to the sort so that the rows for each
        ' store and supplier are adjacent.
        Dim foreachRow As DataRowView
        Dim flgOK As Boolean   '' データ更新結果
        Dim tdtbTemp As DataTable
        Dim tdvTenpo As DataView
        Dim tstrSORT As String
        flgOK = True
        tstrSORT = "KUBN , TENPO , SIIRE , JAN "
        tdvTenpo = gdtbMain.DefaultView
        tdtbTemp = gdtbMain.Clone
        '' ***** 店舗順にソート *****
        tdvTenpo.Sort = tstrSORT
        For Each foreachRow In tdvTenpo
            tdtbTemp.ImportRow(foreachRow.Row)
        Next foreachRow
        ' As in the transfer stage, gdtbMain is replaced by the re-sorted copy, and the positional
        ' loops that follow depend on this order.
        gdtbMain.Clear()
        gdtbMain = tdtbTemp
        '' ***** 商品異動ファイル書込処理 *****
        If FncKakuDo_Sitz_Syori() Then
            If FncKakuUP_Sitz_Syori() Then

            Else
                flgOK = False
            End If
        Else
            flgOK = False
        End If

        Return flgOK
    End Function

    ''' <summary>
    ''' Numbers KUBN 1 rows for purchase slips in up to two independent passes. When
    ''' gintKAKU_D_DnFlag is 91, rows whose DKIN changed get SIRD_* numbers. When gintKAKU_U_DnFlag
    ''' is 91, rows whose UKIN changed get SIRU_* numbers. A row whose DKIN and UKIN both changed
    ''' can receive both sets.
    ''' </summary>
    Private Function FncKakuDo_Sitz_Syori() As Boolean
        Dim flgOK As Boolean   '' データ更新結
        flgOK = True
        Dim intOLD_DENP As Integer
        Dim intOLD_DENP_PR As Integer
        Dim lngCount As Integer
        Dim lngmax As Integer
        Dim intOLD_TENPO As Integer
        Dim intOLD_SIIRE As Integer
        Dim intTENPO As Integer
        Dim intSIIRE As Integer
        Dim intGYO As Integer
        Dim drwRow As DataRow
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()

            lngmax = gdtbMain.Rows.Count
            ' Only the exact value 91 enables this pass. A flag of 91 never satisfies the 1..89
            ' test used by the transfer stage.
            If gintKAKU_D_DnFlag = 91 Then

                ' ------------------------------------------------------------------------------------------------------
                '     更新前(後処理)
                '         KUBN = 1
                ' ------------------------------------------------------------------------------------------------------
                intOLD_TENPO = -1
                ' Both trackers start at -1, so the first qualifying row always opens a new
                ' purchase slip.
                intOLD_SIIRE = -1
                intGYO = 0
                For lngCount = 0 To lngmax - 1
                    If lngCount Mod 10 = 0 Then
                        .CntFP.mcntFPintPbar(1) = lngCount + 1
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()
                    End If
                    drwRow = gdtbMain.Rows(lngCount)
                    If CInt(drwRow("KUBN")) = 1 And CInt(drwRow("TAISYO")) = 0 And CDec(drwRow("ZKOSU")) > 0 Then

                        ' Only the DKIN pair is compared in this pass. A change in UKIN alone does
                        ' not qualify a row for a SIRD number.
                        If CDec(drwRow("DKIN_O")) = CDec(drwRow("DKIN_N")) Then
                            Continue For
                        End If

                        intTENPO = drwRow("TENPO")
                        intSIIRE = drwRow("SIIRE")

                        ' A purchase slip breaks on a change of store, a change of supplier, or
                        ' once 100 lines are reached. For example, two suppliers in one store give
                        ' two slips even when each has only one row.
                        If intTENPO <> intOLD_TENPO Or _
                        intSIIRE <> intOLD_SIIRE Or intGYO > 99 Then
                            ' Purchase slips draw from the Sirtz sequences, not the Idotz
                            ' sequences used for movement slips.
                            gobjCommDB.pfcGetSirtzSEQ_999()
                            intOLD_DENP = gobjCommDB.mintSirtzSEQ_999
                            If gintIni履歴実行 = 1 Then
                                gobjCommDB.pfcGetSirtzSEQ_888()
                                intOLD_DENP_PR = gobjCommDB.mintSirtzSEQ_888

                            End If


                            intGYO = 0
                        End If
                        intGYO = intGYO + 1
                        ' The SIRD_* columns are written only for qualifying rows. Skipped rows
                        ' keep their existing values.
                        drwRow("SIRD_DENP") = intOLD_DENP
                        drwRow("SIRD_DENP_PR") = intOLD_DENP_PR
                        drwRow("SIRD_GYO") = intGYO
                        intOLD_TENPO = intTENPO
                        intOLD_SIIRE = intSIIRE
                    End If
                Next
            End If

            If gintKAKU_U_DnFlag = 91 Then

                ' ------------------------------------------------------------------------------------------------------
                '     更新前(後処理)
                '         KUBN = 1
                ' ------------------------------------------------------------------------------------------------------
                intOLD_TENPO = -1
                ' The trackers are reset, so the SIRU numbering starts fresh slips and never
                ' continues a slip opened by the SIRD pass.
                intOLD_SIIRE = -1
                intGYO = 0
                For lngCount = 0 To lngmax - 1
                    If lngCount Mod 10 = 0 Then
                        .CntFP.mcntFPintPbar(1) = lngCount + 1
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()
                    End If
                    drwRow = gdtbMain.Rows(lngCount)
                    If CInt(drwRow("KUBN")) = 1 And CInt(drwRow("TAISYO")) = 0 And CDec(drwRow("ZKOSU")) > 0 Then

                        ' Only the UKIN pair is compared in this pass, so a DKIN-only change does
                        ' not get a SIRU number.
                        If CDec(drwRow("UKIN_O")) = CDec(drwRow("UKIN_N")) Then
                            Continue For
                        End If

                        intTENPO = drwRow("TENPO")
                        intSIIRE = drwRow("SIIRE")

                        If intTENPO <> intOLD_TENPO Or _
                        intSIIRE <> intOLD_SIIRE Or intGYO > 99 Then
                            gobjCommDB.pfcGetSirtzSEQ_999()
                            intOLD_DENP = gobjCommDB.mintSirtzSEQ_999
                            If gintIni履歴実行 = 1 Then
                                gobjCommDB.pfcGetSirtzSEQ_888()
                                intOLD_DENP_PR = gobjCommDB.mintSirtzSEQ_888

                            End If


                            intGYO = 0
                        End If
                        intGYO = intGYO + 1
                        ' The slip numbers come from the same Sirtz sequences as the SIRD pass,
                        ' but each SIRU slip fetches its own numbers.
                        drwRow("SIRU_DENP") = intOLD_DENP
                        drwRow("SIRU_DENP_PR") = intOLD_DENP_PR
                        drwRow("SIRU_GYO") = intGYO
                        intOLD_TENPO = intTENPO
                        intOLD_SIIRE = intSIIRE
                    End If
                Next
            End If

            ' Marks the bar complete after both passes, whether or not either pass ran.
            .CntFP.mcntFPintPbar(1) = gdtbMain.Rows.Count
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
        End With
        Return flgOK
    End Function

    ''' <summary>
    ''' Price-up (KUBN = 5) counterpart of FncKakuDo_Sitz_Syori. gintKAKU_D_UpFlag = 91 drives the
    ''' SIRD_* numbering on DKIN changes, and gintKAKU_U_UpFlag = 91 drives the SIRU_* numbering on
    ''' UKIN changes.
    ''' </summary>
    Private Function FncKakuUP_Sitz_Syori() As Boolean
        Dim flgOK As Boolean   '' データ更新結
        flgOK = True
        Dim intOLD_DENP As Integer
        Dim intOLD_DENP_PR As Integer
        Dim lngCount As Integer
        Dim lngmax As Integer
        Dim intOLD_TENPO As Integer
        Dim intOLD_SIIRE As Integer
        Dim intTENPO As Integer
        Dim intSIIRE As Integer
        Dim intGYO As Integer
        Dim drwRow As DataRow
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = gdtbMain.Rows.Count
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
            lngmax = gdtbMain.Rows.Count
            ''---格上変更前---
            If gintKAKU_D_UpFlag = 91 Then
                ' ------------------------------------------------------------------------------------------------------
                '     更新前(後処理)
                '         KUBN = 5 = 格上
                ' ------------------------------------------------------------------------------------------------------
                intOLD_TENPO = -1
                ' Fresh trackers make the first qualifying KUBN 5 row open a new slip, even when
                ' it has the same store and supplier as the last KUBN 1 row numbered before.
                intOLD_SIIRE = -1
                intGYO = 0
                For lngCount = 0 To lngmax - 1
                    If lngCount Mod 10 = 0 Then
                        .CntFP.mcntFPintPbar(1) = lngCount + 1
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()
                    End If
                    drwRow = gdtbMain.Rows(lngCount)
                    ' This filter matches the down pass except for KUBN 5. Rows with KUBN 1 keep
                    ' the numbers assigned by FncKakuDo_Sitz_Syori.
                    If CInt(drwRow("KUBN")) = 5 And CInt(drwRow("TAISYO")) = 0 And CDec(drwRow("ZKOSU")) > 0 Then

                        If CDec(drwRow("DKIN_O")) = CDec(drwRow("DKIN_N")) Then
                            Continue For
                        End If

                        intTENPO = drwRow("TENPO")
                        intSIIRE = drwRow("SIIRE")

                        If intTENPO <> intOLD_TENPO Or _
                        intSIIRE <> intOLD_SIIRE Or intGYO > 99 Then
                            gobjCommDB.pfcGetSirtzSEQ_999()
                            intOLD_DENP = gobjCommDB.mintSirtzSEQ_999
                            If gintIni履歴実行 = 1 Then
                                gobjCommDB.pfcGetSirtzSEQ_888()
                                intOLD_DENP_PR = gobjCommDB.mintSirtzSEQ_888

                            End If


                            intGYO = 0
                        End If
                        intGYO = intGYO + 1
                        drwRow("SIRD_DENP") = intOLD_DENP
                        drwRow("SIRD_DENP_PR") = intOLD_DENP_PR
                        drwRow("SIRD_GYO") = intGYO
                        intOLD_TENPO = intTENPO
                        intOLD_SIIRE = intSIIRE
                    End If
                Next
            End If
            If gintKAKU_U_UpFlag = 91 Then
                ' ------------------------------------------------------------------------------------------------------
                '     更新前(後処理)
                '         KUBN = 5 = 格上
                ' ------------------------------------------------------------------------------------------------------
                intOLD_TENPO = -1
                ' Reset so the SIRU pass for KUBN 5 opens its own slips.
                intOLD_SIIRE = -1
                intGYO = 0
                For lngCount = 0 To lngmax - 1
                    If lngCount Mod 10 = 0 Then
                        .CntFP.mcntFPintPbar(1) = lngCount + 1
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()
                    End If
                    drwRow = gdtbMain.Rows(lngCount)
                    If CInt(drwRow("KUBN")) = 5 And CInt(drwRow("TAISYO")) = 0 And CDec(drwRow("ZKOSU")) > 0 Then

                        ' Only UKIN changes qualify a row in this pass.
                        If CDec(drwRow("UKIN_O")) = CDec(drwRow("UKIN_N")) Then
                            Continue For
                        End If

                        intTENPO = drwRow("TENPO")
                        intSIIRE = drwRow("SIIRE")

                        If intTENPO <> intOLD_TENPO Or _
                        intSIIRE <> intOLD_SIIRE Or intGYO > 99 Then
                            gobjCommDB.pfcGetSirtzSEQ_999()
                            intOLD_DENP = gobjCommDB.mintSirtzSEQ_999
                            If gintIni履歴実行 = 1 Then
                                gobjCommDB.pfcGetSirtzSEQ_888()
                                intOLD_DENP_PR = gobjCommDB.mintSirtzSEQ_888

                            End If


                            intGYO = 0
                        End If
                        intGYO = intGYO + 1
                        drwRow("SIRU_DENP") = intOLD_DENP
                        drwRow("SIRU_DENP_PR") = intOLD_DENP_PR
                        drwRow("SIRU_GYO") = intGYO
                        intOLD_TENPO = intTENPO
                        intOLD_SIIRE = intSIIRE
                    End If
                Next
            End If

            ' Leaves the bar full for the next stage's message.
            .CntFP.mcntFPintPbar(1) = gdtbMain.Rows.Count
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
        End With
        Return flgOK
    End Function

#End Region

    ''---------------------------------------------------------------------------------------------------------------
    ''''' <summary>
    ''''' 新規商品処理
    ''''' </summary>
    ''''' <returns>Boolean</returns>
    ''''' <remarks></remarks>
    ''---------------------------------------------------------------------------------------------------------------
    Private Function FncKakuDoUp_NEW_Syohn() As Boolean

        '格下格上データをループして、商品存在確認を行い、
        '存在しない場合は、商品マスターと商品PRを作成する
        Dim flgOK As Boolean                    '' データ更新結果
        ' Runs inside the shared transaction. For every row whose SYOHN_Get is False it calls
        ' FncNew_syohn, and it stops at the first failure.
        Dim tintDataCount As Integer            '' データ件数
        Dim tintCount As Integer                '' カウント
        Dim tdrMyDataRow As DataRow             '' データテーブルデータ行
        flgOK = True
        ''------------------------------------------------------------------------------------
        '' データテーブルのデータ件数を取得する
        tintDataCount = gdtbMain.Rows.Count

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = tintDataCount
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
            ''------------------------------------------------------------------------------------
            '' データが存在する場合は、データテーブルより行情報を取得する
            For tintCount = 0 To tintDataCount - 1
                If tintCount Mod 10 = 0 Then
                    .CntFP.mcntFPintPbar(1) = tintCount + 1
                    .CntFP.cntsubFP_Disp(6)
                    .CntFP.Refresh()
                End If
                tdrMyDataRow = gdtbMain.Rows(tintCount)
                ''------------------------------------------------------------------------------------
                '' 更新データの存在をチェック
                If CBool(tdrMyDataRow("SYOHN_Get")) Then      '' データが存在する
                    '' 何もしない
                Else                                         '' データが存在しない
                    ' Rows are not de-duplicated here. A TENPO and JAN pair appearing on two rows
                    ' with SYOHN_Get False is passed to FncNew_syohn twice. The row's S_TENPO is
                    ' passed as the source store.
                    flgOK = FncNew_syohn(tdrMyDataRow("TENPO"), tdrMyDataRow("JAN"), tdrMyDataRow("S_TENPO"))
                End If
                ' flgOK is overwritten on each call but checked right away, so the loop ends at
                ' the first failing row. Later rows are not processed.
                If flgOK = False Then
                    Exit For
                End If
            Next tintCount
            If flgOK = False Then
                gobjCommDB.psbログ出力("MT0554新規商品の作成に失敗しました。")
            End If
            .CntFP.mcntFPintPbar(1) = tintDataCount
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
        End With
        Return flgOK

    End Function

    ''' <summary>
    ''' Builds SQL with sub店間コピー_SQL_1 from the company, the target store, the source store
    ''' intS_Tenpo, the JAN and mintKinkyu 0, and executes it. It then calls Fnc送信商品ファイル処理(1) for
    ''' the same key and writes a product PR row. Each step runs only if the previous one succeeded.
    ''' </summary>
    Private Function FncNew_syohn(ByVal intTenpo As Integer, ByVal lngJAN As Long, ByVal intS_Tenpo As Integer) As Boolean
        Dim flgOK As Boolean                    '' データ更新結果
        Dim strSQL As String
        flgOK = True

        With gobjSyohn
            strSQL = ""
            ' Both product objects are given the shared transaction before any SQL runs, so their
            ' writes are committed or not with the whole apply.
            .mtrnOracle = mtrnOracle
            gobjSyohnPR.mtrnOracle = mtrnOracle

            .mintKaisya = gintIni会社
            .mintTenpo = intTenpo
            .mintTenpo_S = intS_Tenpo
            .mlngCd = lngJAN
            .mintKinkyu = 0
            .sub店間コピー_SQL_1(strSQL)
            If .FncSQL_write_Exec_No(strSQL) Then
                ' The product array is cleared first, so element 0 holds only the company, store
                ' and JAN key set here when Fnc送信商品ファイル処理(1) runs.
                .sub商品_Clear_All()
                .mudtSYOHN(0).mintKAISYA = .mintKaisya
                .mudtSYOHN(0).mintTENPO = .mintTenpo
                .mudtSYOHN(0).mlngCD = .mlngCd
                If .Fnc送信商品ファイル処理(1) Then
                    '        ロックコントロール
                    With gobjSyohnPR
                        ' Inside this inner With, leading-dot members refer to gobjSyohnPR, not
                        ' gobjSyohn.
                        .mintKAISYA = gintIni会社
                        .mintTENPO = intTenpo
                        .mlngCD = lngJAN
                        .mintPR_MODE = 1
                        '            '更新年月日
                        .mintPR_DATE = Format(Now, "yyyyMMdd")
                        '            '更新時刻
                        .mintPR_TIME = Format(Now, "HHmmss")
                        '            '更新端末
                        .mintPR_TNMTNO = gintIni端末
                        '            '更新担当者
                        .mlngPR_TANTO = glngIni担当者
                        '            '更新プログラムID
                        .mstrPR_PGMID = gstrPGMID
                        '' DBへの書込
                        strSQL = ""
                        gobjSyohnPR.subSYOHN_To_SYOHNPR_SQL(strSQL)
                        ' Because of the inner With, this FncSQL_write_Exec_No is gobjSyohnPR's,
                        ' executing the PR SQL just built. The date and time come from Format
                        ' strings converted implicitly, so a time such as 09:05:07 becomes 90507,
                        ' with its leading zero dropped.
                        If .FncSQL_write_Exec_No(strSQL) Then

                        Else
                            flgOK = False
                        End If
                    End With
                Else
                    flgOK = False
                End If
            Else
                flgOK = False
            End If
        End With

        Return flgOK
    End Function

    ''' <summary>
    ''' Calls FncUpDate_syohn for every row of gdtbMain with no filtering at this level, inside the
    ''' shared transaction. It stops at the first failure and logs it.
    ''' </summary>
    Private Function FncKakuDoUp_UpDate_Syohn() As Boolean
        Dim tdrMyDataRow As DataRow             '' データテーブルデータ行
        Dim flgOK As Boolean                    '' データ更新結果
        Dim tintDataCount As Integer            '' データ件数
        Dim tintCount As Integer                '' カウント
        flgOK = True
        ''------------------------------------------------------------------------------------
        '' データテーブルのデータ件数を取得する
        tintDataCount = gdtbMain.Rows.Count
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = tintDataCount
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
            ''------------------------------------------------------------------------------------
            '' データが存在する場合は、データテーブルより行情報を取得する
            For tintCount = 0 To tintDataCount - 1
                If tintCount Mod 10 = 0 Then
                    .CntFP.mcntFPintPbar(1) = tintCount + 1
                    .CntFP.cntsubFP_Disp(6)
                    .CntFP.Refresh()
                End If
                ' Rows are read by position, so they follow the KUBN, TENPO, SIIRE, JAN order left
                ' by the purchase numbering stage.
                tdrMyDataRow = gdtbMain.Rows(tintCount)
                ''------------------------------------------------------------------------------------
                flgOK = FncUpDate_syohn(tdrMyDataRow)

                ' The first failure ends the loop, and the False result propagates to
                ' Fnc適用データ実行処理, which then skips the commit.
                If flgOK = False Then
                    Exit For
                End If
            Next

            If flgOK = False Then
                gobjCommDB.psbログ出力("MT0554商品売価原価変更に失敗しました。")
            End If
            .CntFP.mcntFPintPbar(1) = tintDataCount
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
        End With
        Return flgOK

    End Function

#End Region

End Class
