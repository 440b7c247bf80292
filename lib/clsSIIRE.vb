'============================================================================
'	Class		: mclsSIIRE
'	Content		: 仕入先マスタ（SIIRE）
'============================================================================
Namespace clsSIIRE
    ''' <summary>
    ''' Reads one supplier row. The caller fills mintKAISYA and mintCD of mudtSIIRE(0), calls
    ''' fnc仕入先_get, and reads the rest of that element.
    ''' </summary>
    Public Class mclsSIIRE

        Public Structure Data
            Dim mintNCYCLE1 As Integer
            Dim mintNCYCLE2 As Integer
            Dim mintNCYCLE3 As Integer
            Dim mintNCYCLE4 As Integer
            Dim mintNCYCLE5 As Integer
            Dim mintNCYCLE6 As Integer
            Dim mintNCYCLE7 As Integer
            Dim mintKAISYA As Integer
            Dim mintCD As Integer
            Dim mintSOUGAKU As Integer
            Dim mintHAHOU As Integer
            Dim mintTAXCOMP As Integer
            Dim mintHAKUBN As Integer
            Dim mstrNM As String
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Single-slot array: element 0 is both the key input and the result.
        ''' </summary>
        Public mudtSIIRE() As Data = New Data(0) {}

        '仕入先読込：mudtSIIRE(0) の会社・コードで１件
        Public Function fnc仕入先_get() As Boolean
            Const strSQL As String = "SELECT * FROM SIIRE WHERE KAISYA = :KAISYA AND CD = :CD"
            Try
                With mudtSIIRE(0)
                    ' The key is read from the element before the query, and the same element is
                    ' then overwritten with the row.
                    Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", .mintKAISYA, "CD", .mintCD)
                    ' On a miss the method returns False and the element keeps the caller's key
                    ' and any older values.
                    If dtb.Rows.Count = 0 Then Return False
                    subRowToData(dtb.Rows(0), mudtSIIRE(0))
                End With
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsSIIRE", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
