''' <summary>
''' Turns one handheld order line into an order record and writes it through gobjHACF. fnc発注処理
''' resolves the supplier, looks it up, reads the product's order data and its department, and
''' appends a message to strErr for each check that fails. Any text in strErr marks the order as
''' provisional rather than rejecting it. The write is attempted up to three times, and on success
''' the input record's flag is updated. fncGet納品日 works out the next delivery day from the
''' supplier's weekly cycle when the input gives no numeric date.
''' </summary>
Module mod発注

    ''' <summary>
    ''' Holds only the current line's record number and is cleared before each call returns.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    '発注処理(発注も含む)

    Public Function fnc発注処理(ByVal strRowData() As String, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByRef strErr As String) As Integer

        Dim bln As Boolean
        Dim int納品日 As Integer
        Dim int課税区分 As Integer
        Dim int仕入先 As Integer
        Dim i As Integer
        Dim intRet As Integer
        Dim int仮発注区分 As Integer
        Dim lng入力納品日 As Long = If(IsNumeric(strRowData(HtFldNum.汎用)), CLng(strRowData(HtFldNum.汎用)), 0)

        ' The function returns -1 unless the insert succeeds, in which case it returns 0.
        intRet = -1

        '納品日を取得する
        '納品日が数値でない場合納品日を取得する
        int納品日 = 0

        '仮発注区分
        '0:正規発注
        '1:仮発注
        int仮発注区分 = 0

        '課税区分 商品マスターより
        int課税区分 = udtSYOHN.mintSIRTAX

        '仕入先 SEIBANNOが数値の場合 SEIBANNOが
        '正規の仕入先であれば商品に設定されている仕入先との差し替えを行う
        '一致しない場合は仮発注

        int仕入先 = 0
        ' A numeric supplier field overrides the product's supplier. A blank, non-numeric or zero
        ' field falls back to udtSYOHN.mintSIIRE.
        If IsNumeric(strRowData(HtFldNum.仕入)) = True Then
            int仕入先 = strRowData(HtFldNum.仕入)
        End If

        If int仕入先 = 0 Then
            int仕入先 = udtSYOHN.mintSIIRE
        End If

        'SEIBANNOが空の場合商品に設定されている仕入先をセット
        ReDim gobjSIIRE.mudtSIIRE(0)
        With gobjSIIRE.mudtSIIRE(0)
            .mintKAISYA = gintIni会社
            .mintCD = int仕入先
        End With
        ' The supplier fields read below, such as the name, order method and cycle, come from this
        ' lookup even when it finds nothing.
        bln = gobjSIIRE.fnc仕入先_get()
        If bln = False Then
            strErr &= "　／仕入先未登録"
        End If

        If gobjSIIRE.mudtSIIRE(0).mintHAKUBN = 1 Then
            strErr &= "　／発注外仕入先"
        End If

        '納品日の取得
        If IsNumeric(strRowData(HtFldNum.汎用)) Then
            ' Adding 20000000 turns a six-digit input value into an eight-digit one. If the field
            ' is not numeric and the supplier was not found, the delivery date stays 0.
            int納品日 = CInt(strRowData(HtFldNum.汎用)) + 20000000
        ElseIf bln = True Then
            int納品日 = fncGet納品日(gobjSIIRE.mudtSIIRE(0)) '発注時納品日
        End If

        ReDim gobjSYOHN_H.mudtSYOHN_H(0)
        With gobjSYOHN_H.mudtSYOHN_H(0)
            .mintKAISYA = gintIni会社
            .mintTENPO = CInt(strRowData(HtFldNum.店番))
            .mlngCD = udtSYOHN.mlngCD
            ' bln is reused here, so from this point it reflects the product order lookup, not the
            ' supplier lookup.
            bln = gobjSYOHN_H.fnc発注商品_get()
        End With

        '発注日チェック、伝票日付とPC処理日が異なる場合エラー
        If (bln And gobjSYOHN_H.mudtSYOHN_H(0).mintHATDATE = 1) Then
            ' Each failed check only adds to strErr. Several problems therefore build up into one
            ' message.
            strErr &= "　／発注日相違"
        End If

        '部門マスターから部分グループを取得

        ReDim gobjBumon.mudtBUMON(0)
        With gobjBumon.mudtBUMON(0)
            .mintKAISYA = gintIni会社
            .mintCD = udtSYOHN.mintBUMON
        End With
        bln = gobjBumon.fnc部門_get()
        If bln = False Then
            strErr &= "　／部門未登録"
        End If

        '発注チェック
        If strErr <> "" Then
            ' strErr is passed ByRef, so text it already held when passed in also makes the order
            ' provisional.
            int仮発注区分 = 1
        End If

        '発注単位セット

        With gobjHACF
            ' ReDim(1) creates slots 0 and 1, and only slot 1 is filled, which matches
            ' mintM_udt_Max = 1.
            ReDim .mudtM(1)

            With .mudtM(1)
                .intKAISYA = gintIni会社
                .intTENPO = gintIni店舗
                .intSDATE = gintPC処理日
                .intNDATE = int納品日
                'Modify 2007/02/13 発注日は年月日の何れかを入れる
                .intHDATE = CInt("20" & strRowData(HtFldNum.日付))
                .lngJAN = CLng(strRowData(HtFldNum.商品))
                .strJANNM = udtSYOHN.mstrNM
                .intBUNRI = gobjBumon.mudtBUMON(0).mintGRUP
                .intBUMON = udtSYOHN.mintBUMON
                .intSIIRE = int仕入先
                .strSIIRENM = gobjSIIRE.mudtSIIRE(0).mstrNM
                .lngTANTO = strRowData(HtFldNum.担当)
                .intKUBN = 0                   '発注区分
                .intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU '発注方法
                .intIKUBN = udtSYOHN.mintITAK       '委託区分
                '2006/11/30 変更
                .intTAXKUBN = udtSYOHN.mintSIRTAX
                .intERFLAG = int仮発注区分
                .decUKIN = udtSYOHN.mdecUKIN
                .decDKIN = udtSYOHN.mdecDKIN
                ' When the tax class is 0, the tax-inclusive prices are set equal to the plain
                ' prices.
                If int課税区分 = 0 Then
                    .decUKINS = udtSYOHN.mdecUKIN
                    .decDKINS = udtSYOHN.mdecDKIN
                Else
                    .decUKINS = udtSYOHN.mdecUKINS  '内税上代
                    .decDKINS = udtSYOHN.mdecDKINS
                End If
                .decKOSU = strRowData(HtFldNum.数量)
                .intKOSI = 0  '更新回数
                .strMEMO1 = " "
                .strMEMO2 = " "
                .intHTNO = strRowData(HtFldNum.号機)
                .intTNMTNO = gintIni端末
                .strPGMID = gstrPGMID
            End With

            .mintM_udt_Max = 1
            .mintKaisya = gintIni会社
            .mlngTANTO = strRowData(HtFldNum.担当)
            .mintTNMTNO = gintIni端末
            .mstrPGMID = gstrPGMID
        End With

        mlstRecNum.Add(glngNowRecNum)

        ' Same retry pattern as the stocktake insert: up to three attempts with a five-second wait
        ' after each failure.
        For i = 1 To 3
            bln = gobjHACF.FncHACFL_Insert_Syori
            If bln = True Or i = 3 Then
                Exit For
            Else
                System.Threading.Thread.Sleep(5000) '5秒待つ()
            End If
        Next

        ' On failure the failure counter grows by one, because each call writes a single order
        ' row.
        If bln = True Then
            fncReWriteFlg_C(mlstRecNum)
            intRet = 0
        Else
            '書込失敗件数加算
            gint書込失敗件数 += 1
        End If

        If mlstRecNum IsNot Nothing Then mlstRecNum.Clear()

        Return intRet

    End Function


    '仕入先の納品サイクルから、翌日以降で最初の納品日を取得します
    Public Function fncGet納品日(ByVal udtSIIRE As clsSIIRE.mclsSIIRE.Data) As Integer

        ' Finds the first day from tomorrow onward whose weekday flag is positive, and returns it
        ' as a yyyyMMdd integer, or 0 if no weekday is flagged.
        Dim dtDate As Date '納品日
        Dim i As Integer 'LOOP用  
        Dim int追加日 As Integer
        Dim intDayWk(6) As Integer
        Dim int納品日 As Integer

        ' DayOfWeek numbers Sunday as 0 through Saturday as 6, so NCYCLE1 to NCYCLE7 map to Sunday
        ' through Saturday.
        int追加日 = Today.AddDays(1).DayOfWeek

        ' Date.MinValue marks "not found yet" for the checks below.
        dtDate = Nothing
        int納品日 = 0
        intDayWk(0) = udtSIIRE.mintNCYCLE1
        intDayWk(1) = udtSIIRE.mintNCYCLE2
        intDayWk(2) = udtSIIRE.mintNCYCLE3
        intDayWk(3) = udtSIIRE.mintNCYCLE4
        intDayWk(4) = udtSIIRE.mintNCYCLE5
        intDayWk(5) = udtSIIRE.mintNCYCLE6
        intDayWk(6) = udtSIIRE.mintNCYCLE7

        For i = int追加日 To 6
            If intDayWk(i) > 0 Then
                ' If tomorrow is Wednesday (3) and Friday (5) is the first flagged day, the offset
                ' is 5-3+1, which is three days from today.
                dtDate = Today.AddDays(i - int追加日 + 1)
                Exit For
            End If
        Next

        ' When tomorrow is Sunday, the first loop has already checked all seven days, so there is
        ' nothing to wrap around to.
        If dtDate.Equals(Date.MinValue) AndAlso int追加日 > 0 Then
            '翌週の納品曜日
            For i = 0 To int追加日 - 1
                If intDayWk(i) > 0 Then
                    ' If tomorrow is Thursday (4) and only Monday (1) is flagged, the offset is
                    ' 1-4+8 = 5 days, which lands on the following Monday.
                    dtDate = Today.AddDays(i - int追加日 + 8)
                    Exit For
                End If
            Next

        End If


        If Not dtDate.Equals(Date.MinValue) Then
            ' The formatted string is converted implicitly to an Integer.
            int納品日 = Format(dtDate, "yyyyMMdd")
        End If

        Return int納品日

    End Function

End Module
