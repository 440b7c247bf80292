'============================================================================
'	Class		: mclsSYOHN
'	Content		: 商品マスタ（SYOHN）
'============================================================================
Namespace clsSYOHN
    ''' <summary>
    ''' Reads the product master in two ways. fnc商品_get loads a full row into mudtSYOHN(0), keyed by
    ''' that element's own KAISYA, TENPO and CD. fncSyohn_Check uses the separate fields mintKaisya,
    ''' mintTenpo and mlngCd and returns only the name.
    ''' </summary>
    Public Class mclsSYOHN

        Public Structure Data
            Dim mintSETKUB As Integer
            Dim mintSIIRE As Integer
            Dim mintMAKER As Integer
            Dim mintBUMON As Integer
            Dim mlngCD As Long
            Dim mintITAK As Integer
            Dim mintSIRTAX As Integer
            Dim mdecDKIN As Decimal
            Dim mdecDKINS As Decimal
            Dim mdecUKIN As Decimal
            Dim mdecUKINS As Decimal
            Dim mstrHINBAN As String
            Dim mintCOLONO As Integer
            Dim mintSIZENO As Integer
            Dim mintKISETU As Integer
            Dim mintKIKAKCD1 As Integer
            Dim mintKIKAKCD2 As Integer
            Dim mintKIKAKCD3 As Integer
            Dim mintKIKAKCD4 As Integer
            Dim mintKIKAKCD5 As Integer
            Dim mintKIKAKCD6 As Integer
            Dim mintHINKUBN1 As Integer
            Dim mintHINKUBN2 As Integer
            Dim mintGENKA As Integer
            Dim mintPRES As Integer
            Dim mstrNM As String
            Dim mintKAISYA As Integer
            Dim mintTENPO As Integer
            Dim mintSSDATE As Integer
            Dim mintESDATE As Integer
            Dim mintURITAX As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Only element 0 is used: it is the key input and the row output of fnc商品_get.
        ''' </summary>
        Public mudtSYOHN() As Data = New Data(0) {}

        'fncSyohn_Check 用のキーと結果
        Public mintKaisya As Integer
        Public mintTenpo As Integer
        Public mlngCd As Long
        Public mstrSyohn_Name As String = ""

        Public Sub sub商品_Clear_All()
            ' ReDim without Preserve replaces the array with one default element, which zeroes the
            ' key fields too. They must be set again before the next fnc商品_get.
            ReDim mudtSYOHN(0)
        End Sub

        '商品読込：mudtSYOHN(0) の会社・店舗・コードで１件
        Public Function fnc商品_get() As Boolean
            Const strSQL As String = "SELECT * FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD"
            Try
                With mudtSYOHN(0)
                    ' The key is taken from the element itself, so the mintKaisya, mintTenpo and
                    ' mlngCd fields have no effect on this query.
                    Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", .mintKAISYA, "TENPO", .mintTENPO, "CD", .mlngCD)
                    ' On a miss the element is left as it was, so the caller's key and any older
                    ' field values remain.
                    If dtb.Rows.Count = 0 Then Return False
                    ' The element is overwritten with the row, including its key columns, which
                    ' match the key just used.
                    subRowToData(dtb.Rows(0), mudtSYOHN(0))
                End With
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsSYOHN", strSQL, ex)
                Return False
            End Try
        End Function

        '商品存在チェック：名称を mstrSyohn_Name に
        Public Function fncSyohn_Check() As Boolean
            Const strSQL As String = "SELECT NM FROM SYOHN WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD"
            ' Cleared before the query, so a miss or an error leaves an empty name.
            mstrSyohn_Name = ""
            Try
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKaisya, "TENPO", mintTenpo, "CD", mlngCd)
                If dtb.Rows.Count = 0 Then Return False
                ' DBNull.ToString gives "", so a product with a null NM still returns True.
                mstrSyohn_Name = dtb.Rows(0)("NM").ToString
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsSYOHN", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
