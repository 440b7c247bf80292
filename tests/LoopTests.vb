''' <summary>The loop's passes over the IP folders, and the close path, through the form's own procedures.</summary>
Public Class LoopTests
    Implements IDisposable

    Private ReadOnly mfrm As frmMT0103

    Public Sub New()
        subResetData()
        subResetHandy()
        mfrm = fncNewForm()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mfrm.Dispose()
    End Sub

    Private Sub subWrite(ByVal strDir As String, ByVal strName As String, ByVal intKosu As Integer)
        Directory.CreateDirectory(Path.Combine(fncHandyDir(), strDir))
        File.WriteAllText(Path.Combine(fncHandyDir(), strDir, strName), HandyHtTests.L("10", 1, "1", 4901234567894, intKosu) & vbCrLf)
    End Sub

    <Fact>
    Public Sub EachPassTakesTheNextIpFolder()
        subWrite("10.1.1.1", "aHT.dat", 1)
        subWrite("10.1.1.1", "bHT.dat", 1)
        subWrite("10.1.1.2", "cHT.dat", 2)
        subWrite("10.1.1.2", "dHT.dat", 2)
        subWrite("notip", "eHT.dat", 3)
        Dim lstPass As New List(Of String)
        For i As Integer = 1 To 4
            fncCall(mfrm, "subSyori_Handy", False)
            lstPass.Add(String.Join(",", fncTexts("SELECT KOSU FROM TNATZM ORDER BY KOSU")))
        Next
        '1 パス 1 ファイル、フォルダを順に回り、最後の次は最初へ。IP 形式でないフォルダは読まない
        Dim strFirst As String = lstPass(0)
        Assert.Contains(strFirst, {"1", "2"})
        Assert.Equal({"1,2", If(strFirst = "1", "1,1,2", "1,2,2"), "1,1,2,2"}, lstPass.Skip(1))
        Assert.True(File.Exists(Path.Combine(fncHandyDir(), "notip", "eHT.dat")))
    End Sub

    <Fact>
    Public Sub ClosePath()
        Dim strLog As String = Path.Combine(fncHandyDir(), "Handy.Log")
        File.WriteAllText(strLog, New String("x"c, 720 * 1024))
        Dim strBak As String = Path.Combine(fncHandyDir(), "10.1.1.1", "Data_Bak")
        Directory.CreateDirectory(strBak)
        File.WriteAllText(Path.Combine(strBak, "old.dat"), "old")
        File.SetLastWriteTime(Path.Combine(strBak, "old.dat"), Now.AddMonths(-3))
        File.SetCreationTime(Path.Combine(strBak, "old.dat"), Now.AddMonths(-3))
        File.WriteAllText(Path.Combine(strBak, "new.dat"), "new")
        Dim cnn As System.Data.OracleClient.OracleConnection = gobjCommDB.mcnnMate

        '走査中（mblnLoop）は閉じられない
        GetType(frmMT0103).GetField("mblnLoop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(mfrm, True)
        Dim e As New FormClosingEventArgs(CloseReason.UserClosing, False)
        fncCall(mfrm, "frmMT0103_FormClosing", mfrm, e)
        Assert.True(e.Cancel)

        fncCall(mfrm, "MT0103_FormClosed", mfrm, New FormClosedEventArgs(CloseReason.UserClosing))
        Assert.Equal(720 * 1024, New FileInfo(Path.Combine(fncHandyDir(), "Data_Bak", "Handy.Log")).Length)
        Assert.Contains("AppQuit", File.ReadAllText(strLog))
        Assert.False(File.Exists(Path.Combine(strBak, "old.dat")))
        Assert.True(File.Exists(Path.Combine(strBak, "new.dat")))
        Assert.Equal(ConnectionState.Closed, cnn.State)
        Assert.Null(gobjCommDB)
    End Sub

    <Fact>
    Public Sub ClosePathBeforeTheDatabaseIsOpened()
        '設定エラーで Load から閉じる時：共通クラスは開かれていない
        gobjCommDB = New clsCommDB.mclsCommDB
        Assert.True(fncStartMain())
        fncCall(mfrm, "MT0103_FormClosed", mfrm, New FormClosedEventArgs(CloseReason.UserClosing))
        Assert.Contains("AppQuit", File.ReadAllText(Path.Combine(fncHandyDir(), "Handy.Log")))
        Assert.Null(gobjCommDB)
    End Sub

End Class
