''' <summary>The handheld HT.dat jobs, each through the form's Syori_HTdat on a file the test writes, as subSyori_Handy hands it on.</summary>
Public Class HandyHtTests
    Implements IDisposable

    Private ReadOnly mfrm As frmMT0103

    Public Sub New()
        subResetData()
        subResetHandy()
        mfrm = fncNewForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        gintIniMATE = 1
        gintMax棚卸行 = 100
        mfrm.Dispose()
    End Sub

    ''' <summary>One old-format row (59 characters) with the widths of the shipped Handy.xml.</summary>
    Friend Shared Function L(ByVal strKubn As String, ByVal intTen As Integer, ByVal strHan As String, ByVal lngJAN As Long, ByVal intKosu As Integer,
                             Optional ByVal strSiire As String = "      ") As String
        Return strKubn & intTen.ToString("0000") & "001" & strHan.PadLeft(8, "0"c) & lngJAN.ToString("0000000000000") &
               intKosu.ToString("00000") & "261215" & "093000" & "000001" & strSiire
    End Function

    Private Sub subLoad(ByVal ParamArray aryLines() As String)
        Dim strFile As String = Path.Combine(fncHandyDir(), "10.1.1.191", "testHT.dat")
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, String.Join(vbCrLf, aryLines) & vbCrLf)
        fncCall(mfrm, "Syori_HTdat", strFile)
    End Sub

    Private Function fncErrLines() As String()
        Dim strFile As String = Path.Combine(fncHandyDir(), "HtErr.dat")
        Return If(File.Exists(strFile), File.ReadAllLines(strFile), New String() {})
    End Function

    <Fact>
    Public Sub Stocktake()
        subLoad(L("10", 1, "1", 4901234567894, 3), L("11", 1, "2", 4900000000011, 2), L("10", 1, "3", 4909999999991, 1),
                L("10", 9, "4", 4901234567894, 1))
        '店番 9 は未登録でも読み込まれ、店番の変わり目で別伝票。店舗 0 の商品は JAN_FLAG 2
        Assert.Equal({"1 1 0 3 0", "1 1 1 2 0", "1 1 2 1 2", "9 1 0 1 0"},
                     fncTexts("SELECT TENPO, DENP, GYO, KOSU, JAN_FLAG FROM TNATZM ORDER BY TENPO, GYO"))
        Assert.Equal(2, CInt(fncScalar("SELECT KOSU FROM TNATZB WHERE JAN = 4900000000028")))
        Assert.Contains("店舗未登録0009", Assert.Single(fncErrLines()))
        Assert.Equal("1", mfrm.lbl内容不正件数.Text)
    End Sub

    <Fact>
    Public Sub OrderMate1AndMate2()
        fncExec("UPDATE SIIRE SET HAKUBN = 1 WHERE CD = 600")
        subLoad(L("20", 1, "261220", 4901234567894, 6, "000500"), L("20", 1, "261221", 4901234567894, 2, "000600"))
        Assert.Equal({"20261220 500 6 0 3", "20261221 600 2 1 3"}, fncTexts("SELECT NDATE, SIIRE, KOSU, ERFLAG, BUNRI FROM HACFL ORDER BY NDATE"))
        Assert.Contains("発注外仕入先", Assert.Single(fncErrLines()))

        gintIniMATE = 2
        subLoad(L("20", 1, "261222", 4901234567894, 1, "000500"))
        Assert.Equal(2, CInt(fncScalar("SELECT COUNT(*) FROM HACFL")))
        Assert.Contains("発注データ", fncErrLines().Last())
    End Sub

    <Fact>
    Public Sub PurchaseMate1()
        subLoad(L("21", 1, "123", 4901234567894, 5, "000500"), L("21", 1, "123", 4900000000035, 1, "000500"),
                L("21", 1, "124", 4901234567894, 2), L("21", 1, "125", 4900000000011, 1, "000500"))
        Assert.Equal({"123 1 500 6 1500 500 1000 50", "124 1 500 2 200 200 0 20", "125 1 500 1 300 300 0 30"},
                     fncTexts("SELECT DENP, KUBN, SIIRE, TKOSU, TDKEI, SZEI_TAISYO_D, HZEI_TAISYO_D, TAXKIN FROM SITZT ORDER BY DENP"))
        Assert.Equal(4, CInt(fncScalar("SELECT COUNT(*) FROM SITZM")))
        '商品マスタに無い部品の行は作らない
        Assert.Equal({"125 4900000000028 2"}, fncTexts("SELECT DENP, JAN, KOSU FROM SITZB"))
    End Sub

    <Fact>
    Public Sub PurchaseMate2FromOpenOrder()
        fncExec("INSERT INTO HACYM (KAISYA, S_DATE, TENPO, KUBN, SIIRE, DENP, GYO, JAN, KOSU, SIKOSU, DKIN, UKIN, HINBAN, MAKER, BUMON, TAXKUBN) " &
                "VALUES (1, 20261210, 1, 1, 500, 900, 1, 4901234567894, 5, 0, 100, 200, 'H-1', 7, 10, 0)")
        gintIniMATE = 2
        subLoad(L("21", 1, "201", 4901234567894, 3, "000500"), L("21", 1, "202", 4901234567894, 2, "000500"),
                L("21", 1, "203", 4901234567894, 1, "000500"), L("21", 1, "204", 4901234567894, 1))
        Assert.Equal({"201 900 3 0 300", "202 900 2 " & Format(Today, "yyyyMMdd") & " 200"}, fncTexts("SELECT DENP, HDENP, HSIKOSU, HSIENDDATE, DKEI FROM SITZM ORDER BY DENP"))
        Assert.Equal(5, CInt(fncScalar("SELECT SIKOSU FROM HACYM")))
        '仕入完了の行と、仕入先が空白（0 扱い）の行
        Assert.Equal(2, fncErrLines().Count(Function(s) s.Contains("発注未登録 又は 仕入完了")))
        Assert.Equal("2", mfrm.lbl内容不正件数.Text)
    End Sub

    <Fact>
    Public Sub ReturnMate1AndMate2()
        subLoad(L("50", 1, "77", 4901234567894, 1, "000500"), L("50", 1, "79", 4900000000011, 1, "000500"))
        gintIniMATE = 2
        subLoad(L("50", 1, "78", 4901234567894, 2, "000500"))
        Assert.Equal({"77 2 100   ", "78 2 200 H-1 石鹸 赤", "79 2 300   "},
                     fncTexts("SELECT T.DENP, T.KUBN, T.TDKEI, M.HINBAN, M.NAME, M.COLONAME FROM SITZT T JOIN SITZM M ON M.DENP = T.DENP ORDER BY T.DENP"))
        '商品マスタに無い部品の行は作らない
        Assert.Equal({"79 4900000000028 2"}, fncTexts("SELECT DENP, JAN, KOSU FROM SITZB"))
    End Sub

    <Fact>
    Public Sub Transfer()
        subLoad(L("40", 1, "00010002", 4901234567894, 4), L("41", 1, "00010001", 4901234567894, 1), L("40", 1, "00010008", 4901234567894, 1))
        Assert.Equal({"1 2 1 4 2"}, fncTexts("SELECT TENPO, ATEN, DENP, KOSU, JAN_IN_FLAG FROM IDOTZM"))
        Dim aryErr() As String = fncErrLines()
        Assert.Contains("移動店舗番号 同一", aryErr(0))
        Assert.Contains("入庫店舗 未登録 0008", aryErr(1))
    End Sub

    <Fact>
    Public Sub PriceChangeMate1AndMate2()
        Dim strLine As String = L("30", 1, "0", 4901234567894, 1)
        subLoad(strLine)
        Assert.Equal({strLine}, File.ReadAllLines(Path.Combine(fncHandyDir(), "HtBaihen.dat")).Select(Function(s) s.TrimStart(ChrW(&HFEFF))).Where(Function(s) s <> ""))
        gintIniMATE = 2
        subLoad(strLine)
        Assert.Contains("売価変更データ", Assert.Single(fncErrLines()))
    End Sub

    <Fact>
    Public Sub BadRowsAreReportedAndFlagged()
        subLoad(L("10", 1, "1", 4901234567894, 3), L("21", 1, "5", 4901234567894, 1, "0000A0"), L("99", 1, "5", 4901234567894, 1),
                L("21", 1, "5", 4900000009999, 1, "000500"), L("21", 1, "5", 4901234567894, 1, "000777"))
        Dim aryErr() As String = fncErrLines()
        Assert.Equal(4, aryErr.Length)
        Assert.Contains("仕入先コードが数値でない 0000A0", aryErr(0))
        Assert.Contains("不正区分 = 99", aryErr(1))
        Assert.Contains("商品未登録", aryErr(2))
        Assert.Contains("仕入先未登録", aryErr(3))
        Assert.Equal("4", mfrm.lbl内容不正件数.Text)
        Assert.Equal(Drawing.Color.Red, mfrm.lblResultMsg.ForeColor)
        '読込済みの HtALL.dat は Data_Bak へ（保存済み C、不正 E）
        Assert.False(File.Exists(Path.Combine(fncHandyDir(), "HtALL.dat")))
        Assert.Equal({"C", "E", "E", "E", "E"}, File.ReadAllLines(Path.Combine(fncHandyDir(), "Data_Bak", "HtALL.dat")).Select(Function(s) s.Substring(0, 1)))
    End Sub

End Class
