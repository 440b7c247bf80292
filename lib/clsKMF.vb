'============================================================================
'	Class		: mclsKMF
'	Content		: 顧客マスタ（KMF）　カードコードから顧客
'============================================================================
Namespace clsKMF
    ''' <summary>
    ''' Looks up a customer by card code. The caller sets mintKaisya, calls fncGetByCCD, and reads
    ''' the customer code from mudtKMF(0).mlngCD.
    ''' </summary>
    Public Class mclsKMF

        Public Structure Data
            Dim mlngCD As Long
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtKMF() As Data = New Data(0) {}

        Public mintKaisya As Integer

        'カードコードで顧客を探す
        Public Function fncGetByCCD(ByVal lngCCD As Long) As Boolean
            ' Only CD is selected, which matches the single field of Data.
            Const strSQL As String = "SELECT CD FROM KMF WHERE KAISYA = :KAISYA AND CCD = :CCD"
            Try
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKaisya, "CCD", lngCCD)
                ' On a miss, mudtKMF(0) keeps the previous customer's code, so callers must test
                ' the result before reading it.
                If dtb.Rows.Count = 0 Then Return False
                ' If several customers share the card code, only the first row returned is taken.
                subRowToData(dtb.Rows(0), mudtKMF(0))
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsKMF", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
