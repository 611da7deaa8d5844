' Stand-in for the shared clsSITZ library: purchase slips (table SIRTZ), one row a line and a
' totals row (GYO 999), each holding the slip key, each field in the column of its name without
' the type prefix.
Imports System.Data.OracleClient

Namespace clsSITZ

    Public Structure udtKey
        Public intKAISYA As Integer
        Public intS_DATE As Integer
        Public intTENPO As Integer
        Public intKUBN As Integer
        Public intSIIRE As Integer
        Public intDDATE As Integer
        Public intCYOUAI As Integer
        Public intSEQ As Integer
        Public intDENP As Integer
    End Structure

    Public Structure udtT
        Public intGYO As Integer
        Public decTKOSU As Decimal
        Public decTDKEI As Decimal
        Public decTDKEIS As Decimal
        Public decTDKEIN As Decimal
        Public decTUKEI As Decimal
        Public decTUKEIS As Decimal
        Public decTUKEIN As Decimal
        Public decSZEI_TAISYO_D As Decimal
        Public decSZEI_TAISYO_U As Decimal
        Public decUZEI_TAISYO_D As Decimal
        Public decUZEI_TAISYO_U As Decimal
        Public decHZEI_TAISYO_D As Decimal
        Public decHZEI_TAISYO_U As Decimal
        Public decNEBIKI As Decimal
        Public decSORYO As Decimal
        Public decTAXKIN As Decimal
        Public intITAK As Integer
        Public decSKEI As Decimal
        Public lngTEGATA As Long
        Public intTEDATE As Integer
        Public decTESURYO As Decimal
        Public lngZAN As Long
        Public strMEMO As String
        Public intDENPR As Integer
        Public decTKKEI As Decimal
        Public decTKKEIS As Decimal
        Public decTKKEIN As Decimal
        Public decTPKEIN As Decimal
        Public decSZEI_TAISYO_K As Decimal
        Public decTAXKKIN As Decimal
        Public intEXCODE As Integer
        Public intEXDATE As Integer
        Public decEXRATE As Decimal
        Public intNDATE As Integer
        Public intODATE As Integer
    End Structure

    Public Structure udtM
        Public intMKUBN As Integer
        Public intGYO As Integer
        Public intBGYO As Integer
        Public lngTANTO As Long
        Public intMAKER As Integer
        Public intBUMON As Integer
        Public lngJAN As Long
        Public intTOKUBAI As Integer
        Public intHAHOU As Integer
        Public intITAK As Integer
        Public intTAXKUBN As Integer
        Public decKOSU As Decimal
        Public decDKIN As Decimal
        Public decDKINS As Decimal
        Public decDKINN As Decimal
        Public decUKIN As Decimal
        Public decUKINS As Decimal
        Public decUKINN As Decimal
        Public decDKEI As Decimal
        Public decDKEIS As Decimal
        Public decDKEIN As Decimal
        Public decUKEI As Decimal
        Public decUKEIS As Decimal
        Public decUKEIN As Decimal
        Public intZKOSIN As Integer
        Public intNDATE As Integer
        Public intchkDelete As Integer
        Public intHSDate As Integer
        Public intHTenpo As Integer
        Public intHSiire As Integer
        Public intHDenp As Integer
        Public intHGyo As Integer
        Public intHSIDate As Integer
        Public intHSIKosu As Integer
        Public intHSIDenp As Integer
        Public intHSIENDDate As Integer
        Public strHINBAN As String
        Public intCOLONO As Integer
        Public intSIZENO As Integer
        Public intKISETU As Integer
        Public decKKEI As Decimal
        Public decKKEIS As Decimal
        Public decKKEIN As Decimal
        Public decPKEIN As Decimal
        Public intSIENDDATE As Integer
        Public intNDATE1 As Integer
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
        Public intMGyo As Integer
        Public intHINBAN_Flag As Integer
        Public intJAN_Flag As Integer
        Public strNAME As String
        Public strCOLONAME As String
        Public strSIZENAME As String
        Public intSIRTAX As Integer
        Public intTAG_Flag As Integer
        Public intLABELNO As Integer
        Public decTAGKOSU As Decimal
        Public strBUMONNM As String
        Public lngJan_Old As Long
        Public decZKOSU_Old As Decimal
        Public decZDKEI_Old As Decimal
        Public decZUKEI_Old As Decimal
        Public intERR As Integer
        Public intALL_DKIN_Chg As Integer
    End Structure

    Public Class mclsSITZ
        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mtrnOracle As OracleTransaction
        Public mintKaisya As Integer
        Public mstrPGMID As String
        Public mlngTANTO As Long
        Public mintTNMTNO As Integer
        Public mudtKey As udtKey
        Public mudtT As udtT
        Public mudtM() As udtM
        Public mintM_udt_Max As Integer
        Public mintMoniterSEQ As Integer
        Public mblnMoniter As Boolean

        Public Sub Sub初期設定()
            mudtKey = New udtKey
            mudtT = New udtT
            ReDim mudtM(0)
            mintM_udt_Max = 0
            mintMoniterSEQ = 0
        End Sub

        ''' <summary>
        ''' Writes the slip: every line 1 to mintM_udt_Max and the totals under mtrnOracle, with
        ''' mintMoniterSEQ when mblnMoniter.
        ''' </summary>
        Public Function FncKAKUDOUP_Insert_Syori() As Boolean
            Return InsertSlip(mcnnMate, mtrnOracle, "SIRTZ", mstrPGMID, mintTNMTNO, If(mblnMoniter, mintMoniterSEQ, 0),
                              (From i In Enumerable.Range(1, mintM_udt_Max) Where mudtM(i).intGYO <> 0 Select FieldValues(mudtKey, mudtM(i))).
                              Concat({FieldValues(mudtKey, mudtT)}))
        End Function
    End Class

End Namespace
