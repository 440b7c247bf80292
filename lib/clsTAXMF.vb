'============================================================================
'	Class		: mclsTAXMF
'	Content		: 税率マスタ（TAXMF）　RITU2 は ZDATE から
'============================================================================
Namespace clsTAXMF
    Public Class mclsTAXMF

        Public Structure Data
            ''' <summary>
            ''' Only ZDATE is copied into this structure; the two rates go to mdecRITU1 and
            ''' mdecRITU2 instead.
            ''' </summary>
            Dim mintZDATE As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtTAXMF() As Data = New Data(0) {}

        ''' <summary>
        ''' mintKAISYA and mintCD are the lookup key and must be set before fncTAXMF_Check.
        ''' </summary>
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mdecRITU1 As Decimal
        Public mdecRITU2 As Decimal

        '税率読込：会社・税コードで１件
        Public Function fncTAXMF_Check() As Boolean
            Const strSQL As String = "SELECT * FROM TAXMF WHERE KAISYA = :KAISYA AND CD = :CD"
            Try
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKAISYA, "CD", mintCD)
                If dtb.Rows.Count = 0 Then Return False
                ' A null rate makes CDec throw, which ends in the Catch with False; if only RITU2
                ' is null, mdecRITU1 already holds the new rate.
                mdecRITU1 = CDec(dtb.Rows(0)("RITU1"))
                mdecRITU2 = CDec(dtb.Rows(0)("RITU2"))
                subRowToData(dtb.Rows(0), mudtTAXMF(0))
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsTAXMF", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
