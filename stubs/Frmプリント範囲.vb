' Stand-in for the shared Frmプリント範囲 range screen: header and key panel, and the fields of the
' screen definition (gudt項目Data entries with mintFlag 1) laid out at their position with their
' name, initial values and guidance. It raises ShownGo on Shown, Out(n) for an enabled key (13 to 24
' with Shift), TxtIn on entering a field, Txtchg on a change and Lost when a field is left after its
' checks pass; a field's number is its definition key × 2 − 1, and × 2 for its To part.
Imports System.Data.OracleClient

Namespace Frmプリント範囲

    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    Public Structure udtボックス項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm7Flag As Boolean
        Public mintchkNm7_X As Integer
        Public mintchkNm7_Y As Integer
        Public mstrchkNm7 As String
        Public mblnchkNm8Flag As Boolean
        Public mintchkNm8_X As Integer
        Public mintchkNm8_Y As Integer
        Public mstrchkNm8 As String
    End Structure

    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure

    Public Class Frmプリント範囲
        Inherits Form

        Public mcnnMate As OracleConnection
        Public gobjCommDB As clsCommDB.mclsCommDB
        Public mstr画面定義_File As String
        Public gudtCommandData() As udtCommandData
        Public gudtチェックボックス項目Data() As udtボックス項目Data
        Public gudtラジオボックス項目Data() As udtボックス項目Data
        Public gudt項目Data() As udt項目Data
        Public Fkey(24) As Boolean
        Public mblnChk_Cancel As Boolean
        Public glngIni担当者 As Long
        Public gdtbTenpo As DataTable

        Public WithEvents CntHP As New cntHaedPanel86.cntHeadPanel86 With {.Name = "CntHP", .Location = New Point(0, 0)}
        Public WithEvents CntFP As New cntFkeyPanel86.cntFkeyPanel86 With {.Name = "CntFP", .Location = New Point(0, 480)}

        Public lbl店舗, lbl店舗から, lbl店舗NmFrom, lbl店舗NmTo As Label
        Public txt店舗From, txt店舗To, txt日付From, txt日付To, txt年月From, txt年月To, txtレポートFrom As NnsTextBox.NnsTextBox
        Public cbo店舗From, cbo店舗To, cbo日付From As ComboBox

        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Out(ByVal Index As Integer)
        Public Event Frmプリント範囲_TxtIn(ByVal Index As Integer)
        Public Event Frmプリント範囲_Lost(ByVal e As Integer)
        Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

        Public Sub New()
            ClientSize = New Size(800, 580)
            KeyPreview = True
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(CntHP)
            Controls.Add(CntFP)
            sub項目作成(1, lbl店舗, txt店舗From, lbl店舗から, txt店舗To)
            sub項目作成(2, Nothing, txt年月From, Nothing, txt年月To)
            sub項目作成(3, Nothing, txt日付From, Nothing, txt日付To)
            sub項目作成(14, Nothing, txtレポートFrom, Nothing, Nothing)
            cbo店舗From = sub店舗コンボ作成(txt店舗From, lbl店舗NmFrom)
            cbo店舗To = sub店舗コンボ作成(txt店舗To, lbl店舗NmTo)
            cbo日付From = New ComboBox With {.Visible = False}
            Controls.Add(cbo日付From)
        End Sub

        ''' <summary>
        ''' Creates the caption, the From box and, where given, the "～" caption and the To box of the
        ''' field defined by gudt項目Data(intDef); they are placed and filled when the screen loads.
        ''' </summary>
        Private Sub sub項目作成(ByVal intDef As Integer, ByRef lblName As Label, ByRef txtFrom As NnsTextBox.NnsTextBox,
                                ByRef lblKara As Label, ByRef txtTo As NnsTextBox.NnsTextBox)
            lblName = New Label With {.AutoSize = True, .Tag = intDef}
            txtFrom = New NnsTextBox.NnsTextBox With {.Tag = intDef}
            lblKara = New Label With {.AutoSize = True, .Text = "～", .Tag = intDef}
            txtTo = New NnsTextBox.NnsTextBox With {.Tag = intDef}
            For Each ctl As Control In {lblName, txtFrom, lblKara, txtTo}
                ctl.Visible = False
                Controls.Add(ctl)
            Next
            For Each txt In {txtFrom, txtTo}
                AddHandler txt.Enter, AddressOf txt_Enter
                AddHandler txt.Validated, AddressOf txt_Validated
                AddHandler txt.TextChanged, AddressOf txt_TextChanged
            Next
        End Sub

        Private Function sub店舗コンボ作成(ByVal txt As NnsTextBox.NnsTextBox, ByRef lblNm As Label) As ComboBox
            Dim cbo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 20, .TabStop = False, .Visible = False}
            Dim lbl As New Label With {.AutoSize = True, .Visible = False}
            lblNm = lbl
            AddHandler cbo.SelectedIndexChanged, Sub() If cbo.SelectedIndex >= 0 Then txt.Text = CStr(gdtbTenpo.Rows(cbo.SelectedIndex)("CD"))
            AddHandler txt.TextChanged, Sub() lbl.Text = fnc店舗名称(txt.Text)
            Controls.Add(cbo)
            Controls.Add(lbl)
            Return cbo
        End Function

        Private Function fnc店舗名称(ByVal strCD As String) As String
            For Each drw As DataRow In gdtbTenpo.Rows
                If CStr(drw("CD")) = strCD.Trim() Then Return CStr(drw("NAME"))
            Next
            Return ""
        End Function

        ''' <summary>
        ''' True for the To part of a field: its box or its "～" caption.
        ''' </summary>
        Private Function fncTo(ByVal ctl As Control) As Boolean
            Return ctl Is txt店舗To OrElse ctl Is txt年月To OrElse ctl Is txt日付To OrElse ctl Is lbl店舗から
        End Function

        Private Function fnc項目番号(ByVal txt As NnsTextBox.NnsTextBox) As Integer
            Dim intKey As Integer = gudt項目Data(CInt(txt.Tag)).mintKey
            Return If(fncTo(txt), intKey * 2, intKey * 2 - 1)
        End Function

        Protected Overrides Sub OnLoad(e As EventArgs)
            gdtbTenpo = Fill(mcnnMate, "SELECT CD, NAME FROM TENPO WHERE KAISYA = :KAISYA ORDER BY CD", "KAISYA", gobjCommDB.Xml初期設定.Xml会社)
            glngIni担当者 = CLng(Val(gobjCommDB.Xml初期設定.Xml担当者))
            For Each cbo In {cbo店舗From, cbo店舗To}
                For Each drw As DataRow In gdtbTenpo.Rows
                    cbo.Items.Add(CStr(drw("CD")) & " " & CStr(drw("NAME")))
                Next
            Next
            For Each ctl As Control In Controls
                If ctl.Tag IsNot Nothing Then sub項目配置(ctl, gudt項目Data(CInt(ctl.Tag)))
            Next
            MyBase.OnLoad(e)
        End Sub

        Private Sub sub項目配置(ByVal ctl As Control, ByVal udt As udt項目Data)
            Dim blnTo As Boolean = fncTo(ctl)
            Dim intWidth As Integer = Math.Max(udt.mintNnsMaxByte, 2) * 10 + 8
            ctl.Visible = udt.mintFlag = 1 AndAlso (Not blnTo OrElse udt.mintToTxtFlag = 1)
            If TypeOf ctl Is NnsTextBox.NnsTextBox Then
                Dim txt = CType(ctl, NnsTextBox.NnsTextBox)
                txt.Width = intWidth
                txt.Location = New Point(udt.mintPosX + If(blnTo, intWidth + 180, 0), udt.mintPosY)
                txt.NnsMaxByte = udt.mintNnsMaxByte
                txt.MaxLength = udt.mintNnsMaxByte
                If txt Is txt日付From Then
                    txt.NnsOnlyChar = "0123456789/"
                    txt.Text = Format(gobjCommDB.mintSYSDATE, "0000/00/00")
                Else
                    txt.NnsOnlyChar = "0123456789"
                    txt.Text = CStr(If(blnTo, udt.mlngInitTo, udt.mlngInitFrom))
                End If
                If txt Is txt店舗From OrElse txt Is txt店舗To Then
                    txt.NnsMinValue = udt.mlngInitFrom
                    txt.NnsMaxValue = udt.mlngInitTo
                    Dim cbo = If(txt Is txt店舗From, cbo店舗From, cbo店舗To)
                    Dim lbl = If(txt Is txt店舗From, lbl店舗NmFrom, lbl店舗NmTo)
                    cbo.Location = New Point(txt.Right + 2, txt.Top)
                    lbl.Location = New Point(cbo.Right + 4, txt.Top + 4)
                End If
            ElseIf blnTo Then
                ctl.Location = New Point(udt.mintPosX + intWidth + 155, udt.mintPosY + 4)
            Else
                ctl.Text = Trim(udt.mstrName)
                ctl.Location = New Point(udt.mintPosX - 140, udt.mintPosY + 4)
            End If
        End Sub

        ''' <summary>
        ''' The fields are not checked while the screen closes.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = &H10 Then                                            'WM_CLOSE
                For Each ctl As Control In Controls
                    ctl.CausesValidation = False
                Next
            End If
            MyBase.WndProc(m)
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            RaiseEvent Frmプリント範囲_ShownGo()
        End Sub

        Private Sub txt_Enter(sender As Object, e As EventArgs)
            CntFP.mcntFPstrMsg = Trim(gudt項目Data(CInt(CType(sender, Control).Tag)).mstrMemo1)
            CntFP.cntsubFP_Disp(5)
            RaiseEvent Frmプリント範囲_TxtIn(fnc項目番号(sender))
        End Sub

        Private Sub txt_Validated(sender As Object, e As EventArgs)
            If Not mblnChk_Cancel Then RaiseEvent Frmプリント範囲_Lost(fnc項目番号(sender))
        End Sub

        Private Sub txt_TextChanged(sender As Object, e As EventArgs)
            If gudt項目Data IsNot Nothing Then RaiseEvent Frmプリント範囲_Txtchg(fnc項目番号(sender))
        End Sub

        ''' <summary>
        ''' Applies Fkey to the key panel.
        ''' </summary>
        Public Sub subFkey_Function()
            For i As Integer = 1 To 24
                CntFP.mcntFPintF_FUNC(i) = Fkey(i)
            Next
            CntFP.cntsubFP_Disp(1)
        End Sub

        Private Sub Frmプリント範囲_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
                CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
                e.Handled = True
            End If
        End Sub

        Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
            If e = 13 Then
                sub担当者入力()
            Else
                RaiseEvent Frmプリント範囲_Out(e)
            End If
        End Sub

        ''' <summary>
        ''' Shift+F1: asks for a staff number and shows it in the header.
        ''' </summary>
        Private Sub sub担当者入力()
            Dim txt As New NnsTextBox.NnsTextBox With {.Location = New Point(100, 20), .Width = 80, .NnsOnlyChar = "0123456789", .NnsMaxByte = 5, .MaxLength = 5}
            Dim btn As New Button With {.Text = "OK", .Location = New Point(200, 18), .DialogResult = DialogResult.OK}
            Using frm As New Form With {.Text = "担当者", .ClientSize = New Size(300, 60), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                        .StartPosition = FormStartPosition.CenterParent, .AcceptButton = btn}
                frm.Controls.Add(New Label With {.Text = "担当者:", .Location = New Point(12, 23), .AutoSize = True})
                frm.Controls.Add(txt)
                frm.Controls.Add(btn)
                If frm.ShowDialog(Me) = DialogResult.OK AndAlso txt.Text <> "" Then
                    glngIni担当者 = CLng(txt.Text)
                    CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                    CntHP.mcntHP_Disp()
                End If
            End Using
        End Sub

        ''' <summary>
        ''' 年月From の月の初日を日付From に入れる。
        ''' </summary>
        Public Sub subSYyyyMm_To_SDate()
            txt日付From.Text = Replace(txt年月From.Text, "/", "").PadRight(6, "0"c).Insert(4, "/") & "/01"
        End Sub

        ''' <summary>
        ''' 年月To の月の末日を日付To に入れる。
        ''' </summary>
        Public Sub subEYyyyMm_To_EDate()
            Dim dtm As Date = CDate(Replace(txt年月To.Text, "/", "").PadRight(6, "0"c).Insert(4, "/") & "/01")
            txt日付To.Text = Format(dtm.AddMonths(1).AddDays(-1), "yyyy/MM/dd")
        End Sub

    End Class

End Namespace
