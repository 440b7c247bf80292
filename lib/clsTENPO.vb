'============================================================================
'	Class		: mclsTENPO
'	Content		: 店舗マスタ（TENPO）
'============================================================================
Namespace clsTENPO
    Public Class mclsTENPO

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKAISYA As Integer

        '会社の店舗を dtb（CD, NM）に読み直す
        Public Function fncSQL_DataTable_Index_Get(ByVal dtb As DataTable) As Boolean
            Const strSQL As String = "SELECT CD, NM FROM TENPO WHERE KAISYA = :KAISYA ORDER BY CD"
            Try
                Dim dtbNew As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKAISYA)
                ' Old rows are cleared only after the query succeeds, so a failed query leaves dtb
                ' as it was; a null NM becomes an empty string.
                dtb.Rows.Clear()
                For Each dr As DataRow In dtbNew.Rows
                    dtb.Rows.Add(CInt(dr("CD")), dr("NM").ToString)
                Next
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsTENPO", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
