' Builds one purchase slip in memory from incoming row data plus matching order data, then writes
' it through the shared gobjSITZ object. Each call to fncAdd仕入明細Mate2 appends one detail line to
' mlstM, rolls its amounts into gobjSITZ.mudtT, and remembers the source record number.
' fnc仕入Mate2_1伝票_Insert then copies the gathered lines and the header key into gobjSITZ, tries the
' insert, and marks the source records as written when it succeeds. The module lists are cleared
' after every insert attempt, whether it succeeded or failed, so the next slip starts empty.
Option Strict Off
Option Explicit On

Imports clsSITZ.ClsSITZ

Module mod仕入Mate2

    ''' <summary>
    ''' Slip header shared by all lines of the current slip; each added row overwrites it, so the
    ''' last row's values are the ones written.
    ''' </summary>
    Private mudtKey As Data_Key
    Private mlstM As List(Of Data_M) = New List(Of Data_M)
    Private mlstBara As List(Of Data_M) = New List(Of Data_M)
    Private mlstT As List(Of Data_T) = New List(Of Data_T)

    ''' <summary>
    ''' Source record numbers in the same order as mlstM, passed to fncReWriteFlg_C only after a
    ''' successful insert.
    ''' </summary>
    Private mlstRecNum As List(Of Long) = New List(Of Long) '書込済みrowCD_C(ReadOnly)

    ''' <summary>
    ''' Returns 0 when the line was added and -2 when the supplier lookup fails, in which case
    ''' nothing is added. Only element 1 of objHACYU.mudtM is read, so the caller must load the
    ''' matching order line there first.
    ''' </summary>
    Public Function fncAdd仕入明細Mate2(ByVal strRowData() As String, ByVal objHACYU As clsHACY.ClsHACY) As Integer
        '仕入書込み処理（ ＭＡＴＥ２Ｒ，２Ｆ用 ）

        fncAdd仕入明細Mate2 = 0
        Dim intSIIRE As Integer '発注Unique条件
        Dim bRet As Boolean
        Dim intZERO As Integer
        Dim intKUBN As Integer
        Dim intColorLen As Integer
        Dim udtHACYU As clsHACY.ClsHACY.Data_M
        Dim strCOLOR_NM As String

        Dim udtM As Data_M
        udtM = New Data_M
        intZERO = 0

        intKUBN = 1
        intSIIRE = 0
        fncAdd仕入明細Mate2 = 0
        intColorLen = 10

        udtHACYU = objHACYU.mudtM(1)

        ' A non-numeric or zero supplier field in the row falls back to the supplier on the order
        ' header.
        If IsNumeric(strRowData(HtFldNum.仕入)) Then
            intSIIRE = CInt(strRowData(HtFldNum.仕入))
        End If

        If intSIIRE = 0 Then
            intSIIRE = objHACYU.mudtKey.intSIIRE
        End If

        ' mudtSIIRE(0) stays loaded after this lookup and supplies the tax rounding setting used
        ' for the totals further down.
        With gobjSIIRE
            ReDim .mudtSIIRE(0)
            .mudtSIIRE(0).mintKAISYA = gintIni会社
            .mudtSIIRE(0).mintCD = intSIIRE
            bRet = .fnc仕入先_get()
            If bRet = False Then
                fncAdd仕入明細Mate2 = -2
                Exit Function
            End If
        End With

        'Ｍヘッダ
        mudtKey.intS_DATE = gintPC処理日
        ' Header key values come from the row; the row date has "20" put in front before
        ' conversion, so it must hold a two-digit year form.
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        mudtKey.intKUBN = intKUBN
        mudtKey.intSIIRE = intSIIRE
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))
        mudtKey.intDENP = CInt(strRowData(HtFldNum.汎用))

        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        With udtM
            ' Line numbers are 1-based and follow insertion order, which matches the 1-based
            ' arrays built at insert time.
            .intLine = mlstM.Count + 1
            .intMKUBN = 0
            .intGYO = 0
            .intBGYO = 0
            .lngTANTO = gobjSITZ.mlngTANTO
            .intMAKER = udtHACYU.intMAKER
            .intBUMON = udtHACYU.intBUMON
            .lngJAN = udtHACYU.lngJAN
            .intTOKUBAI = udtHACYU.intTOKUBAI
            .intHAHOU = udtHACYU.intHAHOU
            .intITAK = udtHACYU.intITAK
            .intTAXKUBN = udtHACYU.intTAXKUBN
            .decKOSU = CDec(strRowData(HtFldNum.数量))
            .decDKIN = udtHACYU.decDKIN
            .decDKINS = udtHACYU.decDKINS
            .decUKIN = udtHACYU.decUKIN
            .decUKINS = udtHACYU.decUKINS

            ' Totals are unit price times quantity, e.g. a price of 100 and a quantity of 3 give
            ' 300.
            .decDKEI = .decDKIN * .decKOSU
            .decDKEIS = .decDKINS * .decKOSU
            .decUKEI = .decUKIN * .decKOSU
            .decUKEIS = .decUKINS * .decKOSU
            .intZKOSIN = 0
            ' Tax class 0 takes the plain amounts as the N fields; any other class takes the S
            ' amounts.
            If .intTAXKUBN = 0 Then
                .decDKINN = .decDKIN
                .decUKINN = .decUKIN
                .decDKEIN = .decDKEI
                .decUKEIN = .decUKEI
            Else
                .decDKINN = .decDKINS
                .decUKINN = .decUKINS
                .decDKEIN = .decDKEIS
                .decUKEIN = .decUKEIS
            End If
            '発注情報
            .intchkDelete = 0
            .intHSDate = objHACYU.mudtKey.intS_DATE
            .intHTenpo = objHACYU.mudtKey.intTENPO
            .intHSiire = objHACYU.mudtKey.intSIIRE
            .intHDenp = objHACYU.mudtKey.intDENP
            .intHGyo = udtHACYU.intGYO
            .intHSIDate = mudtKey.intS_DATE
            .intHSIKosu = .decKOSU
            .intHSIDenp = mudtKey.intDENP
            .strHINBAN = udtHACYU.strHINBAN
            .intCOLONO = udtHACYU.intCOLONO

            .intSIZENO = udtHACYU.intSIZENO
            .intKISETU = udtHACYU.intKISETU
            .decKKEIN = udtHACYU.intGENKA
            .decPKEIN = udtHACYU.intPRES
            ' The order cost is treated as the N amount and split into the other two forms
            ' according to the tax class; class 2 and any other value keep it unchanged in both.
            If .intTAXKUBN = 0 Then '内税
                .decKKEI = .decKKEIN
                .decKKEIS = fncGet税込額(.decKKEIN, gint端数処理, .intBUMON)
            ElseIf .intTAXKUBN = 1 Then '外税
                .decKKEI = fncGet税抜額(.decKKEIN, gint端数処理, .intBUMON)
                .decKKEIS = .decKKEIN
            Else '非課税
                .decKKEI = .decKKEIN
                .decKKEIS = .decKKEIN
            End If
            ' The order counts as fully received when its quantity is covered by earlier receipts
            ' plus this one. For example, with 10 ordered, 6 received before and 4 now, 10 <= 10,
            ' so the end date becomes the processing date; otherwise it stays 0.
            If udtHACYU.decKOSU <= (.intHSIKosu + CInt(udtHACYU.decSIKOSU)) Then
                .intHSIENDDate = .intHSIDate
            Else
                .intHSIENDDate = 0
            End If

            '品番テーブルのコピー領域
            .intNDATE1 = udtHACYU.intNDATE1
            .intKIKAKCD1 = udtHACYU.intKIKAKCD1
            .intKIKAKCD2 = udtHACYU.intKIKAKCD2
            .intKIKAKCD3 = udtHACYU.intKIKAKCD3
            .intKIKAKCD4 = udtHACYU.intKIKAKCD4
            .intKIKAKCD5 = udtHACYU.intKIKAKCD5
            .intKIKAKCD6 = udtHACYU.intKIKAKCD6
            .intHINKUBN1 = udtHACYU.intHINKUBN1
            .intHINKUBN2 = udtHACYU.intHINKUBN2
            .intGENKA = udtHACYU.intGENKA
            .intPRES = udtHACYU.intPRES

            .intMGyo = udtHACYU.intMGYO
            .strSIZENAME = fncGetSIZE_NM(intZERO, .intSIZENO, .intBUMON)

            strCOLOR_NM = fncGetNM_MyTable(gdtbCOLOR, .intCOLONO)
            .strCOLONAME = fncTrimByteSize(strCOLOR_NM, intColorLen)
            .strHINKUBNNM = fncGet品番区分名称(.intHINKUBN1, .intHINKUBN2)
            .strKISETUNM = fncGetNM_MyTable(gdtb季節, .intKISETU)
            .strBUMONNM = fncGetBumonNMForTag(.intBUMON, .intKIKAKCD1)

            .decTAGKOSU = 0
            .intTAG_Flag = 0
            '品番マスタReadは最後(読めなかった場合に自動登録しにいくため)
            .intHINBAN_Flag = 0
            ' The flag is set only for the first line of a product number in this slip, because
            ' the duplicate check runs before this line is added to mlstM: 1 means found in the
            ' master and 2 means not found. Later lines with the same number keep 0.
            With gobjHinban
                .mintKAISYA = gintIni会社
                .mintMAKER = udtM.intMAKER
                .mstrHINBAN = udtM.strHINBAN
                If .Fnc品番_Check() Then
                    udtM.strNAME = gobjHinban.mstrHINBAN_NM
                    If fncCheckSameHINBAN(udtM.strHINBAN) = False Then
                        udtM.intHINBAN_Flag = 1
                    End If
                Else
                    udtM.strNAME = ""
                    If fncCheckSameHINBAN(udtM.strHINBAN) = False Then
                        udtM.intHINBAN_Flag = 2
                    End If
                End If
            End With
            'SYOHN_NAME(Tag印字用)取得
            With gobjSYOHN
                .mintKaisya = gintIni会社
                .mintTenpo = mudtKey.intTENPO
                .mlngCd = udtM.lngJAN
                ' A name from the product lookup replaces the empty name only for product numbers
                ' missing from the master; a failed lookup marks the JAN flag 2.
                If .fncSyohn_Check() Then
                    '未登録の品番だった場合
                    If udtM.intHINBAN_Flag = 2 Then
                        udtM.strNAME = .mstrSyohn_Name
                    End If
                Else
                    udtM.intJAN_Flag = 2
                End If
            End With
            .intSIRTAX = .intTAXKUBN
            .intLABELNO = 0
            .intNDATE = udtHACYU.intNDATE
            .lngJan_Old = 0
            .decZKOSU_Old = 0
            .decZDKEI_Old = 0
            .decZUKEI_Old = 0

            ' The line goes into the list before its amounts are added to the totals.
            mlstM.Add(udtM)
            Call subAdd仕入合計Mate2(udtM, udtHACYU, gobjSIIRE.mudtSIIRE(0).mintTAXCOMP)

            ' The record number is stored in step with the line, so the flag rewrite covers
            ' exactly the lines that were inserted.
            mlstRecNum.Add(glngNowRecNum) '今書き込んでいるﾚｺｰﾄﾞ番号を保持
        End With
    End Function

    ''' <summary>
    ''' Returns the result of the last insert attempt. Module state is cleared at the end either
    ''' way, so a failed slip is not retried on the next call.
    ''' </summary>
    Public Function fnc仕入Mate2_1伝票_Insert() As Boolean
        fnc仕入Mate2_1伝票_Insert = False
        With gobjSITZ
            ' The arrays get Count+1 elements and CopyTo starts at index 1, leaving element 0
            ' unused, so the Max values equal the line counts.
            ReDim .mudtM(mlstM.Count)
            ReDim .mudtMB(mlstBara.Count)
            mlstM.CopyTo(.mudtM, 1)
            mlstBara.CopyTo(.mudtMB, 1)
            .mudtKey = mudtKey

            With gobjSITZ
                .mintTNMTNO = gintIni端末
                .mintKaisya = gintIni会社
                .mstrPGMID = gstrPGMID

                .mintM_udt_Max = .mudtM.Length - 1
                .mintMB_udt_Max = .mudtMB.Length - 1
            End With

            'リトライ処理
            Dim i As Integer
            ' Up to three attempts with a 5-second wait between them. Exit For keeps i at the
            ' attempt that ended the loop, and that value is the retry count written to the log.
            For i = 1 To 3
                fnc仕入Mate2_1伝票_Insert = gobjSITZ.FncSITZ_Insert_Syori()
                If fnc仕入Mate2_1伝票_Insert = True Or i = 3 Then Exit For
                Threading.Thread.Sleep(5000) '5秒待ってから次
            Next

            If fnc仕入Mate2_1伝票_Insert Then
                fncReWriteFlg_C(mlstRecNum) '書込み済みフラグを書き込み済み状態('2')に変更
            Else
                ' The failure counter grows by the number of detail lines in the slip, not by one.
                gint書込失敗件数 += .mintM_udt_Max
            End If

            Call subPutLog("仕入Mate2Insert Ret=" & fnc仕入Mate2_1伝票_Insert.ToString & _
                            "  リトライ回数=" & i.ToString & "  明細件数=" & .mintM_udt_Max.ToString & _
                            "  バラ件数=" & .mintMB_udt_Max.ToString)
        End With

        ' The totals and the line lists are reset after logging, so the log still shows this
        ' slip's counts.
        Call subClearT()
        Call subClear仕入Mate2()
    End Function

    '合計データの作成
    Private Sub subAdd仕入合計Mate2(ByVal udtM As Data_M, ByVal udtHACYU As clsHACY.ClsHACY.Data_M, _
                                    ByVal intTAXCOMP As Integer)
        Dim decWORK As Decimal
        decWORK = 0
        ' Sums add up across calls, while the person in charge and the commission value are
        ' overwritten by the latest line and the remaining fields are reset to zero each time.
        With gobjSITZ.mudtT
            .lngTANTO = udtM.lngTANTO
            .decTKOSU = .decTKOSU + udtM.decKOSU
            .decTDKEI = .decTDKEI + udtM.decDKEI
            .decTDKEIS = .decTDKEIS + udtM.decDKEIS
            .decTDKEIN = .decTDKEIN + udtM.decDKEIN
            .decTUKEI = .decTUKEI + udtM.decUKEI
            .decTUKEIS = .decTUKEIS + udtM.decUKEIS
            .decTUKEIN = .decTUKEIN + udtM.decUKEIN
            ' Amounts are grouped by the order's tax class; a value other than 0, 1 or 2 adds to
            ' no group.
            Select Case udtHACYU.intTAXKUBN
                Case 0
                    .decSZEI_TAISYO_D = .decSZEI_TAISYO_D + udtM.decDKEI
                    .decSZEI_TAISYO_U = .decSZEI_TAISYO_U + udtM.decUKEI
                Case 1
                    .decUZEI_TAISYO_D = .decUZEI_TAISYO_D + udtM.decDKEI
                    .decUZEI_TAISYO_U = .decUZEI_TAISYO_U + udtM.decUKEI
                Case 2
                    .decHZEI_TAISYO_D = .decHZEI_TAISYO_D + udtM.decDKEI
                    .decHZEI_TAISYO_U = .decHZEI_TAISYO_U + udtM.decUKEI
            End Select
            ' Tax is worked out again from the whole running class-0 base on every call and
            ' replaces the earlier figure, so rounding is applied once to the total instead of to
            ' each line.
            decWORK = fncGet税込額(.decSZEI_TAISYO_D, intTAXCOMP, udtHACYU.intBUMON)
            .decNEBIKI = 0
            .decSORYO = 0
            .decTAXKIN = decWORK - .decSZEI_TAISYO_D
            .intITAK = udtM.intITAK
            .decSKEI = 0
            .lngTEGATA = 0
            .intTEDATE = 0
            .decTESURYO = 0
            .lngZAN = 0
            .strMEMO = ""
        End With
    End Sub

    ''' <summary>
    ''' Runs a linear, exact string search over the lines already added; the line being built is not
    ''' yet in the list.
    ''' </summary>
    Private Function fncCheckSameHINBAN(ByVal strHINBAN As String) As Boolean
        Dim i As Integer
        For i = 0 To mlstM.Count - 1
            If (strHINBAN = mlstM(i).strHINBAN) Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' The header key is not reset here; the next added row overwrites it.
    ''' </summary>
    Public Sub subClear仕入Mate2()
        If mlstM IsNot Nothing Then mlstM.Clear()
        If mlstBara IsNot Nothing Then mlstBara.Clear()
        If mlstRecNum IsNot Nothing Then mlstRecNum.Clear()
    End Sub

End Module
