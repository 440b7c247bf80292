'============================================================================
'	Class		: mclsSETMF
'	Content		: セットマスタ（SETMF）　セット商品の構成品
'============================================================================
Namespace clsSETMF
    ''' <summary>
    ''' Loads the components of a set product. The caller sets mintKaisya, mintTenpo and mlngCd,
    ''' calls fncGetAll, and walks mudtSETMF(1) through mudtSETMF(count).
    ''' </summary>
    Public Class mclsSETMF

        Public Structure Data
            Dim mlngJAN As Long
            Dim mintGYO As Integer
            Dim mdecKOSU As Decimal
            Dim mdecDKIN As Decimal
            Dim mdecDKINS As Decimal
            Dim mdecUKIN As Decimal
            Dim mdecUKINS As Decimal
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSETMF() As Data = New Data(0) {}     '1 から件数まで（0 は未使用）

        Public mintKaisya As Integer
        Public mintTenpo As Integer
        Public mlngCd As Long

        '構成品の全件読込。戻値は件数、エラーは -1
        Public Function fncGetAll() As Integer
            ' ORDER BY GYO keeps components in line order, so index 1 holds the lowest GYO.
            Const strSQL As String = "SELECT * FROM SETMF WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD ORDER BY GYO"
            Try
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKaisya, "TENPO", mintTenpo, "CD", mlngCd)
                ' ReDim(Count) makes indexes 0..Count. With no rows only slot 0 remains and 0 is
                ' returned, which callers must tell apart from -1 for an error.
                ReDim mudtSETMF(dtb.Rows.Count)
                For i As Integer = 1 To dtb.Rows.Count
                    subRowToData(dtb.Rows(i - 1), mudtSETMF(i))
                Next
                Return dtb.Rows.Count
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsSETMF", strSQL, ex)
                ' On an error mudtSETMF keeps the previous result, so callers must test for -1
                ' before reading it.
                Return -1
            End Try
        End Function

    End Class
End Namespace
