' Stand-in for the shared clsIDOT library: transfer slips (table IDOTZ), one row a line holding the
' slip key and the line, each field in the column of its name without the type prefix.
Imports System.Data.OracleClient

Namespace clsIDOT

    Public Structure udtKey
        Public intKAISYA As Integer
        Public intS_DATE As Integer
        Public intTENPO As Integer
        Public intKUBN As Integer
        Public intSEQ As Integer
        Public intATEN As Integer
        Public intDDATE As Integer
        Public intDENP As Integer
        Public intNDATE As Integer
    End Structure

    Public Structure udtM
        Public intMKUBN As Integer
        Public intGYO As Integer
        Public intBGYO As Integer
        Public lngTANTO As Long
        Public intSIIRE As Integer
        Public intMAKER As Integer
        Public intBUMON As Integer
        Public intABUMON As Integer
        Public lngJAN As Long
        Public intITAK As Integer
        Public intTAXKUBN As Integer
        Public decKOSU As Decimal
        Public decDKIN As Decimal
        Public decDKINS As Decimal
        Public decUKIN As Decimal
        Public decUKINS As Decimal
        Public decDKEI As Decimal
        Public decDKEIS As Decimal
        Public decUKEI As Decimal
        Public decUKEIS As Decimal
        Public intFRKUBN As Integer
        Public intSKUBN As Integer
        Public strMEMO As String
        Public intZKOSIN As Integer
        Public intNDATE As Integer
        Public intchkDelete As Integer
        Public intDENPR As Integer
        Public strHINBAN As String
        Public intCOLONO As Integer
        Public intSIZENO As Integer
        Public intKISETU As Integer
        Public intKIKAKCD1 As Integer
        Public intKIKAKCD2 As Integer
        Public intKIKAKCD3 As Integer
        Public intKIKAKCD4 As Integer
        Public intKIKAKCD5 As Integer
        Public intKIKAKCD6 As Integer
        Public intHINKUBN1 As Integer
        Public intHINKUBN2 As Integer
        Public intGENKA As Integer
        Public intPRES As Integer
        Public intJAN_Out_Flag As Integer
        Public intJAN_In_Flag As Integer
        Public strCOLONAME As String
        Public strSIZENAME As String
        Public intSIRTAX As Integer
        Public lngJan_Old As Long
        Public decZKOSU_Old As Decimal
        Public decZDKEI_Old As Decimal
        Public decZUKEI_Old As Decimal
        Public intERR As Integer
    End Structure

    Public Class mclsIDOT
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mtrnOracle As OracleTransaction
        Public mintKaisya As Integer
        Public mstrPGMID As String
        Public mlngTANTO As Long
        Public mintTNMTNO As Integer
        Public mudtKey As udtKey
        Public mudtM() As udtM
        Public mintM_udt_Max As Integer
        Public mintMoniterSEQ As Integer
        Public mblnMoniter As Boolean

        Public Sub Sub初期設定()
            mudtKey = New udtKey
            ReDim mudtM(0)
            mintM_udt_Max = 0
            mintMoniterSEQ = 0
        End Sub

        ''' <summary>
        ''' Writes the slip: every line 1 to mintM_udt_Max under mtrnOracle, with mintMoniterSEQ
        ''' when mblnMoniter.
        ''' </summary>
        Public Function FncIdotz_KAKUDOUP_Insert_Syori() As Boolean
            Return InsertSlip(mcnnMate, mtrnOracle, "IDOTZ", mstrPGMID, mintTNMTNO, If(mblnMoniter, mintMoniterSEQ, 0),
                              From i In Enumerable.Range(1, mintM_udt_Max) Where mudtM(i).intGYO <> 0 Select FieldValues(mudtKey, mudtM(i)))
        End Function
    End Class

End Namespace
