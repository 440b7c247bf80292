'============================================================================
'	Class		: mclsREGMF
'	Content		: レジステーションマスタ（REGMF）　呼び出し側のSQLを実行
'============================================================================
Namespace clsREGMF
    ''' <summary>
    ''' Runs SELECT text supplied by the caller and keeps the result in mDBTable.
    ''' </summary>
    Public Class mclsREGMF

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mDBTable As New DataTable

        '呼び出し側のSQLの結果を mDBTable に
        Public Function fncSQL_DataTable_EXEC(ByVal strSQL As String) As Boolean
            Try
                ' No parameters are bound, so every value must already be inside strSQL. On an
                ' error, mDBTable keeps the last successful result.
                mDBTable = fncSelect(mcnnMate, strSQL)
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsREGMF", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
