' Applies the price changes held in the rows of gdtbMain to the product master and writes slip
' data for the rows whose prices changed. FncUpDate_syohn handles one row: it passes the new UKIN
' and DKIN values to gobjSyohn, refreshes that product's send-file record and then writes a
' history record through gobjSyohnPR, all on the form's mtrnOracle transaction.
' FncKakuDoUp_Sitz_Out runs the DKIN-based slip pass and then the UKIN-based pass. Each pass
' re-sorts gdtbMain by slip number and line, gathers consecutive rows of one slip into gobjSITZ
' with SubSITZ_Date_Set and writes each finished slip with FncSitz_Instrt_Go. Four global flags
' equal to 91 choose which KUBN groups run, and the bar on gFrmプリント範囲 shows the progress.
Option Strict Off
Option Explicit On
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Partial Public Class mFrmMT0554
	Inherits System.Windows.Forms.Form
	
	'**************************************************************
    Private Function FncUpDate_syohn(ByVal Row As DataRow) As Boolean

        ' Updates one product's master record from a grid row and logs the change. It starts as
        ' True and becomes False on the first failing step; no later step runs after a failure.
        Dim intTenpo As Integer
        Dim lngJan As Long
        Dim decUkin_N As Decimal
        Dim decUkinS_N As Decimal
        Dim decDkin_N As Decimal
        Dim decDkinS_N As Decimal

        Dim strUPD As String

        FncUpDate_syohn = True

        ' Every value read here is converted with CInt, CLng or CDec, so a null or non-numeric
        ' cell throws instead of returning False.
        intTenpo = CInt(Row("TENPO"))
        lngJan = CLng(Row("JAN"))
        decUkin_N = CDec(Row.Item("UKIN_N"))
        decUkinS_N = CDec(Row.Item("UKINS_N"))
        decDkin_N = CDec(Row.Item("DKIN_N"))
        decDkinS_N = CDec(Row.Item("DKINS_N"))

        'wクラス部品使用の場合はResume NEXTは使用しないこと!!!!!!!!!!!!!
        With gobjSyohn
            ' Both objects must share the form's transaction so the master update and the history
            ' insert are committed or rolled back together.
            .mtrnOracle = mtrnOracle
            gobjSyohnPR.mtrnOracle = mtrnOracle

            .mintKaisya = gintIni会社
            .mintTenpo = intTenpo
            .mlngCd = lngJan
            .mintKinkyu = 0

            strUPD = ""

            ' Both flags default to True and are cleared only by the comparisons below.
            Dim blnTkFlg As Boolean = True
            Dim blnSkFlg As Boolean = True

            ' blnTkFlg is False only when UKIN is unchanged and DKIN changed. For example, UKIN_NO
            ' 100 to UKIN_N 100 with DKIN_NO 80 to DKIN_N 70 gives blnTkFlg False and blnSkFlg
            ' True. If nothing changed, blnTkFlg stays True.
            If CDec(Row.Item("UKIN_NO")) = CDec(Row.Item("UKIN_N")) Then
                If CDec(Row.Item("DKIN_NO")) <> CDec(Row.Item("DKIN_N")) Then
                    blnTkFlg = False
                End If
            End If

            ' blnSkFlg follows DKIN alone, so it is True whenever DKIN changed, whatever happened
            ' to UKIN.
            If CDec(Row.Item("DKIN_NO")) = CDec(Row.Item("DKIN_N")) Then
                blnSkFlg = False
            End If

            If .Fnc格下格上適用_UpDate(decUkinS_N, decUkin_N, decDkinS_N, decDkin_N, blnTkFlg, blnSkFlg) = True Then

                ' Clears the master buffers before only the key (company, store, code) is loaded
                ' into entry 0, so the send-file step works from that key alone.
                .sub商品_Clear_All()

                .mudtSYOHN(0).mintKAISYA = .mintKaisya
                .mudtSYOHN(0).mintTENPO = .mintTenpo
                .mudtSYOHN(0).mlngCD = .mlngCd

                If .Fnc送信商品ファイル処理(1) = True Then

                    With gobjSyohnPR
                        .mintKAISYA = gintIni会社
                        .mintTENPO = intTenpo
                        .mlngCD = lngJan
                        ' The history record takes mode 2, the same company, store and code, and
                        ' the caller's terminal, person and program ID.
                        .mintPR_MODE = 2
                        ' Format gives an eight-digit year-month-day string, which fits in
                        ' Integer. The time is converted the same way, so 09:30:15 becomes 93015
                        ' and loses its leading zero.
                        .mintPR_DATE = CInt(Format(Now, "yyyyMMdd"))
                        .mintPR_TIME = CInt(Format(Now, "HHmmss"))
                        .mintPR_TNMTNO = gintIni端末
                        .mlngPR_TANTO = glngIni担当者
                        .mstrPR_PGMID = gstrPGMID
                        strUPD = ""
                        ' The SQL text is built into strUPD, which was emptied just before, and is
                        ' then executed by gobjSyohnPR in the next step.
                        gobjSyohnPR.subSYOHN_To_SYOHNPR_SQL(strUPD)
                        If .FncSQL_write_Exec_No(strUPD) = True Then
                        Else
                            FncUpDate_syohn = False
                        End If
                    End With
                Else
                    FncUpDate_syohn = False
                End If
            Else
                FncUpDate_syohn = False
            End If

        End With

    End Function

    '****************************************************************************************
    Private Function FncKakuDoUp_Sitz_Out() As Boolean
        ' The UKIN-based pass runs only if the DKIN-based pass returned True. The result is False
        ' if either pass fails.
        FncKakuDoUp_Sitz_Out = True

        If FncKakuDoUp_Sitz_OutD() = True Then
            If FncKakuDoUp_Sitz_OutU() = True Then
            Else
                FncKakuDoUp_Sitz_Out = False
            End If
        Else
            FncKakuDoUp_Sitz_Out = False
        End If


    End Function
    ''' <summary>
    ''' Writes slip data, keyed by SIRD_DENP, for rows whose DKIN changed. KUBN 1 rows run under
    ''' gintKAKU_D_DnFlag and KUBN 5 rows run under gintKAKU_D_UpFlag, in that order.
    ''' </summary>
    Private Function FncKakuDoUp_Sitz_OutD() As Boolean

        Dim intRow_cnt As Integer
        Dim intRow As Integer
        Dim intSRD_DENP As Integer
        Dim intKeySRD_DENP As Integer

        FncKakuDoUp_Sitz_OutD = True

        ' The count is taken before the table is swapped for its sorted copy and is used both as
        ' the loop bound and as the progress total.
        intRow_cnt = gdtbMain.Rows.Count

        'ソート

        Dim strSort As String
        Dim dvwView As DataView
        Dim dtbWork As DataTable
        Dim drwRow As DataRow

        ' Sorting by KUBN first and then by slip number keeps all rows of one slip next to each
        ' other within each KUBN group, which the key-break logic below depends on.
        strSort = "KUBN , SIRD_DENP , SIRD_GYO "

        dvwView = gdtbMain.DefaultView
        ' Clone copies only the schema. The rows are imported in view order, so the new table is
        ' physically sorted and can be walked by index.
        dtbWork = gdtbMain.Clone

        dvwView.Sort = strSort

        For Each drwRowView As DataRowView In dvwView
            dtbWork.ImportRow(drwRowView.Row)
            '保存
        Next

        ' gdtbMain is replaced by the sorted copy, so FncKakuDoUp_Sitz_OutU and any later code see
        ' this row order.
        gdtbMain.Clear()
        gdtbMain = dtbWork

        'プログレスバー初期化
        With gFrmプリント範囲
            ' Element 0 holds the total and element 1 the current position. Display mode 6 is
            ' redrawn every tenth row.
            .CntFP.mcntFPintPbar(0) = intRow_cnt
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()

            ' The header fields of gobjSITZ are set once here and are shared by every slip written
            ' in both passes.
            With gobjSITZ
                .mintKaisya = gintIni会社
                .mstrPGMID = gstrPGMID
                .mlngTANTO = glngIni担当者
                .mintTNMTNO = gintIni端末
            End With


            ' The key resets to 0 so the first matching row starts a slip rather than writing a
            ' previous one. Slip numbers of 0 or less are ignored.
            If gintKAKU_D_DnFlag = 91 Then
                intKeySRD_DENP = 0
                For intRow = 0 To intRow_cnt - 1

                    If intRow Mod 10 = 0 Then
                        'プログレスバー更新
                        .CntFP.mcntFPintPbar(1) = intRow + 1
                        .CntFP.cntsubFP_Disp(6)
                        Call .CntFP.Refresh()
                    End If

                    drwRow = gdtbMain.Rows(intRow)

                    ' Skipped rows never touch the key, so an unchanged row between two lines of
                    ' the same slip does not split that slip.
                    If CDec(drwRow.Item("DKIN_N")) = CDec(drwRow.Item("DKIN_NO")) Then
                        '単価の変更がない場合出荷データを作成しない
                        Continue For
                    End If

                    If CInt(drwRow.Item("KUBN")) = 1 And CInt(drwRow.Item("SIRD_DENP")) > 0 Then
                        'ソートによりキーブレーク (SIRD_DENP,SIRD_GYO) 
                        intSRD_DENP = CInt(drwRow.Item("SIRD_DENP"))
                        ' Key-break example: SIRD_DENP values 12, 12, 15 add the first two rows to
                        ' slip 12. The 15 writes slip 12 and starts slip 15, and the check after
                        ' the loop writes slip 15.
                        If intSRD_DENP <> intKeySRD_DENP Then
                            ' A key of 0 means no slip is open yet, so this row only opens one and
                            ' nothing is written.
                            If intKeySRD_DENP = 0 Then
                                Call SubSITZ_Date_Set(drwRow, 3)
                            Else
                                '出荷データ更新
                                If FncSitz_Instrt_Go() = True Then
                                    ' Once the previous slip is written, the current row becomes
                                    ' the first line of the next slip.
                                    Call SubSITZ_Date_Set(drwRow, 3)
                                Else
                                    FncKakuDoUp_Sitz_OutD = False   'エラー時終了
                                    Exit For
                                End If
                            End If
                        Else
                            ' The slip number is the same as the last one, so the row is added as
                            ' another line of the open slip.
                            Call SubSITZ_Date_Set(drwRow, 3)
                        End If
                        intKeySRD_DENP = intSRD_DENP

                    End If
                Next

                ' A key above 0 means the last slip is still unwritten when the loop ends.
                If intKeySRD_DENP > 0 Then
                    '出荷データ更新
                    If FncSitz_Instrt_Go() = True Then
                    Else
                        FncKakuDoUp_Sitz_OutD = False   'エラー時終了
                    End If
                End If
            End If

            ' This pass repeats the pass above for KUBN 5 rows. It runs even if the pass above
            ' returned False.
            If gintKAKU_D_UpFlag = 91 Then
                ' The key is reset so a slip left over from the KUBN 1 pass is not treated as the
                ' open slip here.
                intKeySRD_DENP = 0
                For intRow = 0 To intRow_cnt - 1

                    If intRow Mod 10 = 0 Then
                        'プログレスバー更新
                        .CntFP.mcntFPintPbar(1) = intRow + 1
                        .CntFP.cntsubFP_Disp(6)
                        Call .CntFP.Refresh()
                    End If

                    drwRow = gdtbMain.Rows(intRow)

                    If CDec(drwRow.Item("DKIN_N")) = CDec(drwRow.Item("DKIN_NO")) Then
                        '単価の変更がない場合出荷データを作成しない
                        Continue For
                    End If

                    If CInt(drwRow.Item("KUBN")) = 5 And CInt(drwRow.Item("SIRD_DENP")) > 0 Then
                        'ソートによりキーブレーク (SIRD_DENP,SIRD_GYO) 
                        intSRD_DENP = CInt(drwRow.Item("SIRD_DENP"))
                        If intSRD_DENP <> intKeySRD_DENP Then
                            If intKeySRD_DENP = 0 Then
                                Call SubSITZ_Date_Set(drwRow, 3)
                            Else
                                '出荷データ更新
                                If FncSitz_Instrt_Go() = True Then
                                    Call SubSITZ_Date_Set(drwRow, 3)
                                Else
                                    FncKakuDoUp_Sitz_OutD = False   'エラー時終了
                                    Exit For
                                End If
                            End If
                        Else
                            Call SubSITZ_Date_Set(drwRow, 3)
                        End If
                        intKeySRD_DENP = intSRD_DENP

                    End If
                Next
                If intKeySRD_DENP > 0 Then
                    '出荷データ更新
                    If FncSitz_Instrt_Go() = True Then
                    Else
                        FncKakuDoUp_Sitz_OutD = False   'エラー時終了
                    End If
                End If
            End If

            '終了表示
            .CntFP.mcntFPintPbar(1) = intRow_cnt
            ' The bar is forced to full after both passes, whether or not any slip was written.
            .CntFP.cntsubFP_Disp(6)
            Call .CntFP.Refresh()
        End With

    End Function
    ''' <summary>
    ''' This mirrors FncKakuDoUp_Sitz_OutD but uses the SIRU_DENP/SIRU_GYO keys, the UKIN comparison
    ''' and SubSITZ_Date_Set mode 4. It runs on the table already re-sorted by the DKIN pass.
    ''' </summary>
    Private Function FncKakuDoUp_Sitz_OutU() As Boolean

        Dim intRow_cnt As Integer
        Dim intRow As Integer
        Dim intSRU_DENP As Integer
        Dim intKeySRU_DENP As Integer

        FncKakuDoUp_Sitz_OutU = True

        intRow_cnt = gdtbMain.Rows.Count

        'ソート

        Dim strSort As String
        Dim dvwView As DataView
        Dim dtbWork As DataTable
        Dim drwRow As DataRow

        ' The re-sort is needed because the previous pass left the rows ordered by SIRD_DENP,
        ' which does not group rows by SIRU_DENP.
        strSort = "KUBN , SIRU_DENP , SIRU_GYO "

        dvwView = gdtbMain.DefaultView
        dtbWork = gdtbMain.Clone

        dvwView.Sort = strSort

        For Each drwRowView As DataRowView In dvwView
            dtbWork.ImportRow(drwRowView.Row)
            '保存
        Next

        gdtbMain.Clear()
        gdtbMain = dtbWork



        'プログレスバー初期化
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = intRow_cnt
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()
            With gobjSITZ

                .mintKaisya = gintIni会社
                .mstrPGMID = gstrPGMID
                .mlngTANTO = glngIni担当者
                .mintTNMTNO = gintIni端末
            End With

            ' gintKAKU_U_DnFlag selects the KUBN 1 rows and gintKAKU_U_UpFlag selects the KUBN 5
            ' rows.
            If gintKAKU_U_DnFlag = 91 Then

                intKeySRU_DENP = 0
                For intRow = 0 To intRow_cnt - 1

                    If intRow Mod 10 = 0 Then
                        'プログレスバー更新
                        .CntFP.mcntFPintPbar(1) = intRow + 1
                        .CntFP.cntsubFP_Disp(6)
                        Call .CntFP.Refresh()
                    End If

                    drwRow = gdtbMain.Rows(intRow)

                    ' As in the down-case pass, rows whose record keeps the price are skipped; here
                    ' the price is the selling price that these slips value.
                    If CDec(drwRow.Item("UKIN_N")) = CDec(drwRow.Item("UKIN_NO")) Then
                        '単価の変更がない場合出荷データを作成しない
                        Continue For
                    End If

                    If CInt(drwRow.Item("KUBN")) = 1 And CInt(drwRow.Item("SIRU_DENP")) > 0 Then
                        'ソートによりキーブレーク (SIRU_DENP,SIRU_GYO) 
                        intSRU_DENP = CInt(drwRow.Item("SIRU_DENP"))
                        If intSRU_DENP <> intKeySRU_DENP Then
                            If intKeySRU_DENP = 0 Then
                                ' Mode 4 marks these rows as UKIN-based slip lines, unlike mode 3
                                ' in the DKIN pass.
                                Call SubSITZ_Date_Set(drwRow, 4)
                            Else
                                '出荷データ更新
                                If FncSitz_Instrt_Go() = True Then
                                    Call SubSITZ_Date_Set(drwRow, 4)
                                Else
                                    FncKakuDoUp_Sitz_OutU = False   'エラー時終了
                                    Exit For
                                End If
                            End If
                        Else
                            Call SubSITZ_Date_Set(drwRow, 4)
                        End If
                        intKeySRU_DENP = intSRU_DENP

                    End If
                Next
                ' Writes the slip that was still open when the KUBN 1 loop ended.
                If intKeySRU_DENP > 0 Then
                    '出荷データ更新
                    If FncSitz_Instrt_Go() = True Then
                    Else
                        FncKakuDoUp_Sitz_OutU = False   'エラー時終了
                    End If
                End If
            End If

            ' The key restarts at 0 for KUBN 5 for the same reason as in the DKIN pass.
            If gintKAKU_U_UpFlag = 91 Then
                intKeySRU_DENP = 0
                For intRow = 0 To intRow_cnt - 1

                    If intRow Mod 10 = 0 Then
                        'プログレスバー更新
                        .CntFP.mcntFPintPbar(1) = intRow + 1
                        .CntFP.cntsubFP_Disp(6)
                        Call .CntFP.Refresh()
                    End If

                    drwRow = gdtbMain.Rows(intRow)

                    If CDec(drwRow.Item("UKIN_N")) = CDec(drwRow.Item("UKIN_NO")) Then
                        '単価の変更がない場合出荷データを作成しない
                        Continue For
                    End If

                    If CInt(drwRow.Item("KUBN")) = 5 And CInt(drwRow.Item("SIRU_DENP")) > 0 Then
                        'ソートによりキーブレーク (SIRU_DENP,SIRU_GYO) 
                        intSRU_DENP = CInt(drwRow.Item("SIRU_DENP"))
                        If intSRU_DENP <> intKeySRU_DENP Then
                            If intKeySRU_DENP = 0 Then
                                Call SubSITZ_Date_Set(drwRow, 4)
                            Else
                                '出荷データ更新
                                If FncSitz_Instrt_Go() = True Then
                                    Call SubSITZ_Date_Set(drwRow, 4)
                                Else
                                    FncKakuDoUp_Sitz_OutU = False   'エラー時終了
                                    Exit For
                                End If
                            End If
                        Else
                            Call SubSITZ_Date_Set(drwRow, 4)
                        End If
                        intKeySRU_DENP = intSRU_DENP

                    End If
                Next

                ' Writes the last open KUBN 5 slip. A failure here only sets the result to False.
                If intKeySRU_DENP > 0 Then
                    '出荷データ更新
                    If FncSitz_Instrt_Go() = True Then
                    Else
                        FncKakuDoUp_Sitz_OutU = False   'エラー時終了
                    End If
                End If
            End If
            '終了表示

            .CntFP.mcntFPintPbar(1) = intRow_cnt
            ' The bar ends at the total count taken at the start of this method.
            .CntFP.cntsubFP_Disp(6)
            Call .CntFP.Refresh()
        End With
    End Function
End Class
