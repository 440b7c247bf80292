'============================================================================
'	Class		: mclsSNAME
'	Content		: その他名称マスタ（SNAME）　MAIN / SUB コード
'============================================================================
Namespace clsSNAME
    ''' <summary>
    ''' Looks up names in the miscellaneous name master, keyed by company, MAIN and SUB.
    ''' fncSname_Check returns one name, and fncMainDBTable fills a CD/NM list for one MAIN.
    ''' </summary>
    Public Class mclsSNAME

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB

        Public mintKaisya As Integer
        Public mintMain As Integer
        Public mlngSub As Long
        Public mstrSname_Name As String = ""

        ''' <summary>
        ''' Resets the key and the result but not mintKaisya, so the company carries across lookups.
        ''' </summary>
        Public Sub subその他名_Clear_All()
            mintMain = 0
            mlngSub = 0
            mstrSname_Name = ""
        End Sub

        '名称存在チェック：名称を mstrSname_Name に
        Public Function fncSname_Check() As Boolean
            Const strSQL As String = "SELECT NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB"
            ' Cleared before the query, so a miss or an error leaves "".
            mstrSname_Name = ""
            Try
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKaisya, "MAIN", mintMain, "SUB", mlngSub)
                If dtb.Rows.Count = 0 Then Return False
                ' DBNull.ToString gives "", so a null NM still counts as found.
                mstrSname_Name = dtb.Rows(0)("NM").ToString
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsSNAME", strSQL, ex)
                Return False
            End Try
        End Function

        'MAIN の名称を dtb（CD, NM）に読み直す。SUB が lngSubCD 以上のもの（lngAddCD は使わない）
        Public Function fncMainDBTable(ByVal dtb As DataTable, ByVal intMain As Integer, ByVal lngSubCD As Long, ByVal lngAddCD As Long) As Boolean
            ' SUB is aliased to CD so the rows line up with the caller's CD and NM columns. For
            ' example, lngSubCD 1 leaves out SUB 0, while 0 returns every non-negative SUB.
            Const strSQL As String = "SELECT SUB CD, NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB >= :SUBCD ORDER BY SUB"
            Try
                Dim dtbNew As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKaisya, "MAIN", intMain, "SUBCD", lngSubCD)
                ' Rows are cleared only after the query succeeds, so a query error leaves the
                ' caller's table untouched.
                dtb.Rows.Clear()
                For Each dr As DataRow In dtbNew.Rows
                    ' Rows.Add fills columns by position, so dtb must already have two columns in
                    ' CD, NM order. CInt throws for a SUB beyond Integer range, which lands in the
                    ' Catch with dtb already cleared.
                    dtb.Rows.Add(CInt(dr("CD")), dr("NM").ToString)
                Next
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsSNAME", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
