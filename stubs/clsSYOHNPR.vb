' Stand-in for the shared clsSYOHNPR library: the product history (table SYOHNPR), a copy of the
' product row with the PR_* fields of the change.
Imports System.Data.OracleClient

Namespace clsSYOHNPR

    Public Class mclsSYOHNPR
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mtrnOracle As OracleTransaction
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mlngCD As Long
        Public mintPR_MODE As Integer
        Public mintPR_DATE As Integer
        Public mintPR_TIME As Integer
        Public mintPR_TNMTNO As Integer
        Public mlngPR_TANTO As Long
        Public mstrPR_PGMID As String

        Public Sub subSYOHN_To_SYOHNPR_SQL(ByRef strSQL As String)
            strSQL = "INSERT INTO SYOHNPR SELECT :PR_MODE, :PR_DATE, :PR_TIME, :PR_TNMTNO, :PR_TANTO, :PR_PGMID, SYOHN.*" &
                     " FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD"
        End Sub

        ''' <summary>
        ''' Runs the SQL under mtrnOracle, its :NAME values taken from this object's fields.
        ''' </summary>
        Public Function FncSQL_write_Exec_No(ByVal strSQL As String) As Boolean
            Return Succeeds(Sub() Exec(mcnnMate, mtrnOracle, strSQL, "KAISYA", mintKAISYA, "TENPO", mintTENPO, "CD", mlngCD, "PR_MODE", mintPR_MODE,
                                       "PR_DATE", mintPR_DATE, "PR_TIME", mintPR_TIME, "PR_TNMTNO", mintPR_TNMTNO, "PR_TANTO", mlngPR_TANTO, "PR_PGMID", mstrPR_PGMID))
        End Function
    End Class

End Namespace
