''' <summary>Job 4, 9 and 10: applying the change records, and the rules the apply rests on.</summary>
Public Class ApplyTests

    ''' <summary>
    ''' TODAY and TOMORROW are eight-digit yyyyMMdd integers, so they compare directly with
    ''' KAKUDOUP.SDATE and JDATE and go straight into seed strings. Both are read once, when the
    ''' class loads.
    ''' </summary>
    Private Shared ReadOnly TODAY As Integer = CInt(Format(Now, "yyyyMMdd"))
    Private Shared ReadOnly TOMORROW As Integer = CInt(Format(Now.AddDays(1), "yyyyMMdd"))

    ''' <summary>
    ''' Each seed string gives its values in the order of these column names. Two commas with
    ''' nothing between them give an empty HINBAN or MEMO.
    ''' </summary>
    Private Const SYOHN_COLUMNS As String = "KAISYA,TENPO,CD,UKIN,UKINS,DKIN,DKINS,SIIRE,HINBAN,KIKAKCD1,KIKAKCD2,ZKOSU"
    Private Const KAKUDOUP_COLUMNS As String = "KAISYA,SDATE,GRUP,TENPO,DENP,GYO,KUBN,JAN,UKIN_O,UKIN_N,UKINS_O,UKINS_N,DKIN_O,DKIN_N,DKINS_O,DKINS_N,MEMO"

    ''' <summary>Stores 101 102 201 301, the flags 1 (transfer) for selling price and 91 (purchase) for cost, tax 8% then 10%.</summary>
    Private Shared Sub SeedBase()
        Reset()
        ' HASU 1 is the rounding code for the purchase slip tax.
        ' CallerRunsOneStoreOnItsDateWithTax relies on it rounding 72.5 up to 73.
        Seed("SYSTM", "KAISYA,HASU,HAJIME,SIME", "1,1,3,20")
        Seed("SNAME", "KAISYA,MAIN,SUB,VALUE1,VALUE2", "1,999,188,1,1", "1,999,189,91,91")
        Seed("TAXMF", "KAISYA,CD,ZDATE,RITU1,RITU2", "1,1,20191001,8,10")
        ' Store 100 is not among the stores. Records keyed to it as a group head change no price
        ' in store 100 itself, as GroupsExpandOverStoresAndMissingProductsAreCopied shows with
        ' 100/4903 staying at 1000.
        Seed("TENPO", "KAISYA,CD,NAME", "1,101,梅田店", "1,102,難波店", "1,201,京都店", "1,301,神戸店")
    End Sub

    ''' <summary>A mark-down of 4901 for group 1 and a mark-up of 4902 in store 101, on the given date.</summary>
    Private Shared Sub SeedDownAndUp(intDate As Integer)
        ' The stocks 5, 3 and 4 are the multipliers behind the IDOTZ and SIRTZ figures in
        ' F12AppliesTodaysRecords.
        Seed("SYOHN", SYOHN_COLUMNS, "1,101,4901,1000,1000,700,700,11,A-1,0,0,5", "1,102,4901,1000,1000,700,700,11,A-1,0,0,3",
             "1,101,4902,500,500,300,300,12,B-1,0,0,4")
        ' The group 1 mark-down (KUBN 1) is keyed to store 100 and reaches 4901 in stores 101 and
        ' 102. The group 0 mark-up (KUBN 5) is keyed to store 101.
        Seed("KAKUDOUP", KAKUDOUP_COLUMNS, $"1,{intDate},1,100,1,1,1,4901,1000,800,1000,800,700,560,700,560,格下",
             $"1,{intDate},0,101,2,1,5,4902,500,600,500,600,300,360,300,360,格上")
    End Sub

    Private Shared Function Prices() As String
        ' Yields a space-joined list of "store/JAN:price/cost" ordered by store and JAN, so one
        ' assert compares the whole price table.
        Return Joined("SELECT TENPO || '/' || CD || ':' || UKIN || '/' || DKIN FROM SYOHN ORDER BY TENPO, CD")
    End Function

    Public Shared Sub F12ThenF1()
        Drive({}, OnRange(Sub(f) Key(f, 12)), OnRange(Sub(f) Key(f, 1)))
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub F12AppliesTodaysRecords()
        SeedBase()
        SeedDownAndUp(TODAY)
        Dim r = Run("ApplyTests.F12ThenF1")
        Assert.Equal({"格下格上適用は正常終了しました。"}, r.Values("MSG"))
        Assert.Equal("101/4901:800/560 101/4902:600/360 102/4901:800/560", Prices())
        ' Three product rows change: 4901 in 101, 4901 in 102 and 4902 in 101. That gives three
        ' history rows and three send rows.
        Assert.Equal(3L, Value("SELECT COUNT(*) FROM SYOHNPR WHERE PR_MODE = 2 AND PR_PGMID = 'MT0554'"))
        ' The next checks trace as follows. IDOTZ 101/4901 is (800 − 1000) × 5 = −1000, turned to
        ' 1000 for a mark-down (KUBN 11). 4902 is a mark-up (KUBN 12): (600 − 500) × 4 = 400 and
        ' (360 − 300) × 4 = 240. In SIRTZ, 4902's cost rise gives −240 in a slip of its own
        ' because its supplier is 12. Adding DKEIN and TDKEIN reads line rows and the GYO 999
        ' totals in one query.
        Assert.Equal(3L, Value("SELECT COUNT(*) FROM SYOHN_SOUSIN"))
        ' 異動: (新 − 旧) × 在庫, 格下は符号を返す
        Assert.Equal("11/101/4901:1000/700 11/102/4901:600/420 12/101/4902:400/240",
                     Joined("SELECT KUBN || '/' || TENPO || '/' || JAN || ':' || UKEI || '/' || DKEI FROM IDOTZ ORDER BY KUBN, TENPO"))
        ' 仕入: 原価の差額の明細と伝票計（GYO 999）
        Assert.Equal("3/101/1:700 3/101/999:700 3/101/1:-240 3/101/999:-240 3/102/1:420 3/102/999:420",
                     Joined("SELECT KUBN || '/' || TENPO || '/' || GYO || ':' || (DKEIN + TDKEIN) FROM SIRTZ ORDER BY TENPO, DENP, GYO"))
        ' Every record must end marked with today's date and MT0554.
        Assert.Equal(0L, Value("SELECT COUNT(*) FROM KAKUDOUP WHERE JDATE <> :p0 OR JPGMID <> 'MT0554'", TODAY))
        Assert.Contains($"格下格上適用は正常終了しました。 ,適用日付 : {TODAY} ,データー数 : 2", r.Log())
    End Sub

    Public Shared Sub AsCaller()
        ' A caller passes an auto run for tomorrow limited to stores 102 to 102. The 101 and 201
        ' records share the date but are left out.
        Dim frm As New mFrmMT0554 With {.PblnAutoRun = True, .PintRunDate = CInt(Format(Now.AddDays(1), "yyyyMMdd")), .PintTenpo_S = 102, .PintTenpo_E = 102}
        frm.ShowDialog()
    End Sub

    <Fact>
    Public Sub CallerRunsOneStoreOnItsDateWithTax()
        SeedBase()
        Seed("SYOHN", SYOHN_COLUMNS, {101, 102, 201}.Select(Function(t) $"1,{t},4901,1000,1000,700,700,11,A-1,0,1,5").ToArray())
        Seed("KAKUDOUP", KAKUDOUP_COLUMNS, {101, 102, 201}.Select(Function(t) $"1,{TOMORROW},0,{t},{t},1,1,4901,1000,800,1000,800,700,555,700,555,").ToArray())
        Dim r = Run("ApplyTests.AsCaller")
        ' An auto run shows no message boxes.
        Assert.Empty(r.Values("MSG"))
        ' Only 102 changes. Its cost falls 145 on stock 5, so the slip total is 725, and 10% of it
        ' is 72.5.
        Assert.Equal("101/4901:1000/700 102/4901:800/555 201/4901:1000/700", Prices())
        ' 伝票計 725 の消費税 10%（SYSTM.HASU 1: 四捨五入）
        Assert.Equal(73D, Value("SELECT TAXKIN FROM SIRTZ WHERE GYO = 999"))
        ' The log holds exactly one line: date and time, program id, the message, the date and the
        ' record count.
        Assert.Matches($"^\S+ \S+,MT0554,格下格上適用は正常終了しました。 ,適用日付 : {TOMORROW} ,データー数 : 1\r\n$", r.Log())
    End Sub

    Public Shared Sub StartOnly()
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub AutoAppliesTheDaysRecordsAndEnds()
        SeedBase()
        SeedDownAndUp(TODAY)
        ' Moving the mark-up to tomorrow leaves one record on each date, so the count is 1
        ' whichever date the auto run picks.
        Exec("UPDATE KAKUDOUP SET SDATE = :p0 WHERE DENP = 2", TOMORROW)
        Dim blnAfternoon = Now.Hour >= 12
        Dim r = Run("ApplyTests.StartOnly", "AUTO")
        Assert.Equal(0, r.ExitCode)
        Assert.Empty(r.Values("MSG"))
        ' Before noon, today's mark-down is applied. From noon on, tomorrow's mark-up is applied
        ' instead. The hour is read before Run.
        Assert.Equal(If(blnAfternoon, "101/4901:1000/700 101/4902:600/360 102/4901:1000/700", "101/4901:800/560 101/4902:500/300 102/4901:800/560"), Prices())
        Assert.Contains("データー数 : 1", r.Log())
    End Sub

    <Fact>
    Public Sub GroupsExpandOverStoresAndMissingProductsAreCopied()
        SeedBase()
        ' 5003 exists only in store 0, with stock 0. 4903 exists in 101, in group head 100 and in
        ' 0, each with its own HINBAN, so the copied HINBAN shows which row a copy came from.
        Seed("SYOHN", SYOHN_COLUMNS, "1,101,5001,1000,1000,700,700,11,,0,0,1", "1,201,5001,1000,1000,700,700,11,,0,0,1",
             "1,201,5002,1000,1000,700,700,11,,0,0,1", "1,301,5002,1000,1000,700,700,11,,0,0,1", "1,0,5003,1000,1000,700,700,11,H0,0,0,0",
             "1,101,4903,1000,1000,700,700,11,H101,0,0,1", "1,100,4903,1000,1000,700,700,11,H100,0,0,1", "1,0,4903,1000,1000,700,700,11,H0,0,0,0")
        Seed("KAKUDOUP", KAKUDOUP_COLUMNS, $"1,{TODAY},2,200,1,1,1,5001,1000,900,1000,900,700,700,700,700,", $"1,{TODAY},3,300,2,1,1,5002,1000,900,1000,900,700,700,700,700,",
             $"1,{TODAY},4,0,3,1,1,5003,1000,900,1000,900,700,700,700,700,", $"1,{TODAY},1,100,4,1,1,4903,1000,900,1000,900,700,700,700,700,")
        Run("ApplyTests.F12ThenF1")
        ' 2: 200 番台だけ, 3: 300 番台だけ, 4: 全店（ない店へは店舗 0 から）, 1: 102 にない商品はグループ先頭 100 から
        Assert.Equal("0/4903:1000/H0 0/5003:1000/H0 100/4903:1000/H100 101/4903:900/H101 101/5001:1000/ 101/5003:900/H0 102/4903:900/H100 " &
                     "102/5003:900/H0 201/5001:900/ 201/5002:1000/ 201/5003:900/H0 301/5002:900/ 301/5003:900/H0",
                     Joined("SELECT TENPO || '/' || CD || ':' || UKIN || '/' || HINBAN FROM SYOHN ORDER BY TENPO, CD"))
        ' Copied products carry no stock. Store 102 had no products before, so it holds only
        ' copies at 0.
        Assert.Equal(0D, Value("SELECT SUM(ZKOSU) FROM SYOHN WHERE TENPO = 102"))
    End Sub

    <Fact>
    Public Sub SlipsAreNumberedPerStoreAndSupplierUpTo100Lines()
        SeedBase()
        ' Products 6001 to 6101 are 101 lines for supplier 11 in store 101. 6201 belongs to
        ' supplier 12. 6301 already sits at the new 90/50, and 6302 has no stock.
        Seed("SYOHN", SYOHN_COLUMNS, Enumerable.Range(6001, 101).Select(Function(j) $"1,101,{j},100,100,60,60,11,,0,0,1").
             Concat({"1,101,6201,100,100,60,60,12,,0,0,1", "1,101,6301,90,90,50,50,11,,0,0,1", "1,101,6302,100,100,60,60,11,,0,0,0", "1,102,6001,100,100,60,60,11,,0,0,1"}).ToArray())
        Seed("KAKUDOUP", KAKUDOUP_COLUMNS, Enumerable.Range(6001, 101).Concat({6201, 6301, 6302}).Select(Function(j) $"1,{TODAY},0,101,{j},1,1,{j},100,90,100,90,60,50,60,50,").
             Concat({$"1,{TODAY},0,102,7001,1,1,6001,100,90,100,90,60,50,60,50,"}).ToArray())
        ' Store 101 gets 102 changed lines (6001 to 6101 plus 6201). Transfer slips split them 100
        ' and 2 whatever the supplier. Purchase slips split supplier 11's 101 lines into 100 and
        ' 1, and 6201 gets a slip of its own.
        Run("ApplyTests.F12ThenF1")
        ' 異動は店ごと、100 行で次の伝票; 売価原価が変わらない行と在庫のない行は載らない
        Assert.Equal("101:100 101:2 102:1", Joined("SELECT TENPO || ':' || COUNT(*) FROM IDOTZ GROUP BY TENPO, DENP ORDER BY TENPO, DENP"))
        Assert.Equal(0L, Value("SELECT COUNT(*) FROM IDOTZ WHERE JAN IN (6301, 6302)"))
        ' 仕入（フラグ 91）は店と仕入先ごと
        Assert.Equal("101/11:100 101/11:1 101/12:1 102/11:1", Joined("SELECT TENPO || '/' || SIIRE || ':' || COUNT(*) FROM SIRTZ WHERE GYO <> 999 GROUP BY TENPO, SIIRE, DENP ORDER BY TENPO, SIIRE, DENP"))
    End Sub

    <Fact>
    Public Sub PurchaseSlipTotalsEachTaxClass()
        SeedBase()
        ' With VALUE1 91 on SUB 188, selling price changes also go to purchase slips. That yields
        ' KUBN 3 for cost and KUBN 4 for selling price.
        Exec("UPDATE SNAME SET VALUE1 = 91 WHERE SUB = 188")
        ' SIRTAX is 0 for 4901 and 2 for the other two, each with stock 1 and a change of 100.
        ' Each totals row is therefore 300: 100 taxed and 200 under HZEI.
        Seed("SYOHN", "KAISYA,TENPO,CD,UKIN,UKINS,DKIN,DKINS,SIIRE,SIRTAX,ZKOSU", "1,101,4901,1000,1000,700,700,11,0,1",
             "1,101,4902,1000,1000,700,700,11,2,1", "1,101,4903,1000,1000,700,700,11,2,1")
        Seed("KAKUDOUP", KAKUDOUP_COLUMNS, {4901, 4902, 4903}.Select(Function(j) $"1,{TODAY},0,101,{j},1,1,{j},1000,900,1000,900,700,600,700,600,").ToArray())
        Run("ApplyTests.F12ThenF1")
        ' 課税 0 と 非課税・税込 2 の対象額は伝票計に合う（納品 3 は原価、返品 4 は売価の差額）
        Assert.Equal("3:300/100/0/200 4:300/100/0/200", Joined("SELECT KUBN || ':' || (TDKEIN + TUKEIN) || '/' || (SZEI_TAISYO_D + SZEI_TAISYO_U) || '/' || " &
                                                         "(UZEI_TAISYO_D + UZEI_TAISYO_U) || '/' || (HZEI_TAISYO_D + HZEI_TAISYO_U) FROM SIRTZ WHERE GYO = 999 ORDER BY KUBN"))
    End Sub

    <Fact>
    Public Sub SalesPriceSlipsLeaveOutRecordsThatKeepThePrice()
        SeedBase()
        Exec("UPDATE SNAME SET VALUE1 = 91, VALUE2 = 91 WHERE SUB = 188")
        ' 4902 と格上 4903 は記録の上で売価が変わらない（商品マスタの売価だけが違う）
        Seed("SYOHN", SYOHN_COLUMNS, "1,101,4901,1000,1000,700,700,11,,0,0,1", "1,101,4902,1100,1100,700,700,11,,0,0,1", "1,101,4903,900,900,700,700,11,,0,0,1")
        Seed("KAKUDOUP", KAKUDOUP_COLUMNS, $"1,{TODAY},0,101,1,1,1,4901,1000,900,1000,900,700,700,700,700,",
             $"1,{TODAY},0,101,2,1,1,4902,1000,1000,1000,1000,700,600,700,600,", $"1,{TODAY},0,101,3,1,5,4903,1000,1000,1000,1000,700,800,700,800,")
        ' Only 4901's record moves the selling price (1000 to 900). The slip follows the record's
        ' old and new prices, not the master's price.
        Run("ApplyTests.F12ThenF1")
        Assert.Equal("4901", Joined("SELECT JAN FROM SIRTZ WHERE KUBN = 4 AND GYO <> 999 ORDER BY JAN"))
    End Sub

    Public Shared Sub OtherDateF12()
        ' The queued No answers the confirmation asked for a date other than today.
        Drive({DialogResult.No}, OnRange(Sub(f)
                                             f.txt日付From.Text = Format(Now.AddDays(1), "yyyy/MM/dd")
                                             Key(f, 12)
                                         End Sub), OnRange(Sub(f) Key(f, 1)))
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub DateOtherThanTodayAsksAndNoDoesNothing()
        SeedBase()
        SeedDownAndUp(TOMORROW)
        Dim r = Run("ApplyTests.OtherDateF12")
        Assert.Single(r.Values("MSG"))
        ' Formatting the integer with "0000/00/00" inserts the slashes, which is how the message
        ' shows the date.
        Assert.Contains($"この適用日( {Format(TOMORROW, "0000/00/00")} ) は、本日分ではありません。", r.Values("MSG")(0))
        Assert.Equal("101/4901:1000/700 101/4902:500/300 102/4901:1000/700", Prices())
    End Sub

    <Fact>
    Public Sub NoRecordsShowsMessage15()
        SeedBase()
        Dim r = Run("ApplyTests.F12ThenF1")
        ' The expected text is read from row 15 of the MSG table rather than written here.
        Assert.Equal({CStr(Value("SELECT MSG FROM MSG WHERE NO = 15"))}, r.Values("MSG"))
        Assert.Contains($"MT0554,実行すべき格下格上データーはありませんでした。 ,適用日付 : {TODAY}", r.Log())
    End Sub

    Public Shared Sub F12F3()
        Drive({}, OnRange(Sub(f) Key(f, 12)), OnRange(Sub(f)
                                                          ' The test sets the message and notes the message
                                                          ' and the bar value. It notes them again after F3,
                                                          ' which clears both.
                                                          f.CntFP.mcntFPstrMsg = "処理中"
                                                          Say("LINE", f.CntFP.mcntFPstrMsg & "/" & f.CntFP.mcntFPintPbar(1))
                                                          Key(f, 3)
                                                          Say("LINE", f.CntFP.mcntFPstrMsg & "/" & f.CntFP.mcntFPintPbar(1))
                                                          Key(f, 1)
                                                      End Sub))
        ModHACYU_Main.Main()
    End Sub

    <Fact>
    Public Sub F3ClearsMessageAndProgressBar()
        SeedBase()
        SeedDownAndUp(TODAY)
        Assert.Equal({"処理中/3", "/0"}, Run("ApplyTests.F12F3").Values("LINE"))
    End Sub

    <Fact>
    Public Sub FailingStepCommitsNothing()
        SeedBase()
        SeedDownAndUp(TODAY)
        ' No row can satisfy GYO < 0, since lines are 1 and up and totals are 999. Every SIRTZ
        ' insert therefore fails.
        Exec("ALTER TABLE SIRTZ ADD CONSTRAINT TEST_FAIL CHECK (GYO < 0)")
        Dim r As Ran
        Try
            r = Run("ApplyTests.F12ThenF1")
        Finally
            ' Dropping the constraint in Finally keeps later tests able to write SIRTZ even if Run
            ' throws.
            Exec("ALTER TABLE SIRTZ DROP CONSTRAINT TEST_FAIL")
        End Try
        Assert.Empty(r.Values("MSG"))
        Assert.Equal("101/4901:1000/700 101/4902:500/300 102/4901:1000/700", Prices())
        ' A zero sum means no IDOTZ, SYOHNPR or applied mark was kept, and the prices above stayed
        ' as seeded.
        Assert.Equal(0L, Value("SELECT COUNT(*) FROM IDOTZ") + Value("SELECT COUNT(*) FROM SYOHNPR") + Value("SELECT COUNT(*) FROM KAKUDOUP WHERE JDATE <> 0"))
    End Sub

End Class
