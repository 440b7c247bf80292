'============================================================================
'	Class		: ClsSITZ
'	Content		: 仕入・返品データ（SITZT 合計、SITZM 明細、SITZB バラ）
'				: MATE2 の明細は発注行（HACYM）に仕入数を加える
'============================================================================
Namespace clsSITZ
    ''' <summary>
    ''' Writes one purchase or return slip. The caller fills mudtKey (including DENP, which is used
    ''' as given), the total mudtT, detail rows mudtM, loose rows mudtMB and both counts.
    ''' FncSITZ_Insert_Syori then writes SITZT, each SITZM row with its order update, and finally
    ''' SITZB.
    ''' </summary>
    Public Class ClsSITZ

        Public Structure Data_Key
            Dim intS_DATE As Integer
            Dim intTENPO As Integer
            Dim intKUBN As Integer          '1:仕入 2:返品
            Dim intSIIRE As Integer
            Dim intDDATE As Integer
            ''' <summary>
            ''' Written exactly as the caller set it; this insert draws no number, unlike the
            ''' transfer slip.
            ''' </summary>
            Dim intDENP As Integer
        End Structure

        Public Structure Data_M
            Dim intLine As Integer
            Dim intMKUBN As Integer
            Dim intBGYO As Integer
            Dim lngTANTO As Long
            Dim intMAKER As Integer
            Dim intBUMON As Integer
            Dim lngJAN As Long
            Dim intTOKUBAI As Integer
            Dim intHAHOU As Integer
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
            Dim intZKOSIN As Integer
            Dim decDKINN As Decimal
            Dim decUKINN As Decimal
            Dim decDKEIN As Decimal
            Dim decUKEIN As Decimal
            Dim intchkDelete As Integer
            Dim intGYO As Integer
            ''' <summary>
            ''' Together with intHTenpo, intHSiire, intHDenp and intHGyo, this locates the HACYM
            ''' order line. intHSIKosu is the quantity added to its SIKOSU, and intHSIENDDate is the
            ''' completion date offered.
            ''' </summary>
            Dim intHSDate As Integer
            Dim intHTenpo As Integer
            Dim intHSiire As Integer
            Dim intHDenp As Integer
            Dim intHGyo As Integer
            Dim intHSIDate As Integer
            Dim intHSIKosu As Integer
            Dim intHSIDenp As Integer
            Dim strHINBAN As String
            Dim intCOLONO As Integer
            Dim intSIZENO As Integer
            Dim intKISETU As Integer
            Dim decKKEIN As Decimal
            Dim decPKEIN As Decimal
            Dim decKKEI As Decimal
            Dim decKKEIS As Decimal
            Dim intHSIENDDate As Integer
            Dim intNDATE1 As Integer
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
            Dim intMGyo As Integer
            Dim strSIZENAME As String
            Dim strCOLONAME As String
            Dim strHINKUBNNM As String
            Dim strKISETUNM As String
            Dim strBUMONNM As String
            Dim decTAGKOSU As Decimal
            Dim intTAG_Flag As Integer
            Dim intHINBAN_Flag As Integer
            Dim strNAME As String
            Dim intJAN_Flag As Integer
            Dim intSIRTAX As Integer
            Dim intLABELNO As Integer
            Dim intNDATE As Integer
            Dim lngJan_Old As Long
            Dim decZKOSU_Old As Decimal
            Dim decZDKEI_Old As Decimal
            Dim decZUKEI_Old As Decimal
        End Structure

        Public Structure Data_T
            Dim lngTANTO As Long
            Dim decTKOSU As Decimal
            Dim decTDKEI As Decimal
            Dim decTDKEIS As Decimal
            Dim decTDKEIN As Decimal
            Dim decTUKEI As Decimal
            Dim decTUKEIS As Decimal
            Dim decTUKEIN As Decimal
            Dim decSZEI_TAISYO_D As Decimal
            Dim decSZEI_TAISYO_U As Decimal
            Dim decUZEI_TAISYO_D As Decimal
            Dim decUZEI_TAISYO_U As Decimal
            Dim decHZEI_TAISYO_D As Decimal
            Dim decHZEI_TAISYO_U As Decimal
            Dim decNEBIKI As Decimal
            Dim decSORYO As Decimal
            Dim decTAXKIN As Decimal
            Dim intITAK As Integer
            Dim decSKEI As Decimal
            Dim lngTEGATA As Long
            Dim intTEDATE As Integer
            Dim decTESURYO As Decimal
            Dim lngZAN As Long
            Dim strMEMO As String
            Dim intGYO As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB

        Public mudtKey As Data_Key
        Public mudtT As Data_T                          '伝票合計（１件）
        Public mudtM() As Data_M = New Data_M(0) {}     '1 から mintM_udt_Max まで
        Public mudtMB() As Data_M = New Data_M(0) {}    '1 から mintMB_udt_Max まで
        Public mintM_udt_Max As Integer
        Public mintMB_udt_Max As Integer
        Public mintTNMTNO As Integer
        Public mintKaisya As Integer
        Public mstrPGMID As String = ""
        Public mlngTANTO As Long

        '１伝票の登録（１トランザクション）
        Public Function FncSITZ_Insert_Syori() As Boolean
            Return fncTransaction(mcnnMate, mobjcommDB, mstrPGMID, "SITZ INSERT",
                Sub(trn)
                    With mudtKey
                        ' The company comes from mintKaisya here, not from the key. TNMTNO and
                        ' PGMID come from class fields.
                        Dim aryKey() As Object = {"KAISYA", mintKaisya, "S_DATE", .intS_DATE, "TENPO", .intTENPO, "KUBN", .intKUBN, "SIIRE", .intSIIRE,
                                                  "DDATE", .intDDATE, "DENP", .intDENP, "TNMTNO", mintTNMTNO, "PGMID", mstrPGMID}
                        ' The single total row goes first, then the details, then the loose rows.
                        fncInsertData(mcnnMate, trn, "SITZT", mudtT, aryKey)
                        ' Runs from 1 to mintM_udt_Max. With a count of 0, only the total row and
                        ' the SITZB rows are written.
                        For i As Integer = 1 To mintM_udt_Max
                            ' The detail insert and its order-line update use the same trn, so
                            ' they are committed or abandoned together with the rest of the slip.
                            fncInsertData(mcnnMate, trn, "SITZM", mudtM(i), aryKey)
                            ' A detail whose intHDenp is 0 is not tied to an order, so no HACYM
                            ' row is touched for it.
                            With mudtM(i)
                                '発注からの仕入（MATE2）：発注行の仕入数・仕入完了日を更新
                                If .intHDenp <> 0 Then
                                    ' The quantity is added, not set: SIKOSU 4 plus a received 6
                                    ' gives 10, and a null SIKOSU counts as 0. GREATEST keeps the
                                    ' later completion date, so an earlier ENDDATE never replaces
                                    ' a later one already stored.
                                    fncExecute(mcnnMate, trn, "UPDATE HACYM SET SIKOSU = NVL(SIKOSU,0) + :KOSU, SIENDDATE = GREATEST(NVL(SIENDDATE,0), :ENDDATE) " &
                                               "WHERE KAISYA = :KAISYA AND S_DATE = :S_DATE AND TENPO = :TENPO AND SIIRE = :SIIRE AND DENP = :DENP AND GYO = :GYO",
                                               "KOSU", .intHSIKosu, "ENDDATE", .intHSIENDDate, "KAISYA", mintKaisya, "S_DATE", .intHSDate,
                                               "TENPO", .intHTenpo, "SIIRE", .intHSiire, "DENP", .intHDenp, "GYO", .intHGyo)
                                End If
                            End With
                        Next
                        ' Loose rows are written last, with the same aryKey as the total and
                        ' detail rows.
                        subInsertAll(mcnnMate, trn, "SITZB", mudtMB, mintMB_udt_Max, aryKey)
                    End With
                End Sub)
        End Function

    End Class
End Namespace
