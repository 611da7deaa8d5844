' Stand-in for the shared clsKakuDoUp library: the scheduled mark-down and mark-up records (table
' KAKUDOUP), read while not yet applied (JDATE 0) and then marked applied.
Imports System.Data.OracleClient

Namespace clsKakuDoUp

    Public Structure udtKEY
        Public mintKAISYA As Integer
        Public mintSDATE As Integer
        Public mintGRUP As Integer
        Public intTenpoFrom As Integer
        Public intTenpoTo As Integer
    End Structure

    Public Class mclsKakuDoUp
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mtrnOracle As OracleTransaction
        Public mblnOutmtrnOracle As Boolean
        Public mblnAutoRun As Boolean
        Public mudtKEY As udtKEY
        Public mintTNMTNO As Integer
        Public mstrPGMID As String

        ' Group 9 is every group.
        Private Const KEY_WHERE As String = " WHERE KAISYA = :KAISYA AND SDATE = :SDATE AND (GRUP = :GRUP OR :GRUP = 9)" &
                                            " AND TENPO BETWEEN :TENPO_FROM AND :TENPO_TO AND JDATE = 0"

        Private Function KeyValues() As Object()
            Return {"KAISYA", mudtKEY.mintKAISYA, "SDATE", mudtKEY.mintSDATE, "GRUP", mudtKEY.mintGRUP,
                    "TENPO_FROM", mudtKEY.intTenpoFrom, "TENPO_TO", mudtKEY.intTenpoTo}
        End Function

        Private Sub ShowError(ByVal ex As Exception)
            If Not mblnAutoRun Then MsgBox("格下格上データーの処理に失敗しました。" & vbCrLf & ex.Message)
        End Sub

        ''' <summary>
        ''' Fills the table with the records of mudtKEY not yet applied.
        ''' </summary>
        Public Function FncKakuDoUp_Read_実行(ByVal dtb As DataTable) As Boolean
            Try
                dtb.Merge(Fill(mcnnMate, "SELECT GRUP, TENPO, KUBN, JAN, UKIN_O, UKIN_N, UKINS_O, UKINS_N, DKIN_O, DKIN_N, DKINS_O, DKINS_N," &
                                         " MEMO, TAISYO, HINBAN, COLOR, SSIZE, BUMON, SIIRE, MAKER, COLONO, SIZENO, KISETU, DENP, GYO" &
                                         " FROM KAKUDOUP" & KEY_WHERE, KeyValues()))
                Return True
            Catch ex As Exception
                ShowError(ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Marks the records of mudtKEY applied: run date, terminal and program id.
        ''' </summary>
        Public Function FncKakuDoUp_UpDate_実行() As Boolean
            Dim prm As New List(Of Object)(KeyValues())
            prm.AddRange({"JDATE", CInt(Format(Now, "yyyyMMdd")), "JTNMTNO", mintTNMTNO, "JPGMID", mstrPGMID})
            Try
                Exec(mcnnMate, If(mblnOutmtrnOracle, mtrnOracle, Nothing),
                     "UPDATE KAKUDOUP SET JDATE = :JDATE, JTNMTNO = :JTNMTNO, JPGMID = :JPGMID" & KEY_WHERE, prm.ToArray())
                Return True
            Catch ex As Exception
                ShowError(ex)
                Return False
            End Try
        End Function
    End Class

End Namespace
