' Stand-in for the shared clsTaxMf library: the tax rate master (table TAXMF).
Imports System.Data.OracleClient

Namespace clsTaxMf

    Public Class mclsTaxMf
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mintZDATE As Integer
        Public mdecRITU1 As Decimal
        Public mdecRITU2 As Decimal

        Public Function fncTAXMF_Check() As Boolean
            Dim dtb As DataTable = Fill(mcnnMate, "SELECT ZDATE, RITU1, RITU2 FROM TAXMF WHERE KAISYA = :KAISYA AND CD = :CD", "KAISYA", mintKAISYA, "CD", mintCD)
            If dtb.Rows.Count = 0 Then Return False
            mintZDATE = CInt(dtb.Rows(0)("ZDATE"))
            mdecRITU1 = CDec(dtb.Rows(0)("RITU1"))
            mdecRITU2 = CDec(dtb.Rows(0)("RITU2"))
            Return True
        End Function
    End Class

End Namespace
