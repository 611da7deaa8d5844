' Stand-in for the shared NnsTextBox control: a text box that refuses characters outside NnsOnlyChar
' and text longer than NnsMaxByte Shift_JIS bytes as they are typed, and a value outside NnsMinValue
' to NnsMaxValue on leaving; NnsMsg is shown on a refusal and the focus stays.
Namespace NnsTextBox

    Public Class NnsTextBox
        Inherits TextBox

        Public Property NnsMaxByte As Integer
        Public Property NnsOnlyChar As String = ""
        Public Property NnsMinValue As Long
        Public Property NnsMaxValue As Long
        Public Property NnsMsg As String = ""

        Private Shared ReadOnly Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

        Private Function FncTextOK(ByVal strText As String) As Boolean
            For Each c As Char In strText
                If NnsOnlyChar <> "" AndAlso Not NnsOnlyChar.Contains(c) Then Return False
            Next
            Return NnsMaxByte = 0 OrElse Shift_JIS.GetByteCount(strText) <= NnsMaxByte
        End Function

        Private Sub SubRefuse()
            If NnsMsg <> "" Then MsgBox(NnsMsg)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If Not Char.IsControl(e.KeyChar) AndAlso
               Not FncTextOK(Text.Remove(SelectionStart, SelectionLength).Insert(SelectionStart, e.KeyChar)) Then
                e.Handled = True
                SubRefuse()
            End If
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
            Dim blnOK As Boolean = FncTextOK(Text)
            If blnOK AndAlso (NnsMinValue <> 0 Or NnsMaxValue <> 0) Then
                blnOK = IsNumeric(Text) AndAlso Val(Text) >= NnsMinValue AndAlso Val(Text) <= NnsMaxValue
            End If
            If Not blnOK Then
                e.Cancel = True
                SubRefuse()
            End If
            MyBase.OnValidating(e)
        End Sub

    End Class

End Namespace
