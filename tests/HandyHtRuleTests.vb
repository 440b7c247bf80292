Imports MT0103.Tests.HandyHtTests

''' <summary>The rules the HT.dat jobs rest on: field checks, the file format and its conversion, slip breaks, purchase tax classes.</summary>
Public Class HandyHtRuleTests
    Implements IDisposable

    Private ReadOnly mfrm As frmMT0103

    Public Sub New()
        subResetData()
        subResetHandy()
        mfrm = fncNewForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        gintMax棚卸行 = 100
        mfrm.Dispose()
    End Sub

    Private Function fncFields(ByVal strLine As String) As String()
        Dim aryRow(9) As String
        fncCall(mfrm, "subToArrayHtFormat", "A" & strLine, aryRow)
        Return aryRow
    End Function

    Private Function fncWrite(ByVal strName As String, ByVal ParamArray aryLines() As String) As String
        Dim strFile As String = Path.Combine(fncHandyDir(), "10.1.1.191", strName)
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, String.Join(vbCrLf, aryLines) & vbCrLf)
        Return strFile
    End Function

    <Fact>
    Public Sub CheckNumericStopsAtTheFirstBadField()
        Assert.Equal("", fncCheckNumeric(fncFields(L("21", 1, "5", 4901234567894, 1))))
        Assert.Equal("店番コードが数値でない 00x1", fncCheckNumeric(fncFields(L("21", 1, "5", 4901234567894, 1).Remove(2, 4).Insert(2, "00x1").Remove(21, 5).Insert(21, "0000x"))))
        Assert.Equal("日付の値が不正 261332", fncCheckNumeric(fncFields(L("21", 1, "5", 4901234567894, 1).Replace("261215", "261332"))))
        Assert.Equal("数量が数値でない 00 01", fncCheckNumeric(fncFields(L("21", 1, "5", 4901234567894, 1).Remove(30, 5).Insert(30, "00 01"))))
    End Sub

    <Fact>
    Public Sub FileFormatAndConversion()
        Dim strLine As String = L("10", 1, "1", 4901234567894, 3)
        Assert.Equal(1, fncCheckFileFormat(fncWrite("old.dat", strLine, strLine)))
        Assert.Equal(0, fncCheckFileFormat(fncWrite("new.dat", "A" & strLine, "C" & strLine)))
        Assert.Equal(-1, fncCheckFileFormat(fncWrite("bad.dat", strLine, strLine.Substring(1))))

        '元形式 → 新形式：Handy\HtALL.dat に "A" 付き、受信ファイルは Data_Bak へ
        Dim strOld As String = fncWrite("oldHT.dat", strLine, strLine)
        subReMakeToNewFormat(True, strOld)
        Dim strAll As String = Path.Combine(fncHandyDir(), "HtALL.dat")
        Assert.Equal({"A" & strLine, "A" & strLine}, File.ReadAllLines(strAll))
        Assert.True(File.Exists(Path.Combine(fncHandyDir(), "10.1.1.191", "Data_Bak", "oldHT.dat")))

        '読込後：A・B の行だけが元形式で HtALL.dat に残る
        File.WriteAllLines(strAll, {"A" & strLine, "B" & strLine, "C" & strLine, "E" & strLine})
        subReMakeToNewFormat(False, strAll)
        Assert.Equal({strLine, strLine}, File.ReadAllLines(strAll))

        '幅の違う行のファイルは読み込まずに Data_Bak へ
        Dim strBad As String = fncWrite("badHT.dat", strLine, strLine.Substring(1))
        File.Delete(strAll)
        fncCall(mfrm, "Syori_HTdat", strBad)
        Assert.True(File.Exists(Path.Combine(fncHandyDir(), "10.1.1.191", "Data_Bak", "badHT.dat")))
        Assert.Equal(0, CInt(fncScalar("SELECT COUNT(*) FROM TNATZM")))
    End Sub

    <Fact>
    Public Sub SlipBreaks()
        '10 と 11 は同じ棚卸、行数上限（TADENGYO）と区分の変わり目で伝票が切れる
        gintMax棚卸行 = 2
        fncCall(mfrm, "Syori_HTdat", fncWrite("breakHT.dat", L("10", 1, "1", 4901234567894, 1), L("11", 1, "2", 4901234567894, 1),
                L("10", 1, "3", 4901234567894, 1), L("21", 1, "5", 4901234567894, 1, "000500"), L("10", 1, "4", 4901234567894, 1)))
        Assert.Equal({"1 2", "2 1", "3 1"}, fncTexts("SELECT DENP, COUNT(*) FROM TNATZM GROUP BY DENP ORDER BY DENP"))
        Assert.Equal({"5 1"}, fncTexts("SELECT DENP, COUNT(*) FROM SITZM GROUP BY DENP"))
    End Sub

    <Fact>
    Public Sub PurchaseTaxClassBranches()
        fncExec("INSERT INTO SYOHN (KAISYA, TENPO, CD, NM, BUMON, SIIRE, SETKUB, SIRTAX, DKIN) VALUES (1, 1, 4900000000042, '部門なし', 99, 500, 0, 9, 10)")
        fncCall(mfrm, "Syori_HTdat", fncWrite("taxHT.dat", L("21", 1, "1", 4901234567894, 2, "000600"), L("21", 1, "2", 4900000000035, 1, "000500"),
                L("21", 1, "3", 4900000000042, 1, "000500")))
        '総額 1 の仕入先は税区分 1、税区分 9 の商品は部門の区分（2）、部門が無ければ部門未登録
        Assert.Equal({"1 1 200 0 0", "2 2 0 0 1000"}, fncTexts("SELECT DENP, M.TAXKUBN, UZEI_TAISYO_D, SZEI_TAISYO_D, HZEI_TAISYO_D FROM SITZT T " &
                                                              "JOIN SITZM M USING (DENP) ORDER BY DENP"))
        Assert.Contains("部門未登録", File.ReadAllText(Path.Combine(fncHandyDir(), "HtErr.dat")))
    End Sub

End Class
