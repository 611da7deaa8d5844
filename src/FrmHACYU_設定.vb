''' <summary>
''' Sets up the settings screen for the 格上格下適用処理 (grade-up/grade-down application) process. When the
''' form is first shown, it initialises the header and function-key panels and titles the header. It
''' then enables F1 (終了), F3 (中止) and F12 (実行) with their labels and colours and displays the panel.
''' Next it asks for a password through the shared gobjPassWord dialog and closes the form if the
''' number entered differs from gintIniSuperPassWord. F1–F12 presses on the form are passed to the
''' function panel as key numbers 1–12, and its cntFkey_Down event closes the form for F1.
''' </summary>
Public Class FrmHACYU_設定

    Dim Fkey(24) As Boolean
    Const F終了 = 1
    Const F中止 = 3
    Const F実行 = 12

    '------------------------------------------------------------------------------------------------------------------------------
    '機能       : 初期化
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub FrmMT0554_設定_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim I As Integer

        With Me.CntHP
            ' Both panels are initialised before any of their arrays are filled, so the title and
            ' key settings below are written onto a fresh state.
            .mcntHP_Init()
        End With

        With Me.CntFP
            .mcntFP_Init()
        End With

        '帳票タイトル
        Me.CntHP.mcntHP_NAME(0) = "格上格下適用処理 設定"
        Me.CntHP.mcntHP_Disp()

        Me.CntFP.mcntFPintF_FUNC(0) = True
        Me.CntFP.mcntFPintF_FUNC(F終了) = True
        Me.CntFP.mcntFPstrL_NAME(F終了) = "F" & F終了
        Me.CntFP.mcntFPstrB_NAME(F終了) = "終了"
        Me.CntFP.mcntFPcolBColor(F終了) = System.Drawing.Color.LightCoral
        Me.CntFP.mcntFPcolFColor(F終了) = System.Drawing.Color.Black

        Me.CntFP.mcntFPintF_FUNC(F中止) = True
        Me.CntFP.mcntFPstrL_NAME(F中止) = "F" & F中止
        Me.CntFP.mcntFPstrB_NAME(F中止) = "中止"
        Me.CntFP.mcntFPcolBColor(F中止) = System.Drawing.Color.LightPink
        Me.CntFP.mcntFPcolFColor(F中止) = System.Drawing.Color.Red

        Me.CntFP.mcntFPintF_FUNC(F実行) = True
        Me.CntFP.mcntFPstrL_NAME(F実行) = "F" & F実行
        Me.CntFP.mcntFPstrB_NAME(F実行) = "実行"
        Me.CntFP.mcntFPcolBColor(F実行) = System.Drawing.Color.WhiteSmoke
        Me.CntFP.mcntFPcolFColor(F実行) = System.Drawing.Color.DarkGreen

        ' Copies the enabled flag of each key F1 to F24 into Fkey; element 0 of the 25-element
        ' array is left unused, so indexes match key numbers.
        For I = 1 To 24
            Fkey(I) = Me.CntFP.mcntFPintF_FUNC(I)
        Next I

        ' Display is called only after every label, colour and flag has been set, so the panel
        ' shows F1, F3 and F12 as configured.
        Me.CntFP.cntsubFP_Disp(1)

        '処理説明を表示する
        sub処理開始()

    End Sub

    '------------------------------------------------------------------------------------------------------------------------------
    '機能       : キー制御処理
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub FrmMT0554_設定_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' F1 to F12 become 1 to 12, matching F終了, F中止 and F実行. KeyPreview lets the form
        ' receive these keys before any control does.
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            ' For example, F3 gives 3, which equals F中止; the form's own reaction is in the
            ' cntFkey_Down handler below, which uses the same numbering.
            Call Me.CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------
    '機能       : ファンクションキー処理
    '機能説明   : イベント
    '------------------------------------------------------------------------------------------------------------------------------
    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down

        ' Numbers compared here are the same 1-based key numbers set up in Shown; F終了 (F1) closes
        ' the form.
        Select Case e
            Case F終了
                Me.Close()
            Case F中止
            Case F実行
        End Select
    End Sub

    '******************************************************************************
    '機能   : 処理開始
    '詳細   :
    '******************************************************************************
    Private Sub sub処理開始()

        ' ShowDialog blocks until the password dialog is closed, so the comparison below reads the
        ' value just entered.
        gobjPassWord.ShowDialog()

        ' Any mismatch shows a message and closes this form; because this runs from Shown, the
        ' screen is already visible when it closes.
        If gobjPassWord.mintPassWord <> gintIniSuperPassWord Then

            MsgBox("パスワードが違います。処理を終了します。")
            Me.Close()
            Exit Sub

        End If

    End Sub

End Class
