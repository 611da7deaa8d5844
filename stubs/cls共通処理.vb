' Stand-in for the shared cls共通処理 library: tax calculation and the date settings.
Namespace cls共通処理

    ''' <summary>
    ''' subTAXIN: mdecTAXInData = mdecTAXOutData plus its tax at mintTAX percent. The tax is rounded
    ''' by mintInType, the system's 端数処理 code: 0 切捨て (toward zero), 1 四捨五入 (half away from
    ''' zero), 2 切上げ (away from zero).
    ''' </summary>
    Public Class clsTax
        Public mdecTAXOutData As Decimal
        Public mdecTAXInData As Decimal
        Public mintInType As Integer
        Public mintTAX As Integer

        Public Sub subTAXIN()
            Dim decTax As Decimal = mdecTAXOutData * mintTAX / 100
            Select Case mintInType
                Case 1
                    decTax = Math.Round(decTax, MidpointRounding.AwayFromZero)
                Case 2
                    decTax = Math.Sign(decTax) * Math.Ceiling(Math.Abs(decTax))
                Case Else
                    decTax = Decimal.Truncate(decTax)
            End Select
            mdecTAXInData = mdecTAXOutData + decTax
        End Sub
    End Class

    Public Class cls日付管理
        Public mint週開始 As Integer
        Public mint期首 As Integer
        Public mint締日 As Integer
    End Class

End Namespace
