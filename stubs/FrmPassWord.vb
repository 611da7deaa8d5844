' Stand-in for the shared FrmPassWord dialog: asks for a password number; mintPassWord is the number
' typed (0 when blank or not a number), cleared at each opening.
Namespace FrmPassWord

    Public Class FrmPassWord
        Inherits Form

        Public mintPassWord As Integer

        Private ReadOnly txtPassWord As New TextBox With {.Name = "txtPassWord", .PasswordChar = "*"c, .Location = New Point(100, 20), .Width = 120}
        Private ReadOnly btnOK As New Button With {.Text = "OK", .Location = New Point(230, 18)}

        Public Sub New()
            Text = "パスワード"
            ClientSize = New Size(320, 60)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(New Label With {.Text = "パスワード:", .Location = New Point(12, 23), .AutoSize = True})
            Controls.Add(txtPassWord)
            Controls.Add(btnOK)
            AcceptButton = btnOK
            AddHandler btnOK.Click, Sub() Close()
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            txtPassWord.Text = ""
            mintPassWord = 0
            txtPassWord.Focus()
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            Integer.TryParse(txtPassWord.Text, mintPassWord)
            MyBase.OnFormClosing(e)
        End Sub

    End Class

End Namespace
