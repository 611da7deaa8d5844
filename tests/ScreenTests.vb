''' <summary>Jobs 3, 6, 7 and 8: the range screen's store group, F3, Shift+F5 設定 and Shift+F1 担当者.</summary>
Public Class ScreenTests

    ''' <summary>Types the text into the field and leaves it for the date field, as a user does.</summary>
    Private Shared Sub Leave(f As Frmプリント範囲.Frmプリント範囲, txt As TextBox, strText As String)
        ' The field takes focus before its text is set, and focus then moves to the date field, so
        ' any leave handling the form has on that field runs as it would when a user tabs out.
        txt.Focus()
        txt.Text = strText
        f.txt日付From.Focus()
    End Sub

    Private Shared Sub SayStores(f As Frmプリント範囲.Frmプリント範囲)
        ' This writes "From-To" followed by the visibility of the From text box, the From combo
        ' box and the To name label, for example "100-199 False/False/False".
        Say("STORES", f.txt店舗From.Text & "-" & f.txt店舗To.Text & " " & f.txt店舗From.Visible & "/" & f.cbo店舗From.Visible & "/" & f.lbl店舗NmTo.Visible)
    End Sub

    ''' <summary>
    ''' This child-side step is named by MT0554_TEST as "ScreenTests.StoreGroups". Drive queues it
    ''' before Main starts the program, and the timer runs it once the range screen is on top.
    ''' </summary>
    Public Shared Sub StoreGroups()
        Drive({}, OnRange(Sub(f)
                              Leave(f, f.txtレポートFrom, "1")
                              SayStores(f)
                              Leave(f, f.txtレポートFrom, "0")
                              SayStores(f)
                              Leave(f, f.txt店舗To, "101")
                              Say("NAME", f.lbl店舗NmTo.Text & "/" & f.cbo店舗To.Items.Count)
                              ' A group of 7 is rejected with a message box, which Tick reports as
                              ' MSG. The test expects the stores to stay "0-101" afterwards.
                              Leave(f, f.txtレポートFrom, "7")
                              SayStores(f)
                              Key(f, 1)
                          End Sub))
        ' Main runs the program until F1 closes the range screen. The queued steps run from the
        ' timer while it waits.
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub StoreGroupSetsTheStoreRange()
        Reset()
        ' The store name and the combo box count come from these two seeded stores: 101 gives its
        ' name, and the list holds 2 items.
        Seed("TENPO", "KAISYA,CD,NAME", "1,101,梅田店", "1,201,京都店")
        Dim r = Run("ScreenTests.StoreGroups")
        Assert.Equal({"100-199 False/False/False", "0-99999 True/True/True", "0-101 True/True/True"}, r.Values("STORES"))
        Assert.Equal({"梅田店/2"}, r.Values("NAME"))
        Assert.Equal({"入力は 0-4 9 です。"}, r.Values("MSG"))
    End Sub

    ''' <summary>
    ''' This types into the password screen's field and presses its accept button.
    ''' </summary>
    Private Shared Function Password(strText As String) As StepOf
        Return Op(Of FrmPassWord.FrmPassWord)(Sub(p)
                                                  p.Controls("txtPassWord").Text = strText
                                                  p.AcceptButton.PerformClick()
                                              End Sub)
    End Function

    ''' <summary>
    ''' Key 17 is Shift+F5 (12 + 5). The first password, 1234, is answered with a message. The
    ''' second, 8888, opens the settings screen, where F1 returns to the range screen.
    ''' </summary>
    Public Shared Sub Settings()
        Drive({}, OnRange(Sub(f) Key(f, 17)), Password("1234"),
              OnRange(Sub(f) Key(f, 17)), Password("8888"),
              Op(Of FrmHACYU_設定)(Sub(s)
                                     Say("SETTINGS", s.Visible)
                                     Key(s, 1)
                                 End Sub),
              OnRange(Sub(f)
                          ' This lists each key from 1 to 24 whose enabled flag on the key panel
                          ' is set.
                          Say("KEYS", String.Join(",", Enumerable.Range(1, 24).Where(Function(i) f.CntFP.mcntFPintF_FUNC(i))))
                          Key(f, 1)
                      End Sub))
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub SettingsScreenNeedsTheSuperPassword()
        ' This test calls no Reset, so it runs against whatever database rows earlier tests left.
        Dim r = Run("ScreenTests.Settings")
        Assert.Equal({"パスワードが違います。処理を終了します。"}, r.Values("MSG"))
        Assert.Equal({"True"}, r.Values("SETTINGS"))
        Assert.Equal({"1,3,12,13,17"}, r.Values("KEYS"))
    End Sub

    Public Shared Sub Staff()
        ' Key 13 is Shift+F1. The dialog is matched as any Form with the title "担当者", not by its
        ' class.
        Drive({}, OnRange(Sub(f) Key(f, 13)),
              Op(Of Form)(Sub(d)
                              d.Controls.OfType(Of NnsTextBox.NnsTextBox)().First().Text = "42"
                              d.AcceptButton.PerformClick()
                          End Sub, "担当者"),
              OnRange(Sub(f)
                          ' Header item 8 holds the staff number. "42" is expected back as
                          ' "00042".
                          Say("STAFF", f.CntHP.mcntHP_NAME(8))
                          Key(f, 1)
                      End Sub))
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub StaffChangesInHeaderAndIsSavedOnF1()
        Dim r = Run("ScreenTests.Staff")
        Assert.Equal({"00042"}, r.Values("STAFF"))
        Assert.Contains("<Xml担当者>00042</Xml担当者>", r.Ini())
    End Sub

End Class
