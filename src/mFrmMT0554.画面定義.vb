' Supplies the screen's item, checkbox, radio and report-header definitions as comma-separated
' records and turns them into the global arrays the form works from. subXML_NoFile fills the
' shared mXml画面定義 object with built-in default records and writes it to disk as Shift_JIS XML.
' subXml_to_項目Data then reads the same object record by record, splits each record on commas and
' hands the pieces to converters that fill gudt項目Data and the checkbox, radio and header arrays;
' it also sets the printer name and the command buttons. mXml画面定義 must hold its records before
' subXml_to_項目Data runs.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text

Partial Public Class mFrmMT0554
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets every definition property of mXml画面定義 to a built-in default record, then writes the
    ''' whole object to mstrXml画面定義_File, replacing any existing file. The shared object keeps these
    ''' values, so a later subXml_to_項目Data call reads the same defaults.
    ''' </summary>
    Private Sub subXML_NoFile()

        'Xmlプロパティ定義
        mXml画面定義.Xml名称 = _
            "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        ' Title record, loaded into slot 0. Its Memo1 field carries the screen caption text.
        mXml画面定義.Xmlタイトル = _
            "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,格下格上適用処理                                        ,                  ,"

        ' Read against the column row, this record puts the field at PosX 220, PosY 210, with
        ' InitFrom 0, InitTo 99999 and NnsMaxByte 5, which matches the 0–99999 range in its
        ' message.
        mXml画面定義.Xml店舗 = _
        "Dummy,店舗*:         ,0001,003,0220,0210,0003,0001,0003,00000,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"

        mXml画面定義.Xml年月 = _
            "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"

        mXml画面定義.Xml日付 = _
            "Dummy,適用日付*:     ,0001,001,0220,0110,0001,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000088888888,0000000010,00000000,適用対象日付を設定してください。                                   ,                  ,"

        mXml画面定義.Xml大分類 = _
            "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"

        mXml画面定義.Xml分類 = _
            "Dummy,分類*:         ,0000,005,0220,0200,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"

        mXml画面定義.Xml部門 = _
            "Dummy,部門*:      　 ,0000,006,0220,0250,0000,0000,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"


        mXml画面定義.Xml仕入先 = _
            "Dummy,仕入先*:     ,0000,007,0220,0210,0000,0000,0008,00000,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"


        mXml画面定義.Xmlメーカー = _
            "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00000,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"

        mXml画面定義.Xml商品 = _
            "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"

        mXml画面定義.Xml得意先 = _
            "Dummy,顧客*:       ,0000,012,0220,0210,0000,0000,0022,00000,0000,得意先　              ,000000001,0000000000001,9999999999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"

        mXml画面定義.Xml担当者 = _
            "Dummy,担当者*:   　,0000,011,0220,0310,0000,0000,0014,00000,0000,担当者　　            ,000000001,0000000000000,9999999999999,0000000013,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"

        mXml画面定義.Xmlクラス = _
            "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00000,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"

        ' Here InitFrom is 1, InitTo is 3 and NnsMaxByte is 1, a one-digit field whose note lists
        ' choices 1 and 3.
        mXml画面定義.Xml委託 = _
            "Dummy,取引区分 :     ,0000,019,0220,0260,0000,0000,0999,00000,0001,1:商品移動 3:部門振替 ,000000001,0000000000001,0000000000003,0000000001,00000000,取引区分を設定してください　０－９９。　             　　　,                  ,"

        mXml画面定義.Xmlレポート = _
            "tUse,店舗ｸﾞﾙｰﾌﾟ :,0001,014,0220,0160,0002,0001,0000,00001,0001,0=個店 4=全店 9=すべて,000000000,0000000000009,0000000000000,0000000001,00000001,店舗グループを設定してください。　０－４ 　　    ,                  ,"

        mXml画面定義.Xmlレジ = _
            "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00000,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"

        ' Unlike the numeric records, 品番 has a blank InitFrom and a letter-filled InitTo, so its
        ' bounds are text rather than zero-padded numbers.
        mXml画面定義.Xml品番 = _
            "Dummy,品番*: 　　　　,0000,021,0220,0260,0000,0000,0030,00000,0000,品番番号　            ,000000001, ,zzzzzzzzzzzzzzz,0000000015,00000000,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"

        mXml画面定義.Xmlカラー = _
            "Dummy,会社*:   　　,0000,021,0220,0220,0000,0000,1391,00000,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000003,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"

        mXml画面定義.Xmlサイズ = _
            "Dummy,船名*:   　　,0000,021,0220,0270,0000,0000,1392,00000,0000,船名　                ,000000001,0000000000000,0000000009999,0000000003,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"

        mXml画面定義.Xml季節 = _
        "Dummy,部署*:     　　,0000,021,0220,0320,0000,0000,1393,00000,0000,部署　　              ,000000001,0000000000000,0000000009999,0000000001,00000001,部署番号を設定してください。　　　　　　　　　　　　   ,                  ,"

        ' 開始店舗と移動先店舗の適用日座標が違ったため、それぞれ別に定義する

        ' 開始店舗用
        mXml画面定義.Xml年月日 = _
        "Dummy,  伝票日付*: ,0000,001,0220,0410,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000010,00000000,伝票日付を設定してください。                                 ,                  ,"
        ' 移動先店舗用
        mXml画面定義.Xml年月日２ = _
        "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"

        '"対象期間(自)"使用しないXMLファイル用
        mXml画面定義.Xml年月日３ = _
                "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        '"対象期間(至)"使用しないXMLファイル用
        mXml画面定義.Xml年月日４ = _
        "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        ' Uses the same PosX/PosY (220, 536) as 年月日４.
        mXml画面定義.Xml年月日５ = _
        "Dummy,年月日５*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        ' 店舗1用（移動先店舗）
        mXml画面定義.Xml店舗１ = _
        "Dummy,移動先店舗*: ,0000,003,0220,0210,0003,0000,0003,00001,0000,店舗                  ,000000001,0000000000000,0000000099999,0000000005,00000001,移動先店舗を設定してください。　０－９９９９９                   ,                  ,"

        'テンダー
        mXml画面定義.Xmlテンダー = _
        "Dummy,テンダー*: ,0000,003,0220,0450,0000,0000,1307,00001,0000,テンダー              ,000000001,0000000000000,0000000000999,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"

        'チェックボックス
        mXml画面定義.Xmlチェック1 = _
            "Dummy,0,区分選択  　,220,500,590,062,1,100,024,取置中　,1,250,024,引渡済み,1,400,024,取消済み,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"

        'チェックボックス
        mXml画面定義.Xmlチェック2 = _
            "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        'ラジオボックス
        mXml画面定義.Xmlラジオ1 = _
        "　Dummy,0,商品明細印字,220,410,590,050,1,175,017,する　  ,1,350,017,しない  ,0,040,080,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"

        'ラジオボックス
        mXml画面定義.Xmlラジオ2 = _
            "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        ' Radio records have the same shape as the checkbox records: seven leading fields, then
        ' eight groups of flag, X, Y and caption. Here only する and しない carry flag 1.
        mXml画面定義.Xmlラジオ3 = _
        "　Dummy,0,店舗改頁    ,220,470,590,050,1,175,017,する　  ,1,350,017,しない  ,0,040,120,月　次  ,0,040,160,４半期  ,0,040,200,年　次  ,0,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"

        '一覧型帳票一覧ヘッダー初期値
        mXml画面定義.Xml帳票ヘッダーA = _
            "帳表 ,番号,名称,開始日,終了日,品番,品番名称,ﾒｰｶｰ,ﾒｰｶｰ名称,売価(込),割引率,商品,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' Header B starts with a CSV marker and adds store columns ahead of the same column names
        ' that header A uses.
        mXml画面定義.Xml帳票ヘッダーB = _
            "CSV  ,店舗,店舗名称 ,番号,名称,開始日,終了日,品番,品番名称,ﾒｰｶｰ,ﾒｰｶｰ名称,売価(込),割引率,商品,,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xml帳票ヘッダーC = _
            "Dummy,合計数量,合計金額,入金１,金額１,入金２,金額２,入金３,金額３,入金４,金額４,入金５,金額５,,,,,,,,,,,,,,,,,,,,"

        ' Header D holds only a placeholder and empty columns.
        mXml画面定義.Xml帳票ヘッダーD = _
            "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name is stored, and subXml_to_項目Data copies it unchanged into
        ' gstrPrinterNm.
        mXml画面定義.Xmlプリンター = ""

        'Xmlファイル出力
        Dim stmOutFile As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        ' Serializes mXml画面定義 through the shared serializer into the Shift_JIS writer, so the
        ' Japanese labels are encoded in that code page.
        serializer.Serialize(stmOutFile, mXml画面定義)

        ' Closing flushes the writer's buffer to disk. Without it the file could be left
        ' incomplete and held open.
        stmOutFile.Close()

    End Sub

    ''' <summary>
    ''' Copies the records of mXml画面定義 into the global arrays in a fixed order, where the index
    ''' argument picks the target entry. Each Split on "," also yields a trailing empty element,
    ''' produced by the record's final comma.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        'タイトルコントロールに設定
        gudt項目Data(0).mintHome = 14

        'DummyTitleData
        Dim arr() As String = Split(mXml画面定義.Xmlタイトル, ",")
        sub各項目定義変換処理(arr, 0)

        '店舗データ
        arr = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(arr, 1)

        '年月
        arr = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(arr, 2)

        '日付
        arr = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(arr, 3)

        '大分類データ
        arr = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(arr, 4)

        arr = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(arr, 5)

        arr = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(arr, 6)

        '仕入先データ
        arr = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(arr, 7)

        arr = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(arr, 8)

        'データセット
        arr = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(arr, 9)

        arr = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(arr, 10)
        arr = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(arr, 11)

        arr = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(arr, 12)

        arr = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(arr, 13)

        'レポート
        arr = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(arr, 14)

        arr = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(arr, 15)

        arr = Split(mXml画面定義.Xml品番, ",")
        sub各項目定義変換処理(arr, 16)

        arr = Split(mXml画面定義.Xmlカラー, ",")
        sub各項目定義変換処理(arr, 17)

        arr = Split(mXml画面定義.Xmlサイズ, ",")
        sub各項目定義変換処理(arr, 18)

        arr = Split(mXml画面定義.Xml季節, ",")
        sub各項目定義変換処理(arr, 19)

        arr = Split(mXml画面定義.Xml年月日, ",")
        sub各項目定義変換処理(arr, 20)

        arr = Split(mXml画面定義.Xml年月日２, ",")
        sub各項目定義変換処理(arr, 21)

        '"対象期間(自)"使用しないXMLファイル用
        arr = Split(mXml画面定義.Xml年月日３, ",")
        sub各項目定義変換処理(arr, 22)

        '"対象期間(至)"使用しないXMLファイル用
        arr = Split(mXml画面定義.Xml年月日４, ",")
        sub各項目定義変換処理(arr, 23)

        ' In VB, comparing a String to Nothing with = is also true for an empty string, so a
        ' record that is missing or blank is skipped rather than split.
        If mXml画面定義.Xml年月日５ = Nothing Then
        Else
            arr = Split(mXml画面定義.Xml年月日５, ",")
            ' Slot 23 is also written by 年月日４ just above and by テンダー below. Each later record that
            ' is present replaces the earlier one in that slot, so call order decides what
            ' remains.
            sub各項目定義変換処理(arr, 23)                  'テストFLGの変数を使用
        End If

        If mXml画面定義.Xml店舗１ = Nothing Then
        Else
            arr = Split(mXml画面定義.Xml店舗１, ",")         ' 店舗1用の店舗コードを追加
            ' 店舗１ goes to slot 27, and this method writes nothing to slots 24 to 26.
            sub各項目定義変換処理(arr, 27)
        End If

        'テンダー
        If mXml画面定義.Xmlテンダー = Nothing Then
        Else
            arr = Split(mXml画面定義.Xmlテンダー, ",")
            sub各項目定義変換処理(arr, 23)
        End If

        'チェックボックス
        arr = Split(mXml画面定義.Xmlチェック1, ",")
        ' The second argument selects the gudtチェックボックス項目Data entry. Entries 1 and 2 are filled
        ' here; entry 0 is not written.
        subチェックボックス定義変換処理(arr, 1)

        'チェックボックス
        arr = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(arr, 2)


        'ラジオボックス
        arr = Split(mXml画面定義.Xmlラジオ1, ",")
        ' Radio entries 1 to 3 are filled in the same order as the Xmlラジオ1–3 records.
        subラジオボックス定義変換処理(arr, 1)

        arr = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(arr, 2)

        arr = Split(mXml画面定義.Xmlラジオ3, ",")
        subラジオボックス定義変換処理(arr, 3)

        '一覧型帳票一覧ヘッダー初期値
        arr = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        ' Report header rows A to D go to header entries 1 to 4, in that order.
        sub帳票ヘッダー項目定義変換処理(arr, 1)

        arr = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(arr, 2)

        arr = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(arr, 3)

        arr = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(arr, 4)

        'プリンター名
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        '取得結果(主Command)コマンドボタン　セット
        arr = Split(mstrCommand, ",")
        ' Command-button definitions come from mstrCommand rather than from mXml画面定義, so
        ' subXML_NoFile does not write them to the file.
        subＣｏｍｍａｎｄ項目定義変換処理(arr)

    End Sub

    ''' <summary>
    ''' Maps one split checkbox record into gudtチェックボックス項目Data(intI) by fixed position. Element 0 is
    ''' ignored; elements 1–6 give the flag, group box name, location and size; elements 7–38 hold
    ''' eight boxes of four fields each (flag, X, Y, caption). The array needs at least 39 elements,
    ''' otherwise an IndexOutOfRangeException is raised, and non-numeric text makes CInt or CBool
    ''' throw. Example: Xmlチェック1 gives group box 区分選択 at (220, 500), 590 by 62, whose first box is
    ''' enabled at (100, 24) with caption 取置中.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))            'データのみの場合1 それ以外0
            ' The group box name is not trimmed, so any padding in element 2 stays in the stored
            ' name.
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))       'フキダシX座標
            .mintLocationY = CInt(strData(4))       'フキダシY座標
            .mintSizeWidth = CInt(strData(5))       'フキダシ横幅
            .mintSizeHeight = CInt(strData(6))
            ' CBool accepts numeric text, so "1" becomes True and "0" becomes False.
            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10).Trim
            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14).Trim
            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18).Trim
            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22).Trim
            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26).Trim
            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30).Trim
            .mblnchkNm7Flag = CBool(strData(31))
            .mintchkNm7_X = CInt(strData(32))
            .mintchkNm7_Y = CInt(strData(33))
            .mstrchkNm7 = strData(34).Trim
            .mblnchkNm8Flag = CBool(strData(35))
            .mintchkNm8_X = CInt(strData(36))
            .mintchkNm8_Y = CInt(strData(37))
            ' The last group ends at element 38. The empty element 39 left by the trailing comma
            ' is never read.
            .mstrchkNm8 = strData(38).Trim
        End With

    End Sub

End Class
