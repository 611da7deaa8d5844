' Stand-in for the shared cntHaedPanel86 control: the screen header. Slot 0 is the title, 1 the
' name, 2 the version, 3 to 10 four caption and value pairs, 11 the printer.
Namespace cntHaedPanel86

    Public Class cntHeadPanel86
        Inherits UserControl

        Public mcntHP_NAME(11) As String

        Private ReadOnly mlblName(11) As Label

        Public Sub New()
            Size = New Size(800, 80)
            BackColor = Color.SteelBlue
            ForeColor = Color.White
            For i As Integer = 0 To 11
                mlblName(i) = New Label With {.Size = New Size(If(i Mod 2 = 1 And i < 11, 72, 100), 18)}
                Controls.Add(mlblName(i))
            Next
            mlblName(0).Font = New Font(Font.FontFamily, 16, FontStyle.Bold)
            mlblName(0).Bounds = New Rectangle(8, 8, 380, 32)
            mlblName(1).Bounds = New Rectangle(400, 8, 270, 18)
            mlblName(2).Location = New Point(680, 8)
            For i As Integer = 3 To 10
                mlblName(i).Location = New Point(8 + ((i - 3) \ 2) * 180 + ((i - 3) Mod 2) * 72, 52)
            Next
            mlblName(11).Bounds = New Rectangle(400, 30, 390, 18)
            mcntHP_Init()
        End Sub

        Public Sub mcntHP_Init()
            For i As Integer = 0 To 11
                mcntHP_NAME(i) = ""
            Next
            mcntHP_Disp()
        End Sub

        Public Sub mcntHP_Disp()
            For i As Integer = 0 To 11
                mlblName(i).Text = mcntHP_NAME(i)
            Next
        End Sub

    End Class

End Namespace
