' Collects the detail lines of one transfer slip (mod移動) or one return slip (mod返品) in
' module-level lists, row by row, and then writes the whole slip in one insert. Each fncAdd call
' parses one input row, fills a detail line from the product record, expands set products into
' component rows, and records the source record number. The matching _1伝票_Insert call copies the
' lists into the shared gobjIDOTZ or gobjSITZ object and tries the insert up to three times. It
' then flags the source records on success or counts the failure, and clears the lists. The fncAdd
' calls for a slip must therefore all come before its insert call, because the lists are cleared
' afterwards.
Option Strict Off
Option Explicit On
Friend Module mod移動
    ''' <summary>
    ''' Slip key shared by all lines of the current transfer slip; every fncAdd移動明細 call overwrites
    ''' it, so the insert uses the values from the last line added.
    ''' </summary>
    Private mudtKey As clsIDOT.ClsIDOT.Data_Key
    ''' <summary>
    ''' Detail lines of the current slip, in the order they were added; the position of each line
    ''' plus one is its intLine.
    ''' </summary>
    Private mlstM As New List(Of clsIDOT.ClsIDOT.Data_M)
    ''' <summary>
    ''' Component rows produced by expanding set products; each one carries the intLine of its
    ''' parent detail line.
    ''' </summary>
    Private mlstBara As New List(Of clsIDOT.ClsIDOT.Data_M)
    ''' <summary>
    ''' Source record numbers, one per entry in mlstM; after a successful insert they are passed to
    ''' fncReWriteFlg_C.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    '==============================================================================
    '       機能:   行データから2.移動DBへ移動明細１行追加
    '       返値:   True=部品テーブル有り False=無し
    '       機能:追加                仮名称:fncAdd移動明細
    '==============================================================================
    Public Function fncAdd移動明細(ByVal strRowData() As String, _
                                      ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                      ByVal int行番号 As Integer) As Integer

        ' Builds one transfer detail line from the row fields and the product record and appends
        ' it to mlstM. The result is 0 for a plain product, or the set-master entry count from
        ' fncAdd移動バラ when mintSETKUB is 1. A negative result means nothing was appended to mlstM
        ' or mlstRecNum.
        Dim intRet As Integer           '戻り値用
        Dim udtM As clsIDOT.ClsIDOT.Data_M
        Dim intTEN As Integer           '転入先店舗
        Dim intTEN2 As Integer         '転入元店舗
        Dim intR_HINKUBN As Integer     '残品区分
        Dim intS_HINKUBN As Integer     '賞味期限
        Dim intZKOSIN As Integer        '在庫進
        Dim intNDATE As Integer         '納品日
        Dim intKUBN As Integer

        udtM = New clsIDOT.ClsIDOT.Data_M
        intRet = 0
        intR_HINKUBN = 0
        intS_HINKUBN = 1
        intZKOSIN = 0
        intNDATE = 0
        ' The 汎用 field holds two 4-digit store numbers: the destination store in characters 0-3
        ' and the source store in characters 4-7, e.g. "01230045" gives intTEN=123 and intTEN2=45.
        ' The field must be at least 8 characters and numeric, or the conversion throws.
        intTEN = CType(strRowData(HtFldNum.汎用).Substring(0, 4), Integer)
        intTEN2 = CType(strRowData(HtFldNum.汎用).Substring(4, 4), Integer)

        If strRowData(HtFldNum.区分) = "40" Then
            intKUBN = 1
        Else
            intKUBN = 1
        End If
        '取得したデータをDataチェック
        '日付から形態区分取得
        mudtKey.intKAISYA = gintIni会社
        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = intTEN
        mudtKey.intATEN = intTEN2
        mudtKey.intKUBN = intKUBN
        ' The date field is a 2-digit-year value; prefixing "20" turns a six-digit yymmdd string
        ' into an eight-digit yyyymmdd integer.
        mudtKey.intDDATE = CType("20" & strRowData(HtFldNum.日付), Integer)
        mudtKey.intDENP = 0
        ' The staff code is stored both on the shared insert object and on each line below.
        gobjIDOTZ.mlngTANTO = CType(strRowData(HtFldNum.担当), Long)

        ' Line numbers are 1-based to match the slots that fnc移動_1伝票_Insert fills, because it
        ' copies the list starting at array index 1.
        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = udtSYOHN.mintSETKUB
        udtM.intGYO = int行番号
        udtM.intBGYO = 0
        udtM.lngTANTO = CType(strRowData(HtFldNum.担当), Long)
        udtM.intSIIRE = udtSYOHN.mintSIIRE
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON
        udtM.intABUMON = udtSYOHN.mintBUMON
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intITAK = udtSYOHN.mintITAK
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX
        udtM.decKOSU = CType(strRowData(HtFldNum.数量), Decimal)
        udtM.decDKIN = udtSYOHN.mdecDKIN
        udtM.decDKINS = udtSYOHN.mdecDKINS
        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS
        ' Extended amounts are quantity times unit price, e.g. a quantity of 3 at a DKIN of 100
        ' gives a DKEI of 300.
        udtM.decDKEI = udtM.decKOSU * udtM.decDKIN
        udtM.decDKEIS = udtM.decKOSU * udtM.decDKINS
        udtM.decUKEI = udtM.decKOSU * udtM.decUKIN
        udtM.decUKEIS = udtM.decKOSU * udtM.decUKINS
        udtM.intFRKUBN = intR_HINKUBN
        udtM.intSKUBN = intS_HINKUBN
        udtM.strMEMO = ""
        udtM.intZKOSIN = intZKOSIN
        udtM.intNDATE = intNDATE
        udtM.strHINBAN = udtSYOHN.mstrHINBAN
        udtM.intCOLONO = udtSYOHN.mintCOLONO
        udtM.intSIZENO = udtSYOHN.mintSIZENO
        udtM.intKISETU = udtSYOHN.mintKISETU
        udtM.intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
        udtM.intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
        udtM.intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
        udtM.intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
        udtM.intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
        udtM.intKIKAKCD6 = udtSYOHN.mintKIKAKCD6
        udtM.intHINKUBN1 = udtSYOHN.mintHINKUBN1
        udtM.intHINKUBN2 = udtSYOHN.mintHINKUBN2
        udtM.intGENKA = udtSYOHN.mintGENKA
        udtM.intPRES = udtSYOHN.mintPRES
        udtM.strNAME = udtSYOHN.mstrNM
        ' Color and size codes are turned into display names through lookup helpers; the size
        ' lookup also depends on the department.
        udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
        udtM.strSIZENAME = fncGetSIZE_NM(0, udtSYOHN.mintSIZENO, udtSYOHN.mintBUMON)
        udtM.intSIRTAX = udtSYOHN.mintSIRTAX
        'JANフラグ初期化
        udtM.intJAN_Out_Flag = 0
        udtM.intJAN_In_Flag = 0

        ' Checks the product code against the source store (intTEN2) using the shared gobjSYOHN.
        ' When it is not found there, the line is flagged with intJAN_In_Flag=2, but only if no
        ' earlier line of this slip already has the same JAN. The check runs before the current
        ' line is appended, so only the first such line is flagged.
        gobjSYOHN.mintKaisya = gintIni会社
        gobjSYOHN.mintTenpo = intTEN2
        gobjSYOHN.mlngCd = udtM.lngJAN
        If (Not gobjSYOHN.fncSyohn_Check) Then
            If (Not fncCheckSameJAN(udtM.lngJAN)) Then
                udtM.intJAN_In_Flag = 2
            End If
        End If

        '事前準備
        Select Case udtSYOHN.mintSETKUB
            ' Only set class 1 is expanded into component rows; classes 9, 2 and any other value
            ' leave intRet at 0.
            Case 9
            Case 1
                intRet = fncAdd移動バラ(udtM, udtSYOHN)

            Case 2
        End Select

        ' A negative result can only come from fncGetAll before any component row is added, so
        ' returning here leaves all three lists unchanged.
        If intRet < 0 Then Return intRet

        mlstM.Add(udtM)
        ' glngNowRecNum is added in step with mlstM so the two lists stay the same length.
        mlstRecNum.Add(glngNowRecNum)

        Return intRet

    End Function

    '==============================================================================
    '       機能:   11.移動明細DBへ移動明細バラ行追加
    '       返値:   True=部品テーブル有り False=無し
    '       機能:追加                仮名称:fncAdd移動バラ
    '==============================================================================
    Private Function fncAdd移動バラ(ByVal udtM As clsIDOT.ClsIDOT.Data_M, _
                                      ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        ' Expands a set product into component rows. It loads every set-master entry for the
        ' parent code, looks each component up in the product master for the same store, and
        ' appends a row for each one found. Components that are not found are skipped, yet the
        ' return value is still the full entry count from fncGetAll.
        Dim intRet As Integer           '戻り値用
        Dim blnRet As Boolean
        Dim intI As Integer           'ループ用
        Dim udtMB As clsIDOT.ClsIDOT.Data_M

        '初期化
        udtMB = New clsIDOT.ClsIDOT.Data_M

        '商品セットデータ取り込み
        With gobjSETMF
            ' The set master is keyed by the parent product's own company, store and code.
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
        End With

        ' fncGetAll returns the number of entries, which are then read from mudtSETMF at indexes 1
        ' to that count; zero or a negative value returns at once without adding rows.
        intRet = gobjSETMF.fncGetAll()
        If intRet <= 0 Then
            '試用の場合
            Return intRet
        End If

        For intI = 1 To intRet

            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                ' sub商品_Clear_All resets the shared product object, so each lookup starts from
                ' empty slot 0 keyed by the component JAN.
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intI).mlngJAN
            End With
            blnRet = gobjSYOHN.fnc商品_get()

            If blnRet = True Then

                ' Line, row, staff and status fields come from the parent line. Product attributes
                ' come from the component record, and quantity and prices come from the set-master
                ' entry.
                udtMB.intLine = udtM.intLine
                udtMB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                udtMB.intGYO = udtM.intGYO
                udtMB.intBGYO = gobjSETMF.mudtSETMF(intI).mintGYO
                udtMB.lngTANTO = udtM.lngTANTO
                udtMB.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                udtMB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtMB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                ' intABUMON keeps the parent product's department, while intBUMON takes the
                ' component's own.
                udtMB.intABUMON = udtSYOHN.mintBUMON
                udtMB.lngJAN = gobjSETMF.mudtSETMF(intI).mlngJAN
                udtMB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtMB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                udtMB.decKOSU = gobjSETMF.mudtSETMF(intI).mdecKOSU
                udtMB.decDKIN = gobjSETMF.mudtSETMF(intI).mdecDKIN
                udtMB.decDKINS = gobjSETMF.mudtSETMF(intI).mdecDKINS
                udtMB.decUKIN = gobjSETMF.mudtSETMF(intI).mdecUKIN
                udtMB.decUKINS = gobjSETMF.mudtSETMF(intI).mdecUKINS
                udtMB.decDKEI = udtMB.decKOSU * udtMB.decDKIN
                udtMB.decDKEIS = udtMB.decKOSU * udtMB.decDKINS
                udtMB.decUKEI = udtMB.decKOSU * udtMB.decUKIN
                udtMB.decUKEIS = udtMB.decKOSU * udtMB.decUKINS
                udtMB.intFRKUBN = udtM.intFRKUBN
                udtMB.intSKUBN = udtM.intSKUBN
                udtMB.strMEMO = udtM.strMEMO
                udtMB.intZKOSIN = udtM.intZKOSIN
                udtMB.intNDATE = udtM.intNDATE

                ' Rows are appended to the module-wide list, not linked to the parent except
                ' through intLine.
                mlstBara.Add(udtMB)

            End If

        Next

        Return intRet

    End Function

    '==============================================================================
    '       機能:   4.伝票１回分Insert
    '                            仮名称:fnc移動_1伝票_Insert
    '==============================================================================
    Public Function fnc移動_1伝票_Insert() As Boolean
        ' Writes the collected slip and always empties the lists afterwards, whether or not the
        ' insert succeeded. It returns True only when FncIdotz_Insert_Syori succeeded within three
        ' attempts.
        Dim i As Integer

        '伝票１回分Insert対象のデータを作成
        'M作成
        ReDim gobjIDOTZ.mudtM(mlstM.Count)
        ReDim gobjIDOTZ.mudtMB(mlstBara.Count)
        ' The arrays are sized Count+1 and filled from index 1, so slot 0 stays empty; e.g. 3
        ' lines give a 4-element array with entries in slots 1-3.
        mlstM.CopyTo(gobjIDOTZ.mudtM, 1)
        'Mbara作成
        mlstBara.CopyTo(gobjIDOTZ.mudtMB, 1)
        'キーコピー
        gobjIDOTZ.mudtKey = mudtKey

        With gobjIDOTZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            '配列のMAXデータ件数
            .mintM_udt_Max = gobjIDOTZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjIDOTZ.mudtMB.Length - 1
        End With

        Dim blnRet As Boolean
        '3回までリトライ
        For i = 1 To 3
            '--- Insert処理 ---
            blnRet = gobjIDOTZ.FncIdotz_Insert_Syori
            ' On success the loop exits with i equal to the attempt count, so the log shows 1, 2
            ' or 3.
            If blnRet = True Then Exit For
            ' Leaving on the third failure skips the final wait and keeps i at 3 instead of 4.
            If i = 3 Then Exit For
            '5秒待ち
            System.Threading.Thread.Sleep(5000)
        Next

        '2004.03.04 追加START　-------------------------------
        If blnRet Then
            ' Only a successful insert passes the collected record numbers to fncReWriteFlg_C.
            fncReWriteFlg_C(mlstRecNum)
        Else
            ' A failure adds the detail-line count, not the component-row count, to the
            ' failed-write counter.
            gint書込失敗件数 = gint書込失敗件数 + gobjIDOTZ.mintM_udt_Max
        End If
        ' Logs the outcome, the attempt count and both row counts.
        subPutLog("移動Insert Ret=" & blnRet.ToString & "  リトライ回数=" & i.ToString & _
                  "  明細件数=" & gobjIDOTZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjIDOTZ.mintMB_udt_Max.ToString)
        '2004.03.04 追加 End　--------------------------------

        subClear移動()

        Return blnRet

    End Function

    ''' <summary>
    ''' Linear scan over detail lines only; component rows in mlstBara are not compared.
    ''' </summary>
    Private Function fncCheckSameJAN(ByVal lngJAN As Long) As Boolean

        For i As Integer = 0 To mlstM.Count - 1
            If lngJAN = mlstM(i).lngJAN Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Clears lines, component rows and record numbers; mudtKey is left as is, because the next
    ''' fncAdd移動明細 overwrites it.
    ''' </summary>
    Public Sub subClear移動()
        If mlstM IsNot Nothing Then mlstM.Clear()
        If mlstBara IsNot Nothing Then mlstBara.Clear()
        If mlstRecNum IsNot Nothing Then mlstRecNum.Clear()
    End Sub
End Module
''' <summary>
''' Same collect-then-insert flow for return slips, with supplier validation, tax-class resolution
''' and supplier totals kept in mod仕入.
''' </summary>
Friend Module mod返品
    ''' <summary>
    ''' Return slip key; every fncAdd返品明細 call that passes the supplier and department checks
    ''' overwrites it, so the last such line decides the key.
    ''' </summary>
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)
    ''' <summary>
    ''' Source record numbers in step with mlstM, used to call fncReWriteFlg_C after a successful
    ''' insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    '==============================================================================
    '       機能:   行データから返品明細DBへ返品明細１行追加
    '       返値:   True=部品テーブル有り False=無し
    '       機能:追加                仮名称:fncAdd返品明細
    '==============================================================================
    Public Function fncAdd返品明細(ByVal strRowData() As String, _
                                      ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
        ' Builds one return detail line and appends it with its record number, also feeding the
        ' supplier totals. It returns -2 when the supplier is not found and -3 when the department
        ' is not found, with nothing appended in either case. Otherwise it returns 0 or the
        ' set-master entry count for set class 1.
        Dim blnRet As Boolean           '戻り値用
        Dim intRet As Integer           '戻り値用
        Dim udtM As clsSITZ.ClsSITZ.Data_M
        Dim intSIIRE As Integer         '仕入先
        Dim intKUBN As Integer

        udtM = New clsSITZ.ClsSITZ.Data_M
        intSIIRE = 0
        intRet = 0

        ' A numeric, non-zero supplier field overrides the product's supplier; a blank,
        ' non-numeric or "0" field falls back to udtSYOHN.mintSIIRE.
        If IsNumeric(strRowData(HtFldNum.仕入)) Then
            intSIIRE = CType(strRowData(HtFldNum.仕入), Integer)
        End If

        If intSIIRE = 0 Then
            intSIIRE = udtSYOHN.mintSIIRE
        End If

        ' Class code "50" gives key class 2; every other code gives 1.
        If strRowData(HtFldNum.区分) = "50" Then
            intKUBN = 2
        Else
            intKUBN = 1
        End If

        '仕入先チェック  2003.09.29
        ReDim gobjSIIRE.mudtSIIRE(0)
        ' Single-slot lookup in the shared supplier object; its slot 0 is used later for intHAHOU
        ' and mintTAXCOMP.
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE
        blnRet = gobjSIIRE.fnc仕入先_get()
        If blnRet = False Then
            Return -2
        End If

        '仕入先・部門の課税区分読込 2003.09.29
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 Then
            ' A supplier with mintSOUGAKU=1 forces tax class 1, whatever the product's own class
            ' is.
            udtSYOHN.mintSIRTAX = 1
        Else
            ' Tax class 9 on the product means the class is taken from the product's department
            ' record.
            If udtSYOHN.mintSIRTAX = 9 Then
                '部門
                ReDim gobjBumon.mudtBUMON(0)
                gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                gobjBumon.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
                blnRet = gobjBumon.fnc部門_get()
                If blnRet = False Then
                    ' The department check also returns before the key or any list is touched.
                    Return -3
                End If
                udtSYOHN.mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
            End If
        End If
        '課税区分設定 END 2003.09.29

        With mudtKey
            .intS_DATE = gintPC処理日
            ' The store comes from the 店番 field and the slip number from the 汎用 field; both must
            ' be numeric or CInt throws.
            .intTENPO = CInt(strRowData(HtFldNum.店番))
            .intKUBN = intKUBN

            .intSIIRE = intSIIRE
            .intDDATE = CType("20" & strRowData(HtFldNum.日付), Integer)
            .intDENP = CInt(strRowData(HtFldNum.汎用))
        End With
        gobjSITZ.mlngTANTO = CType(strRowData(HtFldNum.担当), Long)


        ' 1-based line number matching the slot that fnc返品_1伝票_Insert fills from index 1.
        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = udtSYOHN.mintSETKUB
        udtM.intBGYO = 0
        udtM.lngTANTO = gobjSITZ.mlngTANTO
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intTOKUBAI = 0
        udtM.intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU
        udtM.intITAK = udtSYOHN.mintITAK
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX
        udtM.decKOSU = CType(strRowData(HtFldNum.数量), Decimal)
        udtM.decDKIN = udtSYOHN.mdecDKIN
        udtM.decDKINS = udtSYOHN.mdecDKINS
        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS
        udtM.decDKEI = udtM.decKOSU * udtM.decDKIN
        udtM.decDKEIS = udtM.decKOSU * udtM.decDKINS
        udtM.decUKEI = udtM.decKOSU * udtM.decUKIN
        udtM.decUKEIS = udtM.decKOSU * udtM.decUKINS
        udtM.intZKOSIN = 0
        ' The N fields take the base prices and amounts when the resolved tax class is 0, and the
        ' S variants for any other class.
        If udtSYOHN.mintSIRTAX = 0 Then
            udtM.decDKINN = udtM.decDKIN
            udtM.decUKINN = udtM.decUKIN
            udtM.decDKEIN = udtM.decDKEI
            udtM.decUKEIN = udtM.decUKEI
        Else
            udtM.decDKINN = udtM.decDKINS
            udtM.decUKINN = udtM.decUKINS
            udtM.decDKEIN = udtM.decDKEIS
            udtM.decUKEIN = udtM.decUKEIS
        End If
        udtM.intchkDelete = 0

        '事前準備
        Select Case udtSYOHN.mintSETKUB
            ' As with transfers, only set class 1 produces component rows.
            Case 9
            Case 1
                intRet = fncAdd返品バラ(udtM, udtSYOHN)

            Case 2
        End Select

        ' Negative results come only from checks made before any row is added, so all lists stay
        ' consistent.
        If intRet < 0 Then Return intRet

        mlstM.Add(udtM)
        ' The line is also passed to mod仕入.subAdd仕入合計 with the supplier's mintTAXCOMP;
        ' fnc返品_1伝票_Insert later calls mod仕入.subClearT.
        mod仕入.subAdd仕入合計(udtM, udtSYOHN, gobjSIIRE.mudtSIIRE(0).mintTAXCOMP)
        mlstRecNum.Add(glngNowRecNum)

        Return intRet

    End Function

    '==============================================================================
    '       機能:   11.返品明細DBへ返品明細バラ行追加
    '       返値:   True=部品テーブル有り False=無し
    '       機能:追加                仮名称:fncAdd返品バラ
    '==============================================================================
    Private Function fncAdd返品バラ(ByVal udtM As clsSITZ.ClsSITZ.Data_M, _
                                      ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        ' Same expansion as fncAdd移動バラ, using return-line fields; the return value is again the
        ' set-master entry count, including components that were not found.
        Dim blnRet As Boolean           '戻り値用
        Dim intRet As Integer           '戻り値用
        Dim intI As Integer           'ループ用
        Dim udtMB As clsSITZ.ClsSITZ.Data_M

        '初期化
        udtMB = New clsSITZ.ClsSITZ.Data_M

        '商品セットデータ取り込み
        With gobjSETMF
            ' The set master is keyed by the parent product's company, store and code.
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
        End With

        ' Zero or a negative count returns before the loop, so no component rows are added.
        intRet = gobjSETMF.fncGetAll()
        If intRet <= 0 Then
            '試用の場合
            Return intRet
        End If

        ' Set-master entries are read from index 1 to the count.
        For intI = 1 To intRet

            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intI).mlngJAN
            End With
            blnRet = gobjSYOHN.fnc商品_get()

            If blnRet = True Then

                ' Component rows take the parent's line number, staff and payment method
                ' (intHAHOU); the set-master entry supplies the row number, quantity and prices.
                udtMB.intLine = udtM.intLine
                udtMB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                udtMB.intBGYO = gobjSETMF.mudtSETMF(intI).mintGYO
                udtMB.lngTANTO = udtM.lngTANTO
                udtMB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtMB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                udtMB.lngJAN = gobjSETMF.mudtSETMF(intI).mlngJAN
                udtMB.intTOKUBAI = 0
                udtMB.intHAHOU = udtM.intHAHOU
                udtMB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtMB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                udtMB.decKOSU = gobjSETMF.mudtSETMF(intI).mdecKOSU
                udtMB.decDKIN = gobjSETMF.mudtSETMF(intI).mdecDKIN
                udtMB.decDKINS = gobjSETMF.mudtSETMF(intI).mdecDKINS
                udtMB.decUKIN = gobjSETMF.mudtSETMF(intI).mdecUKIN
                udtMB.decUKINS = gobjSETMF.mudtSETMF(intI).mdecUKINS
                udtMB.decDKEI = udtMB.decKOSU * udtMB.decDKIN
                udtMB.decDKEIS = udtMB.decKOSU * udtMB.decDKINS
                udtMB.decUKEI = udtMB.decKOSU * udtMB.decUKIN
                udtMB.decUKEIS = udtMB.decKOSU * udtMB.decUKINS
                udtMB.intZKOSIN = 0
                ' The net fields follow the parent's resolved tax class, not the component's own
                ' intTAXKUBN.
                If udtSYOHN.mintSIRTAX = 0 Then
                    udtMB.decDKINN = udtMB.decDKIN
                    udtMB.decUKINN = udtMB.decUKIN
                    udtMB.decDKEIN = udtMB.decDKEI
                    udtMB.decUKEIN = udtMB.decUKEI
                Else
                    udtMB.decDKINN = udtMB.decDKINS
                    udtMB.decUKINN = udtMB.decUKINS
                    udtMB.decDKEIN = udtMB.decDKEIS
                    udtMB.decUKEIN = udtMB.decUKEIS
                End If
                udtMB.intchkDelete = 0

                mlstBara.Add(udtMB)

            End If

        Next

        ' Returns the set-master entry count, not the number of rows appended.
        Return intRet

    End Function


    '==============================================================================
    '       機能:   4.伝票１回分Insert
    '                            仮名称:fnc返品_1伝票_Insert
    '==============================================================================
    Public Function fnc返品_1伝票_Insert() As Boolean
        ' Writes the collected return slip with up to three attempts five seconds apart. It then
        ' clears the supplier totals and the lists whether or not it succeeded, and returns the
        ' insert result.
        Dim i As Integer

        '伝票１回分Insert対象のデータを作成
        'M作成
        ReDim gobjSITZ.mudtM(mlstM.Count)
        ReDim gobjSITZ.mudtMB(mlstBara.Count)
        ' The arrays are sized Count+1 and filled from index 1, leaving slot 0 empty; the Max
        ' values below therefore equal the row counts.
        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        'Mbara作成
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)
        'キーコピー
        gobjSITZ.mudtKey = mudtKey

        With gobjSITZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            '配列のMAXデータ件数
            .mintM_udt_Max = gobjSITZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1
        End With

        Dim blnRet As Boolean

        '3回までリトライ
        For i = 1 To 3
            '--- Insert処理 ---
            blnRet = gobjSITZ.FncSITZ_Insert_Syori
            ' On success the loop exits with i equal to the attempt count that is logged below.
            If blnRet = True Then Exit For
            If i = 3 Then Exit For
            '5秒待ち
            System.Threading.Thread.Sleep(5000)
        Next
        '2004.02.24 追加START　--------------------------
        If blnRet Then
            ' Only a successful insert passes the collected record numbers to fncReWriteFlg_C.
            fncReWriteFlg_C(mlstRecNum)
        Else
            ' A failure adds the detail-line count to the failed-write counter; the lines are
            ' discarded anyway when the lists are cleared.
            gint書込失敗件数 = gint書込失敗件数 + gobjSITZ.mintM_udt_Max
        End If
        subPutLog("返品Insert Ret=" & blnRet.ToString & "  リトライ回数=" & i.ToString & _
                  "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)
        '2004.02.24 追加 End　--------------------------

        mod仕入.subClearT()
        ' The supplier totals are cleared before the lists, so the next slip starts from zero.
        subClear返品()

        Return blnRet

    End Function

    '==============================================================================
    '       機能:   MATE2 の返品明細１行追加（fncAdd返品明細 の行に品番・色・サイズ等を加える）
    '==============================================================================
    Public Function fncAdd返品明細Mate2(ByVal strRowData() As String, _
                                      ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
        ' Adds the base return line first; on a negative result nothing was appended, so no
        ' attributes are filled in.
        Dim intRet As Integer = fncAdd返品明細(strRowData, udtSYOHN)
        If intRet < 0 Then Return intRet

        ' On success fncAdd返品明細 appended the line last, so the final element is the one just
        ' built.
        Dim udtM As clsSITZ.ClsSITZ.Data_M = mlstM(mlstM.Count - 1)
        With udtM
            .strHINBAN = udtSYOHN.mstrHINBAN
            .intCOLONO = udtSYOHN.mintCOLONO
            .intSIZENO = udtSYOHN.mintSIZENO
            .intKISETU = udtSYOHN.mintKISETU
            .intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
            .intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
            .intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
            .intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
            .intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
            .intKIKAKCD6 = udtSYOHN.mintKIKAKCD6
            .intHINKUBN1 = udtSYOHN.mintHINKUBN1
            .intHINKUBN2 = udtSYOHN.mintHINKUBN2
            .intGENKA = udtSYOHN.mintGENKA
            .intPRES = udtSYOHN.mintPRES
            .strNAME = udtSYOHN.mstrNM
            ' The color name is cut to 10 bytes; the size name depends on the line's department.
            .strCOLONAME = fncTrimByteSize(fncGetNM_MyTable(gdtbCOLOR, .intCOLONO), 10)
            .strSIZENAME = fncGetSIZE_NM(0, .intSIZENO, .intBUMON)
            .strHINKUBNNM = fncGet品番区分名称(.intHINKUBN1, .intHINKUBN2)
            .strKISETUNM = fncGetNM_MyTable(gdtb季節, .intKISETU)
            ' intSIRTAX copies intTAXKUBN, which holds the tax class resolved in fncAdd返品明細.
            .intSIRTAX = .intTAXKUBN
        End With
        ' The changed copy is written back so the list holds the added fields. mod仕入.subAdd仕入合計
        ' already received the line before these fields were filled in.
        mlstM(mlstM.Count - 1) = udtM

        Return intRet
    End Function

    '==============================================================================
    '       機能:   MATE2 の返品伝票１回分Insert（明細は fncAdd返品明細Mate2 で同じ一覧に溜まる）
    '==============================================================================
    Public Function fnc返品Mate2_1伝票_Insert() As Boolean
        ' Mate2 lines sit in the same lists, so the ordinary return insert writes them.
        Return fnc返品_1伝票_Insert()
    End Function

    ''' <summary>
    ''' Clears lines, component rows and record numbers; supplier totals are cleared separately by
    ''' mod仕入.subClearT.
    ''' </summary>
    Public Sub subClear返品()
        If mlstM IsNot Nothing Then mlstM.Clear()
        If mlstBara IsNot Nothing Then mlstBara.Clear()
        If mlstRecNum IsNot Nothing Then mlstRecNum.Clear()
    End Sub
End Module
