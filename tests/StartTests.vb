''' <summary>Job "start": the shipped settings and the system master, read as the program starts.</summary>
Public Class StartTests

    <Fact>
    Public Sub StartWithShippedSettings()
        gobjCommDB = New clsCommDB.mclsCommDB
        Assert.True(fncStartMain())
        Assert.Equal(1, gintIni会社)
        Assert.Equal(1, gintIni端末)
        Assert.Equal(1, gintIniMATE)
        fncExec("UPDATE SYSTM SET HASU = 2, SIDENGYO = 30, IDDENGYO = 40, TADENGYO = 0, S_TIME = 2359 WHERE KAISYA = 1")
        Try
            gintMax棚卸行 = 100
            Assert.Equal("", fncInitDBAgain())
            Assert.Equal(2, gint端数処理)
            Assert.Equal(30, gintMax仕入行)
            Assert.Equal(40, gintMax移動行)
            Assert.Equal(100, gintMax棚卸行)
            Dim lngToday As Long = CLng(Format(Today, "yyyyMMdd")) * 10000 + 2359
            Assert.True(glngQuitDateTime = lngToday OrElse glngQuitDateTime = CLng(Format(Today.AddDays(1), "yyyyMMdd")) * 10000 + 2359)
        Finally
            fncExec("UPDATE SYSTM SET HASU = 1, SIDENGYO = 100, IDDENGYO = 100, TADENGYO = 100, S_TIME = 530 WHERE KAISYA = 1")
            fncInitDBAgain()
        End Try
    End Sub

    <Fact>
    Public Sub MissingSystemMasterStopsTheStart()
        subStart()
        fncExec("UPDATE SYSTM SET KAISYA = 99 WHERE KAISYA = 1")
        Try
            Assert.Equal("システムマスター情報の取得に失敗しました。強制終了します。", fncInitDBAgain())
        Finally
            fncExec("UPDATE SYSTM SET KAISYA = 1 WHERE KAISYA = 99")
        End Try
    End Sub

End Class
