'============================================================================
'	Class		: mclsBUMON
'	Content		: 部門マスタ（BUMON）
'============================================================================
Namespace clsBUMON
    ''' <summary>
    ''' Reads one department row by company and code. Callers put KAISYA and CD into mudtBUMON(0),
    ''' call fnc部門_get, and then read the other fields back from that same element.
    ''' </summary>
    Public Class mclsBUMON

        Public Structure Data
            Dim mintKAISYA As Integer
            Dim mintCD As Integer
            Dim mintURITAX As Integer
            Dim mintIKUBN As Integer
            Dim mintSIZEKUBN As Integer
            Dim mintSIRTAX As Integer
            Dim mintTAXNO As Integer
            Dim mintGRUP As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Only element 0 is used: it carries the lookup key in and the loaded row out.
        ''' </summary>
        Public mudtBUMON() As Data = New Data(0) {}

        '部門読込：mudtBUMON(0) の会社・コードで１件
        Public Function fnc部門_get() As Boolean
            Const strSQL As String = "SELECT * FROM BUMON WHERE KAISYA = :KAISYA AND CD = :CD"
            Try
                With mudtBUMON(0)
                    ' Parameters go in as name/value pairs that match the :KAISYA and :CD
                    ' placeholders in strSQL.
                    Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", .mintKAISYA, "CD", .mintCD)
                    ' On no match the element is left as it was, holding the caller's key and any
                    ' earlier values, because nothing is cleared first.
                    If dtb.Rows.Count = 0 Then Return False
                    subRowToData(dtb.Rows(0), mudtBUMON(0))
                End With
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsBUMON", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
