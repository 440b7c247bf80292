'============================================================================
'	Class		: ClsHACY
'	Content		: 発注データ（HACYM）　仕入が済んでいない発注行の検索
'============================================================================
Namespace clsHACY
    ''' <summary>
    ''' Finds open order lines for one JAN. The caller sets mintKaisya and the TENPO, KUBN and SIIRE
    ''' fields of mudtKey, then calls FncFindJAN. Results are read from mudtM(1..mintM_Raed_Max),
    ''' and the slip of the first match is written back into mudtKey.
    ''' </summary>
    Public Class ClsHACY

        Public Structure Data_Key
            Dim intS_DATE As Integer
            Dim intTENPO As Integer
            Dim intKUBN As Integer
            Dim intSIIRE As Integer
            Dim intDENP As Integer
        End Structure

        Public Structure Data_M
            Dim intMAKER As Integer
            Dim intBUMON As Integer
            Dim lngJAN As Long
            Dim intTOKUBAI As Integer
            Dim intHAHOU As Integer
            Dim intITAK As Integer
            Dim intTAXKUBN As Integer
            Dim decDKIN As Decimal
            Dim decDKINS As Decimal
            Dim decUKIN As Decimal
            Dim decUKINS As Decimal
            Dim intGYO As Integer
            Dim strHINBAN As String
            Dim intCOLONO As Integer
            Dim intSIZENO As Integer
            Dim intKISETU As Integer
            Dim intGENKA As Integer
            Dim intPRES As Integer
            Dim decKOSU As Decimal
            Dim decSIKOSU As Decimal
            Dim intNDATE1 As Integer
            Dim intKIKAKCD1 As Integer
            Dim intKIKAKCD2 As Integer
            Dim intKIKAKCD3 As Integer
            Dim intKIKAKCD4 As Integer
            Dim intKIKAKCD5 As Integer
            Dim intKIKAKCD6 As Integer
            Dim intHINKUBN1 As Integer
            Dim intHINKUBN2 As Integer
            Dim intMGYO As Integer
            Dim intNDATE As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB

        Public mintKaisya As Integer
        ''' <summary>
        ''' Input for TENPO, KUBN and SIIRE; output for S_DATE and DENP after a successful
        ''' FncFindJAN.
        ''' </summary>
        Public mudtKey As Data_Key
        Public mudtM() As Data_M = New Data_M(0) {}     '1 から mintM_Raed_Max まで
        ''' <summary>
        ''' Reset to 0 on every call, so an empty or failed search never reports the previous count.
        ''' </summary>
        Public mintM_Raed_Max As Integer

        '店舗・区分・仕入先の発注から、JAN の未完了行（発注数 > 仕入数）を読む
        Public Function FncFindJAN(ByVal lngJAN As Long) As Boolean
            ' NVL counts a null SIKOSU as 0. A line with KOSU 10 and nothing received is open; one
            ' with KOSU 10 and SIKOSU 10 drops out. Ordering by S_DATE, DENP, GYO puts the oldest
            ' open line at index 1.
            Const strSQL As String = "SELECT * FROM HACYM WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND KUBN = :KUBN AND SIIRE = :SIIRE " &
                                     "AND JAN = :JAN AND NVL(SIKOSU,0) < KOSU ORDER BY S_DATE, DENP, GYO"
            ' The count is cleared before the query. If the query throws, the count reads 0 even
            ' though mudtM still holds the previous rows.
            mintM_Raed_Max = 0
            Try
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mintKaisya, "TENPO", mudtKey.intTENPO, "KUBN", mudtKey.intKUBN,
                                                 "SIIRE", mudtKey.intSIIRE, "JAN", lngJAN)
                ' ReDim to Count gives indexes 0..Count. Slot 0 stays at default values and the
                ' rows land at 1..Count.
                ReDim mudtM(dtb.Rows.Count)
                For i As Integer = 1 To dtb.Rows.Count
                    subRowToData(dtb.Rows(i - 1), mudtM(i))
                Next
                mintM_Raed_Max = dtb.Rows.Count
                ' With no rows, mudtM is a single empty slot and mudtKey is left unchanged.
                If mintM_Raed_Max = 0 Then Return False
                ' The key takes S_DATE and DENP from the first, oldest row only. Later rows in
                ' mudtM may belong to other slips.
                mudtKey.intS_DATE = CInt(dtb.Rows(0)("S_DATE"))
                mudtKey.intDENP = CInt(dtb.Rows(0)("DENP"))
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsHACY", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
