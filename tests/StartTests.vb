Imports System.IO
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Job 1 and 2: the start, its failures and the screen definition file.</summary>
Public Class StartTests

    Public Shared Sub StartAndEnd()
        Drive({}, OnRange(Sub(f)
                              Say("TITLE", f.Text)
                              Say("HEADER", String.Join("|", f.CntHP.mcntHP_NAME))
                              Say("KEYS", String.Join(",", Enumerable.Range(1, 24).Where(Function(i) f.CntFP.mcntFPintF_FUNC(i))))
                              Say("DATE", f.txt日付From.Text)
                              Say("GROUP", f.txtレポートFrom.Text)
                              Key(f, 1)
                          End Sub))
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub StartShowsRangeScreenAndF1Ends()
        ' The run starts from empty data tables, while the MSG table keeps its messages.
        Reset()
        Dim r = Run("StartTests.StartAndEnd")
        Assert.Equal({"MT0554格下格上適用処理"}, r.Values("TITLE"))
        ' The joined header ends in three empty items.
        Assert.Equal({"格下格上適用処理|本部|Ver 1.0.0.0|店舗番号:|100|端末番号:|1|担当者:|00001|||"}, r.Values("HEADER"))
        Assert.Equal({"1,3,12,13,17"}, r.Values("KEYS"))
        Assert.Equal({Format(Now, "yyyy/MM/dd")}, r.Values("DATE"))
        Assert.Equal({"9"}, r.Values("GROUP"))
        Dim strDef = File.ReadAllText(Path.Combine(r.Dir, "INI", "MT0554_格下格上適用.xml"), Encoding.GetEncoding("Shift_JIS"))
        Assert.Contains("encoding=""shift_jis""", strDef)
        Assert.Contains("格下格上適用処理", strDef)
        ' If the child fails, the assertion message shows everything it said, including any EXC or
        ' ERR line.
        Assert.True(r.ExitCode = 0, String.Join(vbLf, r.Said))
        ' The log must hold exactly two CRLF-ended lines, a start line and then an end line, each
        ' with two space-separated fields before ",MT0554,".
        Assert.Matches("^\S+ \S+,MT0554,開始\r\n\S+ \S+,MT0554,終了\r\n$", r.Log())
        Assert.Contains("<Xml担当者>00001</Xml担当者>", r.Ini())
    End Sub

    Public Shared Sub StartOnly()
        Drive({}, OnRange(Sub(f)
                              Say("TITLE", f.CntHP.mcntHP_NAME(0))
                              Key(f, 1)
                          End Sub))
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub StartWithoutSettingsStops()
        ' The prepare action runs after the copy and before the child starts, so the program
        ' starts without its settings file.
        Dim r = Run("StartTests.StartOnly", prepare:=Sub(d) File.Delete(Path.Combine(d, "INI", "初期設定.xml")))
        Assert.Equal({"プログラム開始できませんでした。強制終了いたします。"}, r.Values("MSG"))
        Assert.Empty(r.Values("TITLE"))
    End Sub

    <Fact>
    Public Sub StartWithoutDatabaseStops()
        ' Port 1 replaces the database port in the copied settings, so the connection fails.
        Dim r = Run("StartTests.StartOnly", prepare:=Sub(d) EditIni(d, "Port=54554", "Port=1"))
        Assert.Equal({"データベースに接続できませんでした。強制終了いたします。"}, r.Values("MSG"))
        Assert.Empty(r.Values("TITLE"))
    End Sub

    <Fact>
    Public Sub LaterStartReadsScreenDefinition()
        Dim strDef = Path.Combine("INI", "MT0554_格下格上適用.xml")
        ' Run deletes the run folder and copies it afresh each time. The first run's definition
        ' file is therefore kept in memory and written back, changed, by the second run's prepare
        ' action.
        Dim r = Run("StartTests.StartOnly")
        Dim strText = File.ReadAllText(Path.Combine(r.Dir, strDef), Encoding.GetEncoding("Shift_JIS"))
        r = Run("StartTests.StartOnly", prepare:=Sub(d) File.WriteAllText(Path.Combine(d, strDef), strText.Replace("格下格上適用処理", "格下格上テスト"), Encoding.GetEncoding("Shift_JIS")))
        Assert.Equal({"格下格上テスト"}, r.Values("TITLE"))
    End Sub

    <Fact>
    Public Sub UnreadableScreenDefinitionShowsMessage90()
        Dim r = Run("StartTests.StartOnly", prepare:=Sub(d) File.WriteAllText(Path.Combine(d, "INI", "MT0554_格下格上適用.xml"), "<broken"))
        ' The expected text is read from row 90 of the test database's MSG table.
        Assert.Equal({CStr(Value("SELECT MSG FROM MSG WHERE NO = 90"))}, r.Values("MSG"))
        Assert.Empty(r.Values("TITLE"))
        Assert.True(r.ExitCode = 0, String.Join(vbLf, r.Said))
    End Sub

    ''' <summary>
    ''' The file is read and written as Shift_JIS, so its encoding stays the same.
    ''' </summary>
    Public Shared Sub EditIni(d As String, strOld As String, strNew As String)
        Dim strFile = Path.Combine(d, "INI", "初期設定.xml")
        File.WriteAllText(strFile, File.ReadAllText(strFile, Encoding.GetEncoding("Shift_JIS")).Replace(strOld, strNew), Encoding.GetEncoding("Shift_JIS"))
    End Sub

End Class
