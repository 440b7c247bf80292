'============================================================================
'	Class		: ClsTNAT
'	Content		: 棚卸データ（TNATZM 明細、TNATZB バラ）　伝票番号は登録時に採番
'============================================================================
Namespace clsTNAT
    Public Class ClsTNAT

        ''' <summary>
        ''' Key values go into every row of both tables; intDENP is overwritten with a newly
        ''' numbered slip at insert time.
        ''' </summary>
        Public Structure Data_Key
            Dim intKAISYA As Integer
            Dim intTENPO As Integer
            Dim intHTNO As Integer
            Dim intDENP As Integer
            Dim intKUBN As Integer
        End Structure

        ''' <summary>
        ''' Every field becomes an INSERT column named without its prefix (intLine to Line, lngTANTO
        ''' to TANTO), so TNATZM and TNATZB must both have all of these columns.
        ''' </summary>
        Public Structure Data_M
            Dim intLine As Integer
            Dim intMKUBN As Integer
            Dim intGYO As Integer
            Dim intBGYO As Integer
            Dim intSDATE As Integer
            Dim intSTIME As Integer
            Dim intTANA As Integer
            Dim lngTANTO As Long
            Dim intSIIRE As Integer
            Dim intMAKER As Integer
            Dim intBUMON As Integer
            Dim lngJAN As Long
            Dim intITAK As Integer
            Dim intTAXKUBN As Integer
            Dim decKOSU As Decimal
            Dim decDKIN As Decimal
            Dim decDKINS As Decimal
            Dim decUKIN As Decimal
            Dim decUKINS As Decimal
            Dim decDKEI As Decimal
            Dim decDKEIS As Decimal
            Dim decUKEI As Decimal
            Dim decUKEIS As Decimal
            Dim intSKUBN As Integer
            Dim intTNAERR As Integer
            Dim strHINBAN As String
            Dim intCOLONO As Integer
            Dim intSIZENO As Integer
            Dim intKISETU As Integer
            Dim intKIKAKCD1 As Integer
            Dim intKIKAKCD2 As Integer
            Dim intKIKAKCD3 As Integer
            Dim intKIKAKCD4 As Integer
            Dim intKIKAKCD5 As Integer
            Dim intKIKAKCD6 As Integer
            Dim intHINKUBN1 As Integer
            Dim intHINKUBN2 As Integer
            Dim intGENKA As Integer
            Dim intPRES As Integer
            Dim intJAN_Flag As Integer
            Dim strNAME As String
            Dim strSIZENAME As String
            Dim strCOLONAME As String
            Dim intSIRTAX As Integer
            Dim intSSDATE As Integer
            Dim intESDATE As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB

        Public mudtKey As Data_Key
        ''' <summary>
        ''' Slot 0 is never written; the insert reads slots 1 to the matching max, which must not
        ''' pass the array's upper bound.
        ''' </summary>
        Public mudtM() As Data_M = New Data_M(0) {}     '1 から mintM_udt_Max まで
        Public mudtMB() As Data_M = New Data_M(0) {}    '1 から mintMB_udt_Max まで
        Public mintM_udt_Max As Integer
        Public mintMB_udt_Max As Integer
        ''' <summary>
        ''' Written to the TNMTNO column of every inserted row, next to PGMID.
        ''' </summary>
        Public mintTNMTNO As Integer
        Public mintKaisya As Integer
        Public mstrPGMID As String = ""
        Public mlngTANTO As Long

        '１伝票の登録（１トランザクション）
        Public Function FncTNATZ_Insert_Syori() As Boolean
            ' All rows of the slip go in one transaction; any exception rolls back both tables, is
            ' logged with "TNATZ INSERT" and returns False.
            Return fncTransaction(mcnnMate, mobjcommDB, mstrPGMID, "TNATZ INSERT",
                Sub(trn)
                    With mudtKey
                        '伝票番号の採番
                        .intDENP = fncNextDENP(mcnnMate, "TNATZM", .intKAISYA, .intTENPO)
                        Dim aryKey() As Object = {"KAISYA", .intKAISYA, "TENPO", .intTENPO, "HTNO", .intHTNO, "DENP", .intDENP, "KUBN", .intKUBN,
                                                  "TNMTNO", mintTNMTNO, "PGMID", mstrPGMID}
                        ' TNATZM rows go in before TNATZB rows; a max of 0 inserts nothing into
                        ' that table.
                        subInsertAll(mcnnMate, trn, "TNATZM", mudtM, mintM_udt_Max, aryKey)
                        subInsertAll(mcnnMate, trn, "TNATZB", mudtMB, mintMB_udt_Max, aryKey)
                    End With
                End Sub)
        End Function

    End Class
End Namespace
