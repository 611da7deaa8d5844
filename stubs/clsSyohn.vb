' Stand-in for the shared clsSyohn library: the product master (table SYOHN) by company, store and
' JAN, where store 0 holds the common products, and its send records (table SYOHN_SOUSIN).
Imports System.Data.OracleClient

Namespace clsSyohn

    Public Structure udtSYOHN
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mlngCD As Long
        Public mdecUKIN As Decimal
        Public mdecUKINS As Decimal
        Public mdecDKIN As Decimal
        Public mdecDKINS As Decimal
        Public mintBUMON As Integer
        Public mintSIIRE As Integer
        Public mintMAKER As Integer
        Public mstrHINBAN As String
        Public mstrCOLOR As String
        Public mstrSSIZE As String
        Public mintCOLONO As Integer
        Public mintSIZENO As Integer
        Public mintKISETU As Integer
        Public mintITAK As Integer
        Public mintSIRTAX As Integer
        Public mintKIKAKCD1 As Integer
        Public mintKIKAKCD2 As Integer
        Public mintKIKAKCD3 As Integer
    End Structure

    Public Class mclsSyohn
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mtrnOracle As OracleTransaction
        Public mintKaisya As Integer
        Public mintTenpo As Integer
        Public mintTenpo_S As Integer
        Public mlngCd As Long
        Public mintKinkyu As Integer
        Public mudtSYOHN(0) As udtSYOHN
        Public mdecZKOSU As Decimal

        Private Const KEY_WHERE As String = " WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD"

        Private Function KeyValues(ParamArray more() As Object) As Object()
            Return New Object() {"KAISYA", mintKaisya, "TENPO", mintTenpo, "CD", mlngCd}.Concat(more).ToArray()
        End Function

        Public Function fncSyohn_Check() As Boolean
            Return CLng(Scalar(mcnnMate, "SELECT COUNT(*) FROM SYOHN" & KEY_WHERE, KeyValues())) > 0
        End Function

        ''' <summary>
        ''' Reads the product's prices and fields into mudtSYOHN(0) and its stock into mdecZKOSU.
        ''' </summary>
        Public Function Fnc在庫売価原価取得() As Boolean
            Dim dtb As DataTable = Fill(mcnnMate, "SELECT * FROM SYOHN" & KEY_WHERE, KeyValues())
            If dtb.Rows.Count = 0 Then Return False
            mudtSYOHN(0) = FromRow(dtb.Rows(0), New udtSYOHN)
            mdecZKOSU = CDec(dtb.Rows(0)("ZKOSU"))
            Return True
        End Function

        Public Sub sub商品_Clear_All()
            ReDim mudtSYOHN(0)
        End Sub

        ''' <summary>
        ''' SQL copying the product of store mintTenpo_S to store mintTenpo, with no stock.
        ''' </summary>
        Public Sub sub店間コピー_SQL_1(ByRef strSQL As String)
            strSQL = "INSERT INTO SYOHN (KAISYA, TENPO, CD, UKIN, UKINS, DKIN, DKINS, BUMON, SIIRE, MAKER, HINBAN, COLOR, SSIZE," &
                     " COLONO, SIZENO, KISETU, ITAK, SIRTAX, KIKAKCD1, KIKAKCD2, KIKAKCD3, ZKOSU)" &
                     " SELECT KAISYA, :TENPO, CD, UKIN, UKINS, DKIN, DKINS, BUMON, SIIRE, MAKER, HINBAN, COLOR, SSIZE," &
                     " COLONO, SIZENO, KISETU, ITAK, SIRTAX, KIKAKCD1, KIKAKCD2, KIKAKCD3, 0" &
                     " FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO_S AND CD = :CD"
        End Sub

        ''' <summary>
        ''' Runs the SQL under mtrnOracle, its :NAME values taken from this object's fields.
        ''' </summary>
        Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean
            Return Succeeds(Sub() Exec(mcnnMate, mtrnOracle, strSQL, KeyValues("TENPO_S", mintTenpo_S)))
        End Function

        ''' <summary>
        ''' New selling prices when blnUkin is set, new costs when blnDkin is set.
        ''' </summary>
        Public Function Fnc格下格上適用_UpDate(ByVal decUkinS As Decimal, ByVal decUkin As Decimal, ByVal decDkinS As Decimal, ByVal decDkin As Decimal,
                                               ByVal blnUkin As Boolean, ByVal blnDkin As Boolean) As Boolean
            Return Succeeds(Sub()
                                If blnUkin Then
                                    Exec(mcnnMate, mtrnOracle, "UPDATE SYOHN SET UKIN = :UKIN, UKINS = :UKINS" & KEY_WHERE, KeyValues("UKIN", decUkin, "UKINS", decUkinS))
                                End If
                                If blnDkin Then
                                    Exec(mcnnMate, mtrnOracle, "UPDATE SYOHN SET DKIN = :DKIN, DKINS = :DKINS" & KEY_WHERE, KeyValues("DKIN", decDkin, "DKINS", decDkinS))
                                End If
                            End Sub)
        End Function

        ''' <summary>
        ''' Records each keyed product of mudtSYOHN for sending to its store.
        ''' </summary>
        Public Function Fnc送信商品ファイル処理(ByVal intMode As Integer) As Boolean
            Return Succeeds(Sub()
                                For Each udt In mudtSYOHN
                                    If udt.mlngCD <> 0 Then
                                        Exec(mcnnMate, mtrnOracle, "INSERT INTO SYOHN_SOUSIN (KAISYA, TENPO, CD, MODE) VALUES (:KAISYA, :TENPO, :CD, :MODE)",
                                             "KAISYA", udt.mintKAISYA, "TENPO", udt.mintTENPO, "CD", udt.mlngCD, "MODE", intMode)
                                    End If
                                Next
                            End Sub)
        End Function
    End Class

End Namespace
