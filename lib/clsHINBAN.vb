'============================================================================
'	Class		: mclsHINBAN
'	Content		: 品番マスタ（HINBAN）
'============================================================================
Namespace clsHINBAN
    ''' <summary>
    ''' Checks that a product number exists. The caller sets mintKAISYA, mintMAKER and mstrHINBAN,
    ''' then reads the name from mstrHINBAN_NM.
    ''' </summary>
    Public Class mclsHINBAN

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB

        Public mintKAISYA As Integer
        Public mintMAKER As Integer
        Public mstrHINBAN As String = ""
        Public mstrHINBAN_NM As String = ""

        '品番存在チェック：名称を mstrHINBAN_NM に
        Public Function Fnc品番_Check() As Boolean
            Const strSQL As String = "SELECT NM FROM HINBAN WHERE KAISYA = :KAISYA AND MAKER = :MAKER AND HINBAN = :HINBAN"
            ' The name is cleared first, so a miss or an error leaves an empty name rather than
            ' the previous one.
            mstrHINBAN_NM = ""
            Try
                ' A Nothing mstrHINBAN is sent as "", so the parameter always holds a string.
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKAISYA, "MAKER", mintMAKER, "HINBAN", If(mstrHINBAN, ""))
                If dtb.Rows.Count = 0 Then Return False
                ' DBNull.ToString gives "", so a null NM still returns True with an empty name.
                mstrHINBAN_NM = dtb.Rows(0)("NM").ToString
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsHINBAN", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
