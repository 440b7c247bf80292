Imports System.Data.OracleClient
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The program's own start (fncStartMain, fncInitDB) against the MariaDB from stubs/, and SQL for the tests.</summary>
Friend Module TestDb

    Friend ReadOnly strAppDir As String = System.Windows.Forms.Application.StartupPath

    Friend Sub subStart()
        If gobjCommDB Is Nothing OrElse gobjCommDB.mcnnMate.State <> ConnectionState.Open Then
            gobjCommDB = New clsCommDB.mclsCommDB
            Assert.True(fncStartMain())
            Assert.Equal("", fncInitDB())
        End If
    End Sub

    ''' <summary>fncInitDB on the open connection again: closed first, as the program opens it only once.</summary>
    Friend Function fncInitDBAgain() As String
        gobjCommDB.mcnnMate.Close()
        Return fncInitDB()
    End Function

    Friend Function fncExec(ByVal strSQL As String) As Integer
        subStart()
        Using cmd As New OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Friend Function fncScalar(ByVal strSQL As String) As Object
        subStart()
        Using cmd As New OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Friend Function fncRows(ByVal strSQL As String) As DataTable
        subStart()
        Dim dtb As New DataTable
        Using cmd As New OracleCommand(strSQL, gobjCommDB.mcnnMate), adp As New OracleDataAdapter(cmd)
            adp.Fill(dtb)
        End Using
        Return dtb
    End Function

    ''' <summary>Each row as its values joined by spaces (numbers without trailing zeros, text trimmed).</summary>
    Friend Function fncTexts(ByVal strSQL As String) As String()
        Dim lst As New List(Of String)
        For Each dr As DataRow In fncRows(strSQL).Rows
            lst.Add(String.Join(" ", Array.ConvertAll(dr.ItemArray, Function(o) If(TypeOf o Is Decimal, CDec(o).ToString("0.###"), o.ToString.Trim))))
        Next
        Return lst.ToArray()
    End Function

    ''' <summary>Empties every table but the system master, then adds the shops, products and the like the jobs look up.</summary>
    Friend Sub subResetData()
        For Each strTable In {"TENPO", "SNAME", "REGMF", "BUMON", "SYOHN", "SIIRE", "SETMF", "SYOHN_H", "TAXMF", "HINBAN", "KMF",
                              "TNATZM", "TNATZB", "IDOTZM", "IDOTZB", "SITZT", "SITZM", "SITZB", "HACFL", "HACYM", "URTZM", "URTZB", "URTZT"}
            fncExec("DELETE FROM " & strTable)
        Next
        fncExec("INSERT INTO TENPO (KAISYA, CD, NM) VALUES (1, 1, '本店'), (1, 2, '二号店')")
        fncExec("INSERT INTO TAXMF (KAISYA, CD, RITU1, RITU2, ZDATE) VALUES (1, 1, 8, 10, 20191001)")
        fncExec("INSERT INTO BUMON (KAISYA, CD, TAXNO, GRUP, URITAX, SIRTAX, SIZEKUBN, IKUBN) VALUES (1, 10, 1, 3, 0, 0, 0, 0), (1, 20, 1, 4, 0, 2, 0, 0)")
        fncExec("INSERT INTO SIIRE (KAISYA, CD, NM, HAHOU, HAKUBN, SOUGAKU, TAXCOMP, NCYCLE1, NCYCLE2, NCYCLE3, NCYCLE4, NCYCLE5, NCYCLE6, NCYCLE7) " &
                "VALUES (1, 500, '問屋', 1, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0), (1, 600, '外税問屋', 1, 0, 1, 1, 0, 1, 0, 0, 0, 0, 0)")
        fncExec("INSERT INTO SYOHN (KAISYA, TENPO, CD, NM, BUMON, SIIRE, SETKUB, SIRTAX, URITAX, DKIN, DKINS, UKIN, UKINS, HINBAN, COLONO, SIZENO, MAKER) VALUES " &
                "(1, 1, 4901234567894, '石鹸', 10, 500, 0, 0, 0, 100, 108, 200, 216, 'H-1', 3, 2, 7), " &
                "(1, 1, 4900000000011, 'セット', 10, 500, 1, 0, 0, 300, 324, 500, 540, 'S-1', 0, 0, 7), " &
                "(1, 1, 4900000000028, '部品', 10, 500, 0, 0, 0, 150, 162, 250, 270, 'P-1', 0, 0, 7), " &
                "(1, 1, 4900000000035, '経費品', 20, 500, 0, 9, 0, 1000, 1080, 1500, 1620, 'K-1', 0, 0, 7), " &
                "(1, 0, 4909999999991, '共通品', 10, 500, 0, 0, 0, 50, 54, 80, 86, 'C-1', 0, 0, 7)")
        'セットの２番目の部品は商品マスタに無い
        fncExec("INSERT INTO SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, DKINS, UKIN, UKINS) VALUES (1, 1, 4900000000011, 1, 4900000000028, 2, 150, 162, 250, 270), " &
                "(1, 1, 4900000000011, 2, 4900000000097, 1, 10, 11, 20, 22)")
        fncExec("INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 8, 3, '赤')")
    End Sub

    ''' <summary>The program's window (the default instance, which the modules' frmMT0103.lblXxx reach), loaded as MT0103_Load
    ''' does (settings, Handy folder, record width), not shown. Disposing it lets the next test have a new one.</summary>
    Friend Function fncNewForm() As frmMT0103
        subStart()
        Dim frm As frmMT0103 = Global.MT0103.My.MyProject.Forms.frmMT0103
        fncCall(frm, "MT0103_Load", frm, EventArgs.Empty)
        Return frm
    End Function

    ''' <summary>Calls one of the form's own Private procedures.</summary>
    Friend Function fncCall(ByVal frm As frmMT0103, ByVal strName As String, ByVal ParamArray aryArgs() As Object) As Object
        Return GetType(frmMT0103).GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, aryArgs)
    End Function

    Friend Function fncHandyDir() As String
        Return Path.Combine(strAppDir, "Handy")
    End Function

    ''' <summary>Empties the Handy folder (IP folders, work files) and its log.</summary>
    Friend Sub subResetHandy()
        Dim strDir As String = fncHandyDir()
        If Directory.Exists(strDir) Then Directory.Delete(strDir, True)
        Directory.CreateDirectory(Path.Combine(strDir, "Data_Bak"))
    End Sub

End Module
