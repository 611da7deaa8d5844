' Stand-in for the shared clsSystm library: the company's system row (table SYSTM).
Imports System.Data.OracleClient

Namespace clsSystm

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHASU As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure

    Public Class mclsSystm
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSYSTM(0) As udtSYSTM

        Public Sub subシステム_Clear_All()
            ReDim mudtSYSTM(0)
        End Sub

        Public Function fncシステム_get() As Boolean
            Dim dtb As DataTable = Fill(mcnnMate, "SELECT HASU, HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA", "KAISYA", mudtSYSTM(0).mintKAISYA)
            If dtb.Rows.Count = 0 Then Return False
            mudtSYSTM(0).mintHASU = CInt(dtb.Rows(0)("HASU"))
            mudtSYSTM(0).mintHAJIME = CInt(dtb.Rows(0)("HAJIME"))
            mudtSYSTM(0).mintSIME = CInt(dtb.Rows(0)("SIME"))
            Return True
        End Function
    End Class

End Namespace
