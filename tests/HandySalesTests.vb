''' <summary>Handheld sales files (*UriSend.dat, *Uri.dat) into sales (URTZ), as the form's Syori_RcvFile hands them to Syori_UriageHT.</summary>
Public Class HandySalesTests
    Implements IDisposable

    Private ReadOnly mfrm As frmMT0103
    Private ReadOnly mstrDir As String = Path.Combine(fncHandyDir(), "10.1.1.191")

    Public Sub New()
        subResetData()
        subResetHandy()
        mfrm = fncNewForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mfrm.Dispose()
    End Sub

    ''' <summary>A 113-byte detail line (60).</summary>
    Private Shared Function M60(ByVal intDenp As Integer, ByVal intGyo As Integer, ByVal lngJAN As Long, ByVal intKosu As Integer, ByVal intTotal As Integer,
                                Optional ByVal strTaxFlag As String = "00") As String
        Return ("60" & "0001" & "005" & intDenp.ToString("0000") & intGyo.ToString("0000") & lngJAN.ToString("0000000000000") & New String("0"c, 13) &
                "001" & "0010" & intKosu.ToString("00000") & intTotal.ToString("000000000") & strTaxFlag & "261215" & "00001" & "0" &
                New String("0"c, 9) & "093000" & "000").PadRight(113)
    End Function

    ''' <summary>A 113-byte total line (61, or 71-73 with strKubn).</summary>
    Private Shared Function T61(ByVal intDenp As Integer, ByVal intUriage As Integer, ByVal intBefore As Integer, ByVal intTotal As Integer,
                                ByVal intKaisyu As Integer, ByVal intDiscount As Integer, ByVal strFinal As String, Optional ByVal strKubn As String = "61") As String
        Return (strKubn & "0001" & "005" & intDenp.ToString("0000") & "0001" & intUriage.ToString("000000000") & New String("0"c, 7) &
                intBefore.ToString("000000000") & intTotal.ToString("000000000") & intKaisyu.ToString("000000000") & "261215" & "093000" &
                "00001" & "0" & intDiscount.ToString("000000000") & New String("0"c, 13) & "001" & strFinal).PadRight(113)
    End Function

    Private Sub subLoad(ByVal strName As String, ByVal ParamArray aryLines() As String)
        Directory.CreateDirectory(mstrDir)
        File.WriteAllText(Path.Combine(mstrDir, strName), String.Join(vbCrLf, aryLines) & vbCrLf)
        fncCall(mfrm, "Syori_RcvFile", mstrDir, "*UriSend.dat")
    End Sub

    <Fact>
    Public Sub SalesFileIntoUrtz()
        subLoad("1UriSend.dat", M60(1, 1, 4901234567894, 2, 432), M60(1, 2, 4900000000011, 1, 540), T61(1, 0, 0, 0, 0, 100, "0"),
                T61(1, 972, 972, 872, 300, 0, "1"), "60 short line", T61(2, 0, 10000, 0, 0, 0, "0", "71"))
        Assert.Equal({"1 1 2 388", "1 2 1 484"}, fncTexts("SELECT DENP, GYO, KOSU, URKES FROM URTZM ORDER BY GYO"))
        Assert.Equal({"2 4900000000028 2"}, fncTexts("SELECT LINE, JAN, KOSU FROM URTZB"))
        '最終合計、返金（回収 300）、集計、71 の準備金
        Assert.Equal({"1 0 0 872", "1 1 1 -300", "1 2 0 1", "2 1 25 10000"}, fncTexts("SELECT DENP, GYO, DKUBN, DATA1 FROM URTZT ORDER BY DENP, GYO"))
        Assert.True(File.Exists(Path.Combine(mstrDir, "Data_Bak", "1UriSend.dat")))
        Assert.Contains("桁数=13", File.ReadAllText(Path.Combine(fncHandyDir(), "Handy.Log")))
        Assert.Equal({"2", "5", "10.1.1.191\1UriSend.dat", "○売上 書込成功。"}, {mfrm.lblDenp.Text, mfrm.lblRegNo.Text, mfrm.lblUriFile.Text, mfrm.lblUriResult.Text})
    End Sub

    <Fact>
    Public Sub SameSlipAgainIsRefused()
        Dim aryLines() As String = {M60(7, 1, 4901234567894, 1, 216), T61(7, 216, 216, 216, 0, 0, "1")}
        subLoad("1UriSend.dat", aryLines)
        subLoad("2UriSend.dat", aryLines)
        Assert.Equal(1, CInt(fncScalar("SELECT COUNT(*) FROM URTZM")))
        Assert.Contains("●売上 既に存在。    伝票番号=7", File.ReadAllText(Path.Combine(fncHandyDir(), "Handy.Log")))
        Assert.Equal("●売上 既に存在。", mfrm.lblUriResult.Text)
    End Sub

    <Fact>
    Public Sub SlipWithoutTotalLineDoesNotStopTheFile()
        subLoad("1UriSend.dat", M60(1, 1, 4901234567894, 1, 216), M60(2, 1, 4901234567894, 1, 216), T61(2, 216, 216, 216, 0, 0, "1"))
        Assert.Contains("合計行なしで異なる伝票番号の明細行となる", File.ReadAllText(Path.Combine(fncHandyDir(), "Handy.Log")))
        Assert.Equal({"2"}, fncTexts("SELECT DISTINCT DENP FROM URTZT"))
        Assert.Equal("○売上 書込成功。", mfrm.lblUriResult.Text)
    End Sub

    <Fact>
    Public Sub DiscountSharesAddUpToTheDiscount()
        subLoad("1UriSend.dat", M60(1, 1, 4901234567894, 1, 100), M60(1, 2, 4901234567894, 1, 100), M60(1, 3, 4901234567894, 1, 100),
                T61(1, 0, 0, 0, 0, 100, "0"), T61(1, 300, 300, 200, 0, 0, "1"))
        Assert.Equal({"1 33 67 6", "2 33 67 6", "3 34 66 6"}, fncTexts("SELECT GYO, SKEIANBN, URKES, NKUBN FROM URTZM ORDER BY GYO"))
    End Sub

    <Fact>
    Public Sub SummaryRecordTaxableSplit()
        Dim aryFields(32) As String
        '合計前 1000、小計値引 100、課税売上 600：課税分 60 を引いて 540、残り 360
        mod売上HT.subSetFieldGoukei_0(T61(1, 600, 1000, 900, 0, 0, "1"), aryFields, New List(Of clsURTZ.ClsURTZ.Data_M), 100, "1")
        Assert.Equal({"900", "1", "-100", "540", "360"}, {aryFields(16), aryFields(18), aryFields(19), aryFields(21), aryFields(22)})
    End Sub

    <Fact>
    Public Sub TaxExcludedDetailAmountsForTaxFlag1()
        subStart()
        Dim aryFields(32) As String
        mod売上HT.fncSetFieldMeisai(M60(1, 1, 4901234567894, 2, 432, "01"), aryFields)
        '税率 10%：432 の税抜 393（四捨五入）、単価 196、税込の 22・24 はそのまま
        Assert.Equal({"1", "196", "216", "393", "432"}, {aryFields(15), aryFields(21), aryFields(22), aryFields(23), aryFields(24)})
    End Sub

End Class
