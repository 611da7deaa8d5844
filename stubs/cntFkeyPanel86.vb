' Stand-in for the shared cntFkeyPanel86 control: the function key panel with its message line and
' progress bar. Keys 1 to 12 are F1 to F12, keys 13 to 24 the same keys with Shift.
Namespace cntFkeyPanel86

    Public Class cntFkeyPanel86
        Inherits UserControl

        Public mcntFPintF_FUNC(24) As Boolean       '0: パネル全体
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPintPbar(1) As Integer          '0: 最大値 1: 現在値
        Public mcntFPstrMsg As String

        Public Event cntFkey_Down(ByVal e As Integer)

        Private ReadOnly mlblMsg As New Label With {.Location = New Point(4, 2), .Size = New Size(560, 16)}
        Private ReadOnly mpbrBar As New ProgressBar With {.Location = New Point(570, 2), .Size = New Size(222, 14)}
        Private ReadOnly mbtnKey(24) As Button

        Public Sub New()
            Size = New Size(796, 99)
            Controls.Add(mlblMsg)
            Controls.Add(mpbrBar)
            For i As Integer = 1 To 24
                mbtnKey(i) = New Button With {.Tag = i, .TabStop = False, .Size = New Size(64, 38), .Font = New Font(Font.FontFamily, 8),
                                              .Location = New Point(4 + ((i - 1) Mod 12) * 66, 20 + ((i - 1) \ 12) * 40)}
                AddHandler mbtnKey(i).Click, Sub(sender As Object, e As EventArgs) cntFkey_Down_Chk(CInt(CType(sender, Button).Tag))
                Controls.Add(mbtnKey(i))
            Next
            mcntFP_Init()
        End Sub

        Public Sub mcntFP_Init()
            For i As Integer = 0 To 24
                mcntFPintF_FUNC(i) = False
                mcntFPstrL_NAME(i) = ""
                mcntFPstrB_NAME(i) = ""
                mcntFPcolBColor(i) = SystemColors.Control
                mcntFPcolFColor(i) = SystemColors.ControlText
            Next
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
            mcntFPstrMsg = ""
            cntsubFP_Disp(1)
            cntsubFP_Disp(5)
            cntsubFP_Disp(6)
        End Sub

        ''' <summary>
        ''' 1: the keys, 5: the message line, 6: the progress bar.
        ''' </summary>
        Public Sub cntsubFP_Disp(ByVal intKubn As Integer)
            Select Case intKubn
                Case 1
                    For i As Integer = 1 To 24
                        mbtnKey(i).Text = mcntFPstrL_NAME(i) & vbCrLf & mcntFPstrB_NAME(i)
                        mbtnKey(i).BackColor = mcntFPcolBColor(i)
                        mbtnKey(i).ForeColor = mcntFPcolFColor(i)
                        mbtnKey(i).Visible = mcntFPstrB_NAME(i) <> ""
                        mbtnKey(i).Enabled = mcntFPintF_FUNC(0) And mcntFPintF_FUNC(i)
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
            End Select
        End Sub

        ''' <summary>
        ''' Raises cntFkey_Down(n) when the panel and key n are on.
        ''' </summary>
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            If intKey >= 1 And intKey <= 24 AndAlso mcntFPintF_FUNC(0) And mcntFPintF_FUNC(intKey) Then
                RaiseEvent cntFkey_Down(intKey)
            End If
        End Sub

    End Class

End Namespace
