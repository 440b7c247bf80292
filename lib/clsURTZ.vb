'============================================================================
'	Class		: ClsURTZ
'	Content		: 売上データ（URTZT 合計、URTZM 明細、URTZB バラ）
'============================================================================
Namespace clsURTZ
    Public Class ClsURTZ

        ''' <summary>
        ''' intDENP is used as given and is never numbered here; lngCCD goes only to the URTZT rows,
        ''' and KAISYA comes from mintKaisya, not from this key.
        ''' </summary>
        Public Structure Data_Key
            Dim intS_DATE As Integer
            Dim intTENPO As Integer
            Dim intREGNO As Integer
            Dim intKUBN As Integer
            Dim lngKYAKU As Long
            Dim lngCCD As Long
            Dim intDDATE As Integer
            Dim intDENP As Integer
        End Structure

        'URTZM の列順は modMT0103.Field_M
        Public Structure Data_M
            ''' <summary>
            ''' Each field becomes a column of both URTZM and URTZB, named without its type prefix.
            ''' This includes fields such as lngJan_Old (Jan_Old) and intchkDelete (chkDelete), so
            ''' both tables must have all of them.
            ''' </summary>
            Dim intGYO As Integer
            Dim lngTANTO As Long
            Dim intBUMON As Integer
            Dim intKYKSU As Integer
            Dim lngJAN As Long
            Dim intMIX As Integer
            Dim intTOKUBAI As Integer
            Dim intTAXKUBN As Integer
            Dim decKOSU As Decimal
            Dim decDKIN As Decimal
            Dim decDKINS As Decimal
            Dim decUKIN As Decimal
            Dim decUKINS As Decimal
            Dim decURKIN As Decimal
            Dim decURKINS As Decimal
            Dim decURKEN As Decimal
            Dim decURKES As Decimal
            Dim intNKUBN As Integer
            Dim decNEBK As Decimal
            Dim decNEBKS As Decimal
            Dim decSKEIANBN As Decimal
            Dim decMIXANBN As Decimal
            Dim decTAXANBN As Decimal
            Dim intKYKSO As Integer
            Dim intUTIME As Integer
            Dim intLine As Integer
            Dim intMKUBN As Integer
            Dim intBGYO As Integer
            Dim intSIIRE As Integer
            Dim intMAKER As Integer
            Dim lngJan_Old As Long
            Dim decZKOSU_Old As Decimal
            Dim decZDKEI_Old As Decimal
            Dim decZUKEI_Old As Decimal
            Dim intITAK As Integer
            Dim decDKEI As Decimal
            Dim decDKEIS As Decimal
            Dim decUKEI As Decimal
            Dim decUKEIS As Decimal
            Dim intKYKSO1 As Integer
            Dim intZKOSIN As Integer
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
            Dim strCOLONAME As String
            Dim strSIZENAME As String
            Dim intSIRTAX As Integer
            Dim intchkDelete As Integer
        End Structure

        ''' <summary>
        ''' One element is one URTZT row; DecDATA1 to DecDATA13 map to DATA1 to DATA13, and strMEMO1
        ''' and strMEMO2 map to MEMO1 and MEMO2.
        ''' </summary>
        Public Structure Data_T
            Dim intGYO As Integer
            Dim lngTANTO As Long
            Dim intKYKSO As Integer
            Dim intUTIME As Integer
            Dim intDKUBN As Integer
            Dim DecDATA1 As Decimal
            Dim DecDATA2 As Decimal
            Dim DecDATA3 As Decimal
            Dim DecDATA4 As Decimal
            Dim DecDATA5 As Decimal
            Dim DecDATA6 As Decimal
            Dim DecDATA7 As Decimal
            Dim DecDATA8 As Decimal
            Dim DecDATA9 As Decimal
            Dim DecDATA10 As Decimal
            Dim DecDATA11 As Decimal
            Dim DecDATA12 As Decimal
            Dim DecDATA13 As Decimal
            Dim strMEMO1 As String
            Dim strMEMO2 As String
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB

        Public mudtKey As Data_Key
        ''' <summary>
        ''' Slot 0 of each of these three arrays is never inserted; the max fields below give how
        ''' many slots, counted from 1, are written.
        ''' </summary>
        Public mudtM() As Data_M = New Data_M(0) {}     '1 から mintM_udt_Max まで
        Public mudtMB() As Data_M = New Data_M(0) {}    '1 から mintMB_udt_Max まで
        Public mudtT() As Data_T = New Data_T(0) {}     '1 から mintT_udt_Max まで
        Public mintM_udt_Max As Integer
        Public mintMB_udt_Max As Integer
        Public mintT_udt_Max As Integer
        Public mintM_Raed_Max As Integer
        Public mintTNMTNO As Integer
        ''' <summary>
        ''' Supplies KAISYA for both the check and the insert.
        ''' </summary>
        Public mintKaisya As Integer
        Public mstrPGMID As String = ""
        Public mlngTANTO As Long

        '伝票が URTZT にある件数（0 = 未登録、エラーは -1）
        Public Function FncURTZ_Check(ByVal blnLock As Boolean) As Integer
            Const strSQL As String = "SELECT COUNT(*) FROM URTZT WHERE KAISYA = :KAISYA AND S_DATE = :S_DATE AND TENPO = :TENPO AND REGNO = :REGNO AND DENP = :DENP"
            Try
                With mudtKey
                    ' COUNT(*) always yields one row, so Rows(0)(0) always exists; an error gives
                    ' -1, which stays distinct from 0.
                    Return CInt(fncSelect(mcnnMate, strSQL, "KAISYA", mintKaisya, "S_DATE", .intS_DATE, "TENPO", .intTENPO,
                                          "REGNO", .intREGNO, "DENP", .intDENP).Rows(0)(0))
                End With
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR(mstrPGMID, strSQL, ex)
                Return -1
            End Try
        End Function

        '１伝票の登録（１トランザクション）
        Public Function FncURTZ_Insert_Syori() As Boolean
            ' URTZM, URTZB and URTZT rows go in that order in one transaction; any exception rolls
            ' all three back, is logged with "URTZ INSERT" and returns False.
            Return fncTransaction(mcnnMate, mobjcommDB, mstrPGMID, "URTZ INSERT",
                Sub(trn)
                    With mudtKey
                        ' The caller must fill intDENP beforehand; FncURTZ_Check can tell whether
                        ' that number is already in URTZT.
                        Dim aryKey() As Object = {"KAISYA", mintKaisya, "S_DATE", .intS_DATE, "TENPO", .intTENPO, "REGNO", .intREGNO, "KUBN", .intKUBN,
                                                  "KYAKU", .lngKYAKU, "DDATE", .intDDATE, "DENP", .intDENP}
                        subInsertAll(mcnnMate, trn, "URTZM", mudtM, mintM_udt_Max, aryKey)
                        subInsertAll(mcnnMate, trn, "URTZB", mudtMB, mintMB_udt_Max, aryKey)
                        ' This is a copy, so the extra total-row columns do not change the key
                        ' already used for URTZM and URTZB.
                        Dim lstT As New List(Of Object)(aryKey)
                        ' SETDATE and KOSDATE are today as an eight-digit yyyyMMdd number, and
                        ' KOSTIME is HHmmss as a number, so 09:05:30 becomes 90530; HENDATE and
                        ' DELDATE start at 0.
                        lstT.AddRange(New Object() {"CCD", .lngCCD, "SETDATE", CInt(Format(Today, "yyyyMMdd")), "HENDATE", 0, "DELDATE", 0,
                                                    "KOSDATE", CInt(Format(Today, "yyyyMMdd")), "KOSTIME", CInt(Format(Now, "HHmmss")),
                                                    "TNMTNO", mintTNMTNO, "PGMID", mstrPGMID})
                        ' Each URTZT row gets the key and stamp columns plus the fields of one
                        ' Data_T.
                        subInsertAll(mcnnMate, trn, "URTZT", mudtT, mintT_udt_Max, lstT.ToArray())
                    End With
                End Sub)
        End Function

    End Class
End Namespace
