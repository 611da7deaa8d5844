' Builds change-slip (異動) detail data in the shared gobjIDOT object and inserts it, alongside a
' record of report/condition strings. SubIdoT_Date_Set is called once per source DataRow. When the
' row's IDO_GYO is 1, it resets the detail array and fills the slip key. For every row, it grows
' the array to that line number and fills one detail entry, computing price-difference amounts
' from new and old unit prices times ZKOSU. After the lines are set, FncIDOTZ_Instrt_Go sets the
' monitor flag from gintIni履歴実行 and runs gobjIDOT's insert, returning its result.
Imports System.Data.OracleClient
Imports cls共通処理

Partial Public Class mFrmMT0554
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds one string per screen condition or report setting, each named after the field it
    ''' carries.
    ''' </summary>
    Public Structure XmlData

        Public Xml名称 As String            '地区
        Public Xmlタイトル As String        '会社名
        Public Xml店舗 As String            '店舗名
        Public Xml年月 As String            '年月
        Public Xml日付 As String            '日付
        Public Xml大分類 As String          '大分類
        Public Xml分類 As String            '分類
        Public Xml部門 As String            '部門
        Public Xml仕入先 As String          '仕入先
        Public Xmlメーカー As String        'メーカー
        Public Xml商品 As String            '商品
        Public Xml得意先 As String          '得意先
        Public Xml担当者 As String          '担当者
        Public Xmlクラス As String          'クラス
        Public Xml委託 As String            '委託
        Public Xmlレポート As String        '商品大分類部門別********
        Public Xmlレジ As String            'レジ
        Public Xml品番 As String            '品番
        Public Xmlカラー As String          'カラー
        Public Xmlサイズ As String          'サイズ
        Public Xml季節 As String            '季節
        Public Xml年月日 As String          '発注日
        Public Xml年月日２ As String        '入荷日
        Public Xml年月日３ As String        '納品日
        Public Xml年月日４ As String        '訂正納品日
        Public Xml年月日５ As String        '確定納品日
        Public Xml店舗１ As String          '出荷先1
        Public Xmlテンダー As String
        Public Xmlチェック1 As String       '訂正
        Public Xmlチェック2 As String       '未入
        Public Xmlラジオ1 As String         '表示順
        Public Xmlラジオ2 As String         'データ区分
        Public Xmlラジオ3 As String         '発注区分
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String

    End Structure





    '---------------------------------------------------------------------------------------
    '   機能:   異動明細データ設定処理
    '   返値:   なし
    '---------------------------------------------------------------------------------------
    Private Sub SubIdoT_Date_Set(ByVal Row As DataRow, ByVal intKUBN As Integer)

        ' Stays 0 when intKUBN is neither 11 nor 12; such rows also get no amounts from the Select
        ' below.
        Dim intFRKUBN As Integer = 0

        Dim intloop As Integer

        '伝票行数
        intloop = Row.Item("IDO_GYO")

        ' 11 is the down case and 12 the up case, as the amount section below also shows.
        Select Case intKUBN
            Case 11
                intFRKUBN = gintKAKU_U_DnFlag
            Case 12
                intFRKUBN = gintKAKU_U_UpFlag
        End Select

        With gobjIDOT

            '結果保存エリアクリア
            If intloop = 1 Then
                ' ReDim to -1 empties the array, so lines left from the previous slip never carry
                ' into the new one.
                ReDim .mudtM(-1)
                .mintM_udt_Max = 0
                ' The monitor sequence and the key are taken from the line-1 row only; later rows
                ' of the same slip reuse them as set here.
                .mintMoniterSEQ = Row.Item("IDO_DENP_PR")

                With .mudtKey
                    .intKAISYA = gintIni会社
                    ' Both the start date and the slip date use the form-level mintdate.
                    .intS_DATE = mintdate
                    .intTENPO = Row.Item("TENPO")
                    .intKUBN = intKUBN
                    .intSEQ = Row.Item("IDO_DENP")
                    .intATEN = 0
                    .intDDATE = mintdate
                    .intDENP = Row.Item("IDO_DENP")
                    .intNDATE = 0        '納品日変更（Ｍｏｎｉｔｅｒ増えた時）
                End With
            End If

            '新データ部 = ReDim して各変数へNULL設定
            ReDim Preserve .mudtM(intloop)                          'データエリア１行増
            .mintM_udt_Max = intloop              'データエリア行数セット
            With .mudtM(intloop)
                ' Every field is written explicitly, so the new entry holds no values from an
                ' earlier slip.
                .intMKUBN = 0                        '行訂正ステータス
                .intGYO = intloop        '処理対象行数(データ部可変)
                .intBGYO = 1         '処理対象行数  (伝票可変)
                .lngTANTO = glngIni担当者         '担当者

                ' ------------ゲット項目ここから ------------------
                .intSIIRE = Row.Item("SIIRE")         '業者
                .intMAKER = Row.Item("MAKER")     'メーカー
                .intBUMON = Row.Item("BUMON")          '部門
                .intABUMON = 0          '部門修正
                .lngJAN = Row.Item("JAN")             'ＪＡＮコード
                .intITAK = Row.Item("ITAK")
                .intTAXKUBN = Row.Item("SIRTAX")
                .decKOSU = 0            '本数
                .decDKIN = 0            '男女組Ｎ単価
                .decDKINS = 0           '男女子Ｎ単価
                .decUKIN = 0            'デパ組Ｎ単価
                .decUKINS = 0           'デパ子Ｎ単価
                ' The stored unit prices are the new (_N) ones; the old (_O) prices only feed the
                ' amount calculation below.
                .decDKIN = Row.Item("DKIN_N")               '男女組Ｎ単価 ★//2005/11/12)
                .decDKINS = Row.Item("DKINS_N")              '男女子Ｎ単価 ★//2005/11/12)
                .decUKIN = Row.Item("UKIN_N")               'デパ組Ｎ単価 ★//2005/11/12)
                .decUKINS = Row.Item("UKINS_N")              'デパ子Ｎ単価 ★//2005/11/12)
                .decDKEI = 0            '男女組金額
                .decDKEIS = 0           '男女子金額
                .decUKEI = 0            'デパ組金額
                .decUKEIS = 0           'デパ子金額

                '関更品区分によって処理（★//2005/11/12)
                Select Case intKUBN
                    ' The difference is negated, so a price drop gives a positive amount: DKIN_N
                    ' 800, DKIN_O 1000, ZKOSU 5 gives (800 − 1000) × 5 × −1 = 1000.
                    Case 11
                        '異動品区分（１：ダウン）
                        If gintKAKU_D_DnFlag > 0 Or gintKAKU_D_DnFlag < 90 Then
                            '男女組金額
                            .decDKEI = (CDec(Row.Item("DKIN_N")) - CDec(Row.Item("DKIN_O"))) * CDec(Row.Item("ZKOSU")) * -1
                            '男女子金額
                            .decDKEIS = (CDec(Row.Item("DKINS_N")) - CDec(Row.Item("DKINS_O"))) * CDec(Row.Item("ZKOSU")) * -1
                        End If
                        '異動品区分（１：ダウン）
                        If gintKAKU_U_DnFlag > 0 Or gintKAKU_U_DnFlag < 90 Then
                            'ﾃﾞﾊﾟ組金額
                            .decUKEI = (CDec(Row.Item("UKIN_N")) - CDec(Row.Item("UKIN_O"))) * CDec(Row.Item("ZKOSU")) * -1
                            'ﾃﾞﾊﾟ子金額
                            .decUKEIS = (CDec(Row.Item("UKINS_N")) - CDec(Row.Item("UKINS_O"))) * CDec(Row.Item("ZKOSU")) * -1
                        End If
                    ' No negation here, so a rise is positive: DKIN_N 1200, DKIN_O 1000, ZKOSU 5
                    ' gives (1200 − 1000) × 5 = 1000.
                    Case 12
                        If gintKAKU_D_UpFlag > 0 Or gintKAKU_D_UpFlag < 90 Then
                            '男女組金額
                            .decDKEI = (CDec(Row.Item("DKIN_N")) - CDec(Row.Item("DKIN_O"))) * CDec(Row.Item("ZKOSU"))
                            '男女子金額
                            .decDKEIS = (CDec(Row.Item("DKINS_N")) - CDec(Row.Item("DKINS_O"))) * CDec(Row.Item("ZKOSU"))
                        End If
                        If gintKAKU_U_UpFlag > 0 Or gintKAKU_U_UpFlag < 90 Then
                            'ﾃﾞﾊﾟ組金額
                            .decUKEI = (CDec(Row.Item("UKIN_N")) - CDec(Row.Item("UKIN_O"))) * CDec(Row.Item("ZKOSU"))
                            'ﾃﾞﾊﾟ子金額
                            .decUKEIS = (CDec(Row.Item("UKINS_N")) - CDec(Row.Item("UKINS_O"))) * CDec(Row.Item("ZKOSU"))
                        End If
                End Select

                ' --------------ゲット項目ここまで--------------------


                .intFRKUBN = intFRKUBN
                ' Every line built by this routine gets status 2.
                .intSKUBN = 2
                ' A DBNull in MEMO or another string column fails the implicit conversion to
                ' String and raises InvalidCastException.
                .strMEMO = Row.Item("MEMO")                          'メモ（備考）
                .intZKOSIN = 0        'ロック識別
                .intNDATE = 0        '納品日用変数
                .intchkDelete = 0         '削除識別
                .intDENPR = 0
                .strHINBAN = Row.Item("HINBAN")         '品番
                .intCOLONO = Row.Item("COLONO")        'カラー
                .intSIZENO = Row.Item("SIZENO")        'サイズ
                .intKISETU = Row.Item("KISETU")        '季節
                .intKIKAKCD1 = 0    '変由（異動での必須項目）
                .intKIKAKCD2 = 0    '終売（既存）**
                .intKIKAKCD3 = 0      '追加商品休売情報（既存）返品伝票区分２
                .intKIKAKCD4 = 0    '取消区分
                .intKIKAKCD5 = 0      '原発番号（既存）
                .intKIKAKCD6 = 0      '関連伝票番号（既存）(変更別伝票発行時に使用)
                .intHINKUBN1 = 0
                .intHINKUBN2 = 0
                .intGENKA = 0        '商品原価（既存）
                .intPRES = 0       '掛け率（既存）
                .intJAN_Out_Flag = 0
                .intJAN_In_Flag = 0 ' JANコード１チェック
                .strCOLONAME = Row.Item("COLOR") ' カラー名
                .strSIZENAME = Row.Item("SSIZE") ' サイズ名
                .intSIRTAX = 0
                ' Set equal to lngJAN at load, so the JAN starts out recorded as unchanged.
                .lngJan_Old = Row.Item("JAN")      '変更前JANコードｗｏｒｋＪANへ更新後常に照し合わせ
                .decZKOSU_Old = 0
                .decZDKEI_Old = 0
                .decZUKEI_Old = 0
                .intERR = 0
            End With
        End With

    End Sub

    Private Function FncIDOTZ_Instrt_Go() As Boolean

        ' The initial True is always replaced by the insert's own result below.
        FncIDOTZ_Instrt_Go = True
        '最終状態をインサート
        With gobjIDOT
            'モニター履歴削除フラグ変更
            .mblnMoniter = (gintIni履歴実行 <> 0)
            ' The insert's Boolean result is returned to the caller unchanged.
            FncIDOTZ_Instrt_Go = .FncIdotz_KAKUDOUP_Insert_Syori
        End With

    End Function

End Class
