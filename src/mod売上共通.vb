' Builds sales records from parsed text fields and writes them through the shared sales object
' gobjURTZ. fncSetMeisaiData turns one detail record into a Data_M line, filling its attributes
' from the product master, or from the department master when the JAN is 0. fncAdd売上バラ expands a
' set product into component lines. subSetGoukeiData appends a totals record, and the first one
' also fills gobjURTZ's header key. subCheckExistsInsert then copies the three lists into gobjURTZ
' arrays. It either inserts everything or only the header row (through fncMakeInsertSQL and
' fncInsertT), logs the outcome and empties the lists. All steps share global master objects whose
' contents each call overwrites, so the order of calls matters.
Option Strict Off

Imports System.Data.OracleClient
Module mod売上共通

    '''-------------------------------------------------------------------------------
    ''' <summary>
    '''     明細Parts 設定</summary>
    ''' <param name="strFields"></param>
    ''' <remarks></remarks>
    '''-------------------------------------------------------------------------------
    Public Function fncSetMeisaiData(ByVal strFields() As String, _
                                     ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As Boolean

        ' Appends one detail line to lstM. Its intLine is lstM.Count + 1, so lines are numbered
        ' from 1 in the order of calls. Fields from the record give quantities, selling amounts
        ' and keys. The master lookup supplies supplier, maker, unit prices and item attributes.
        ' Every CInt, CLng and CDec call throws on a field that is not numeric, and nothing here
        ' catches it.
        Dim blnRet As Boolean
        Dim blnName As Boolean
        Dim lngJAN As Long
        Dim udtM As clsURTZ.ClsURTZ.Data_M
        udtM = New clsURTZ.ClsURTZ.Data_M
        lngJAN = CLng(strFields(Field_M.JAN))

        ' Shrinks the department buffer to a single element at index 0, discarding whatever an
        ' earlier lookup left there, before the key is set.
        ReDim gobjBumon.mudtBUMON(0)
        ' A JAN of 0 marks a sale rung up by department. Tax, department and ITAK then come from
        ' the department master instead of a product. The JAN field must be numeric or CLng throws.
        If lngJAN = 0 Then
            '部門でオーダー
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = CInt(strFields(Field_M.BUMON))
            ' On this path the department lookup, not the product lookup, decides the function's
            ' result.
            blnRet = gobjBumon.fnc部門_get

            '商品マスタ設定
            gobjSYOHN.sub商品_Clear_All()
            ' Only tax, department and ITAK are copied. Every other product field keeps whatever
            ' sub商品_Clear_All left, and the detail line later reads those fields, including the
            ' unit prices.
            With gobjSYOHN
                .mudtSYOHN(0).mintURITAX = gobjBumon.mudtBUMON(0).mintURITAX
                .mudtSYOHN(0).mintBUMON = gobjBumon.mudtBUMON(0).mintCD
                .mudtSYOHN(0).mintITAK = gobjBumon.mudtBUMON(0).mintIKUBN
            End With
        Else
            '商品マスタ取得
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                ' The product is looked up by company, store from the TENPO field, and JAN.
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = CInt(strFields(Field_M.TENPO))
                .mudtSYOHN(0).mlngCD = lngJAN
                blnRet = gobjSYOHN.fnc商品_get
            End With
        End If

        '明細に設定
        udtM.intLine = lstM.Count + 1

        '取得した商品マスタを設定
        udtM.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
        udtM.intGYO = CInt(strFields(Field_M.GYO))
        udtM.intBGYO = 0    '商品とは別行

        udtM.lngTANTO = CInt(strFields(Field_M.TANTO))
        udtM.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
        udtM.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
        udtM.intBUMON = CInt(strFields(Field_M.BUMON))
        udtM.intKYKSU = CInt(strFields(Field_M.KYKSU))

        '過去の値(未使用:クエリ-時に使用)
        udtM.lngJan_Old = 0
        udtM.decZKOSU_Old = 0
        udtM.decZDKEI_Old = 0
        udtM.decZUKEI_Old = 0

        udtM.lngJAN = CLng(strFields(Field_M.JAN))
        udtM.intMIX = CInt(strFields(Field_M.MIX))
        udtM.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
        udtM.intTOKUBAI = CInt(strFields(Field_M.TOKUBAI))
        udtM.intTAXKUBN = CInt(strFields(Field_M.TAXKUBN))
        udtM.decKOSU = CDec(strFields(Field_M.KOSU))

        '実績値
        udtM.decDKIN = gobjSYOHN.mudtSYOHN(0).mdecDKIN
        udtM.decDKINS = gobjSYOHN.mudtSYOHN(0).mdecDKINS
        udtM.decUKIN = gobjSYOHN.mudtSYOHN(0).mdecUKIN
        udtM.decUKINS = gobjSYOHN.mudtSYOHN(0).mdecUKINS

        udtM.decURKIN = CDec(strFields(Field_M.URKIN))
        udtM.decURKINS = CDec(strFields(Field_M.URKINS))
        ' Cost and retail totals are master unit prices times the record's quantity, e.g. DKIN 120
        ' and KOSU 3 give DKEI 360. The tax-suffixed variants follow the same rule.
        udtM.decDKEI = udtM.decDKIN * udtM.decKOSU
        udtM.decDKEIS = udtM.decDKINS * udtM.decKOSU
        udtM.decUKEI = udtM.decUKIN * udtM.decKOSU
        udtM.decUKEIS = udtM.decUKINS * udtM.decKOSU

        ' Example: UKIN 500 and KOSU 2 give UKEI 1000. With URKEI 900 and NEBKS 100, URKEN stays
        ' 900. With NEBKS 0, URKEN becomes 1000 instead.
        udtM.decURKEN = CDec(strFields(Field_M.URKEI))
        If CDec(strFields(Field_M.NEBKS)) = 0 Then
            udtM.decURKEN = udtM.decUKEI
        End If
        udtM.decURKES = CDec(strFields(Field_M.URKEIS))
        udtM.intNKUBN = CInt(strFields(Field_M.NKUBN))
        ' The discount is derived after URKEN may have been replaced, so a record with NEBKS 0
        ' always gets NEBK 0. In the example above NEBK is 1000 - 900 = 100 otherwise. Moving this
        ' above the NEBKS test would change that result.
        udtM.decNEBK = udtM.decUKEI - udtM.decURKEN
        udtM.decNEBKS = CDec(strFields(Field_M.NEBKS))
        udtM.decSKEIANBN = CDec(strFields(Field_M.SKEIANBN))
        udtM.decMIXANBN = CDec(strFields(Field_M.MIXANBN))
        udtM.decTAXANBN = CDec(strFields(Field_M.TAXANBN))

        '消化率・消化点・更新時間
        udtM.intKYKSO = CDec(strFields(Field_M.KYKSO))
        ' Both fields are filled from the KYKSO field.
        udtM.intKYKSO1 = CInt(strFields(Field_M.KYKSO))
        udtM.intUTIME = CInt(strFields(Field_M.UTIME))
        udtM.intZKOSIN = 0

        '実績より設定
        udtM.strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN          ' 品番:７桁ロット 2003/10/02
        udtM.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO          ' カラーコード  2004/02/23
        udtM.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO          ' サイズコード
        udtM.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU          ' 季節        2005/06/10
        udtM.intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1      ' 規格１      2005/06/10
        udtM.intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2      ' 規格2       2005/06/10
        udtM.intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3      ' 規格3       2005/06/10
        udtM.intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4      ' 規格4       2005/06/10
        udtM.intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5      ' 規格5       2005/06/10
        udtM.intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6      ' 規格6       2005/06/10
        udtM.intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1      ' 品区分1     2005/06/10
        udtM.intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2      ' 品区分2     2005/06/10
        udtM.intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA            ' 原価総区分   '05/08/27
        udtM.intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES              ' プレスフラグ '05/09/04

        udtM.intJAN_Flag = 0
        udtM.strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM

        ' Colour and size names are only resolved when gintIniMATE is not 1. Otherwise strCOLONAME
        ' and strSIZENAME keep their defaults.
        If gintIniMATE <> 1 Then                                 'add by 2004/02/23
            '色名 取得
            gobjSName.subその他名_Clear_All()
            With gobjSName
                .mintKaisya = gintIni会社
                ' The main key is 8 and the sub key is the product's colour number; this pair is
                ' what fncSname_Check checks.
                .mintMain = 8
                .mlngSub = gobjSYOHN.mudtSYOHN(0).mintCOLONO

            End With

            blnName = gobjSName.fncSname_Check
            If blnName = True Then
                ' The colour name comes from the gdtbCOLOR table by intCOLONO, and only once
                ' fncSname_Check has passed.
                udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtM.intCOLONO)
            End If

            'サイズ名 取得
            ReDim gobjBumon.mudtBUMON(0)
            ' This resets the department key again for the size name lookup. It uses the same
            ' department as the BUMON field.
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = CInt(strFields(Field_M.BUMON))

            blnName = gobjBumon.fnc部門_get
            If blnName = True Then
                ' The size name is resolved from the department's size class together with the
                ' line's size number.
                udtM.strSIZENAME = fncGetSIZE_NM(gobjBumon.mudtBUMON(0).mintSIZEKUBN, udtM.intSIZENO, 0)
            End If 'add end 2004/06/18
        End If

        udtM.intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

        lstM.Add(udtM)

        ' The result is the product lookup, or the department lookup for a JAN of 0; the colour
        ' and size name lookups do not change it. The line is added to lstM whatever the result.
        Return blnRet
    End Function

    '''-------------------------------------------------------------------------------
    ''' <summary>
    '''     売上バラ 設定</summary>
    ''' <param name="udtM"></param>
    ''' <param name="lstBara"></param>
    ''' <param name="intTenpo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '''-------------------------------------------------------------------------------
    Public Function fncAdd売上バラ(ByVal udtM As clsURTZ.ClsURTZ.Data_M, _
                                    ByRef lstBara As List(Of clsURTZ.ClsURTZ.Data_M), _
                                    ByVal intTenpo As Integer) As Integer

        ' Looks up set components for udtM's JAN in gobjSETMF and appends one line to lstBara for
        ' each component whose product lookup succeeds. It returns fncGetAll's count, so
        ' components that fail the lookup are still counted. A result of 0 or below means no set,
        ' and nothing is added.
        Dim blnRet As Boolean
        Dim intCnt, intAryMax As Integer
        Dim udtMB As clsURTZ.ClsURTZ.Data_M
        udtMB = New clsURTZ.ClsURTZ.Data_M

        '化粧セット存在チェック
        intCnt = 0
        With gobjSETMF
            .mintKaisya = gintIni会社
            .mintTenpo = intTenpo
            .mlngCd = udtM.lngJAN
        End With
        ' fncGetAll fills mudtSETMF; the loop below reads it from index 1 up to the returned
        ' count.
        intAryMax = gobjSETMF.fncGetAll()
        If intAryMax <= 0 Then
            Return intAryMax
        End If

        ' Each pass overwrites gobjSYOHN, so after the loop the product master holds the last
        ' component, not the parent product.
        For intCnt = 1 To intAryMax
            '商品マスタ取得
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = intTenpo
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intCnt).mlngJAN
                blnRet = gobjSYOHN.fnc商品_get
            End With

            If blnRet Then
                ' Components keep the parent's line number, which ties them to that detail line.
                ' BGYO carries the component's own row number from the set master.
                udtMB.intLine = udtM.intLine
                udtMB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB          '取得した商品マスタを設定
                udtMB.intBGYO = gobjSETMF.mudtSETMF(intCnt).mintGYO         '明細Ｐのデータを設定
                udtMB.lngTANTO = udtM.lngTANTO
                udtMB.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE          '取得した商品マスタを設定
                udtMB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER          '取得した商品マスタを設定
                udtMB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON           '取得した商品マスタを設定
                udtMB.intKYKSU = 1

                udtMB.lngJAN = gobjSETMF.mudtSETMF(intCnt).mlngJAN
                udtMB.intMIX = 0
                udtMB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK         '取得した商品マスタを設定
                udtMB.intTOKUBAI = 0
                ' The tax class comes from the component's product master URITAX, not from the
                ' parent record.
                udtMB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintURITAX    '取得した商品マスタを設定
                udtMB.decKOSU = gobjSETMF.mudtSETMF(intCnt).mdecKOSU

                '実績値
                udtMB.decDKIN = gobjSETMF.mudtSETMF(intCnt).mdecDKIN
                udtMB.decDKINS = gobjSETMF.mudtSETMF(intCnt).mdecDKINS
                udtMB.decUKIN = gobjSETMF.mudtSETMF(intCnt).mdecUKIN
                udtMB.decUKINS = gobjSETMF.mudtSETMF(intCnt).mdecUKINS

                ' The selling price equals the retail price, so components carry no discount. E.g.
                ' UKIN 300 and KOSU 2 give UKEI 600 and URKEN 600.
                udtMB.decURKIN = udtMB.decUKIN
                udtMB.decURKINS = udtMB.decUKINS
                udtMB.decDKEI = udtMB.decDKIN * udtMB.decKOSU
                udtMB.decDKEIS = udtMB.decDKINS * udtMB.decKOSU
                udtMB.decUKEI = udtMB.decUKIN * udtMB.decKOSU
                udtMB.decUKEIS = udtMB.decUKINS * udtMB.decKOSU
                udtMB.decURKEN = udtMB.decURKIN * udtMB.decKOSU
                udtMB.decURKES = udtMB.decURKINS * udtMB.decKOSU

                '仮）納品日・按分額０
                udtMB.intNKUBN = 0
                udtMB.decNEBK = 0
                udtMB.decNEBKS = 0

                udtMB.decSKEIANBN = 0
                udtMB.decMIXANBN = 0
                udtMB.decTAXANBN = 0

                '消化率(区分)・消化点(時間)・更新時間
                udtMB.intKYKSO = 0
                udtMB.intKYKSO1 = 0
                ' The component shares the parent's update time.
                udtMB.intUTIME = udtM.intUTIME
                udtMB.intZKOSIN = 0

                udtMB.intchkDelete = 0
                lstBara.Add(udtMB)
            End If
        Next

        Return intAryMax

    End Function

    '''-------------------------------------------------------------------------------
    ''' <summary>
    '''     合計Parts 設定</summary>
    ''' <param name="strFields"></param>
    ''' <remarks></remarks>
    '''-------------------------------------------------------------------------------
    Public Sub subSetGoukeiData(ByVal strFields() As String, _
                                ByVal lstT As List(Of clsURTZ.ClsURTZ.Data_T))

        ' Adds one totals record to lstT. intGYO is the list count before the add, so the first
        ' record gets 0 and the second gets 1.
        Dim udtT As clsURTZ.ClsURTZ.Data_T
        udtT = New clsURTZ.ClsURTZ.Data_T

        '合計行数の設定
        udtT.intGYO = lstT.Count

        '合計データを設定
        '　１．ヘッダＰのデータを設定
        '　２．最初のWriteの時にHULLのデータを設定

        udtT.lngTANTO = CLng(strFields(Field_G.TANTO))
        ' Totals records carry their values in fields TANTO to DATA13. Header key fields S_DATE to DENP are read
        ' only for the first totals record.
        udtT.intKYKSO = CInt(strFields(Field_G.KYKSO))
        udtT.intUTIME = CInt(strFields(Field_G.UTIME))

        udtT.intDKUBN = CInt(strFields(Field_G.DKUBN))
        udtT.DecDATA1 = CDec(strFields(Field_G.DATA1))
        udtT.DecDATA2 = CDec(strFields(Field_G.DATA2))
        udtT.DecDATA3 = CDec(strFields(Field_G.DATA3))
        udtT.DecDATA4 = CDec(strFields(Field_G.DATA4))
        udtT.DecDATA5 = CDec(strFields(Field_G.DATA5))
        udtT.DecDATA6 = CDec(strFields(Field_G.DATA6))
        udtT.DecDATA7 = CDec(strFields(Field_G.DATA7))
        udtT.DecDATA8 = CDec(strFields(Field_G.DATA8))
        udtT.DecDATA9 = CDec(strFields(Field_G.DATA9))
        udtT.DecDATA10 = CDec(strFields(Field_G.DATA10))
        udtT.DecDATA11 = CDec(strFields(Field_G.DATA11))
        udtT.DecDATA12 = CDec(strFields(Field_G.DATA12))
        udtT.DecDATA13 = CDec(strFields(Field_G.DATA13))
        ' Both memos are a single space rather than empty; fncMakeInsertSQL writes them as quoted
        ' text.
        udtT.strMEMO1 = " "
        udtT.strMEMO2 = " "

        ' Adding first and then testing for a count of 1 is what restricts the header setup below
        ' to the first totals record of a slip.
        lstT.Add(udtT)

        '合計行がない場合はヘッダＰを設定
        If lstT.Count = 1 Then
            With gobjURTZ.mudtKey
                .intS_DATE = CInt(strFields(Field_G.S_DATE))
                .intTENPO = CInt(strFields(Field_G.TENPO))
                .intREGNO = CInt(strFields(Field_G.REGNO))
                .intKUBN = CInt(strFields(Field_G.KUBN))
                .lngCCD = CLng(strFields(Field_G.CCD))
                ' The company must be set before fncGetByCCD runs.
                gobjKmf.mintKaisya = gintIni会社
                ' AndAlso skips the lookup for a CCD of 0 or below. The customer code is then the
                ' CCD itself, as it is when the lookup fails. E.g. CCD 0 gives KYAKU 0. A positive
                ' CCD found in the master gives the master's mlngCD.
                If 0 < .lngCCD AndAlso gobjKmf.fncGetByCCD(.lngCCD) = True Then
                    .lngKYAKU = gobjKmf.mudtKMF(0).mlngCD
                Else
                    .lngKYAKU = .lngCCD
                End If
                .intDDATE = CInt(strFields(Field_G.DDATE))
                .intDENP = CInt(strFields(Field_G.DENP))
            End With

        End If

    End Sub

    '''-------------------------------------------------------------------------------
    ''' <summary>
    '''     存在チェック処理</summary>
    ''' <param name="strFileForLog">logメッセージ編集用ファイル名</param>
    ''' <param name="lstM"></param>
    ''' <param name="lstBara"></param>
    ''' <param name="lstT"></param>
    ''' <param name="blnOnly_T">★true Updateの場合 eg.MT0104、MT0106で呼ばれる場合(URTZTのみ）</param>
    ''' <remarks></remarks>
    '''-------------------------------------------------------------------------------
    Public Sub subCheckExistsInsert(ByVal strFileForLog As String, _
                                ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M), _
                                ByVal lstBara As List(Of clsURTZ.ClsURTZ.Data_M), _
                                ByVal lstT As List(Of clsURTZ.ClsURTZ.Data_T), _
                                Optional ByVal blnOnly_T As Boolean = False)

        ' Writes the collected lists as one slip. It runs after all detail, set and totals records
        ' of the slip have been added and after the header key is set. A slip already found by
        ' FncURTZ_Check is not written again. The outcome is logged and shown on frmMT0103, and
        ' the three lists are cleared whatever happened.
        Dim blnRet As Boolean
        Dim strLogErr As String = ""
        Dim strLogSQL As String = ""
        Dim strSQL As String
        blnRet = False

        'データ件数分の配列を確保
        ReDim gobjURTZ.mudtM(lstM.Count)     '2002/04/15
        ReDim gobjURTZ.mudtMB(lstBara.Count) '2002/04/15
        ReDim gobjURTZ.mudtT(lstT.Count)     '2002/04/15

        'Listの配列を設定(isnsert用)
        lstM.CopyTo(gobjURTZ.mudtM, 1)
        lstBara.CopyTo(gobjURTZ.mudtMB, 1)
        lstT.CopyTo(gobjURTZ.mudtT, 1)

        '出力クラスの設定
        With gobjURTZ
            .mintTNMTNO = gintIni端末
            ' The operator for the whole slip is taken from the last totals record.
            .mlngTANTO = gobjURTZ.mudtT(lstT.Count).lngTANTO
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            '最大数 = UBound
            .mintM_udt_Max = gobjURTZ.mudtM.Length() - 1
            .mintMB_udt_Max = gobjURTZ.mudtMB.Length() - 1
            .mintT_udt_Max = gobjURTZ.mudtT.Length() - 1
            .mintM_Raed_Max = 0
        End With

        'チェック処理
        If 0 = gobjURTZ.FncURTZ_Check(False) Then
            'URTZT存在ｾ不在
            'Insert処理
            If blnOnly_T Then
                ' This path writes only the header table from lstT(0) and the header key; mudtM
                ' and mudtMB are filled but not inserted.
                strSQL = fncMakeInsertSQL(lstT)
                ' Success requires exactly one affected row. fncInsertT returns -1 when the
                ' statement throws.
                If fncInsertT(strSQL) = 1 Then      ' 最低でも1件のみBI2002/04/28
                    blnRet = True
                End If
            Else
                blnRet = gobjURTZ.FncURTZ_Insert_Syori
            End If

            '成否結果の設定
            If blnRet = True Then
                'Log出力用文言設定
                strLogSQL = "○売上 書込成功。"
                ' The slip number, register number and source file identify the slip in the log,
                ' whichever branch runs.
                strLogErr = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                            "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                            "    ﾌｧｲﾙ名=" & strFileForLog
            Else
                'Log出力用文言設定
                strLogSQL = "●売上 書込失敗。"
                strLogErr = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                            "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                            "    ﾌｧｲﾙ名=" & strFileForLog
            End If
        Else
            'URTZT存在ｾ存在
            'ﾃﾞｰﾀ対象外（商品マスタ不在・Insertのみ）
            'エラーログ
            'Log出力用文言設定
            strLogSQL = "●売上 既に存在。"
            ' An existing slip is neither inserted nor updated here; it is only logged.
            strLogErr = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                        "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                        "    ﾌｧｲﾙ名=" & strFileForLog
        End If
        'Log出力
        Call subPutLog(strLogSQL & strLogErr)

        'フォームサマリに表示 
        With frmMT0103
            ' The form summary shows the last processed slip, since each call overwrites these
            ' labels.
            .lblDenp.Text = gobjURTZ.mudtKey.intDENP.ToString
            .lblRegNo.Text = gobjURTZ.mudtKey.intREGNO.ToString
            .lblUriFile.Text = strFileForLog
            .lblUriResult.Text = strLogSQL
        End With

        'List配列のクリア
        lstM.Clear()
        lstBara.Clear()
        lstT.Clear()

    End Sub

    ''' <summary>
    ''' Insert文作成（売上ヘッダ）
    ''' </summary>
    ''' <returns>Insert文</returns>
    ''' <remarks></remarks>
    Private Function fncMakeInsertSQL(ByVal lstT As List(Of clsURTZ.ClsURTZ.Data_T)) As String

        ' Builds one literal INSERT for the header table. The 36 column names and the 36 values
        ' must stay in the same order, so a column added or moved needs a matching change in both
        ' lists. Header keys come from gobjURTZ.mudtKey, and the totals come from the first record
        ' in lstT only.
        Dim strSQL As String = ""

        strSQL += " INSERT   INTO  URTZT  ( "
        strSQL += "  KAISYA  "
        strSQL += " ,S_DATE  "
        strSQL += " ,TENPO   "
        strSQL += " ,REGNO   "
        strSQL += " ,KUBN    "
        strSQL += " ,KYAKU   "
        strSQL += " ,CCD     "
        strSQL += " ,DDATE   "
        strSQL += " ,DENP    "
        strSQL += " ,GYO     "
        strSQL += " ,TANTO   "
        strSQL += " ,KYKSO   "
        strSQL += " ,UTIME   "
        strSQL += " ,DKUBN   "
        strSQL += " ,DATA1   "
        strSQL += " ,DATA2   "
        strSQL += " ,DATA3   "
        strSQL += " ,DATA4   "
        strSQL += " ,DATA5   "
        strSQL += " ,DATA6   "
        strSQL += " ,DATA7   "
        strSQL += " ,DATA8   "
        strSQL += " ,DATA9   "
        strSQL += " ,DATA10  "
        strSQL += " ,DATA11  "
        strSQL += " ,DATA12  "
        strSQL += " ,DATA13  "
        strSQL += " ,MEMO1         "
        strSQL += " ,MEMO2         "
        strSQL += " ,SETDATE       "
        strSQL += " ,HENDATE       "
        strSQL += " ,DELDATE       "
        strSQL += " ,KOSDATE       "
        strSQL += " ,KOSTIME       "
        strSQL += " ,TNMTNO        "
        strSQL += " ,PGMID         "
        strSQL += "     )  Values (  "

        With gobjURTZ
            strSQL += "   " & gintIni会社
            strSQL += " , " & .mudtKey.intS_DATE.ToString
            strSQL += " , " & .mudtKey.intTENPO.ToString
            strSQL += " , " & .mudtKey.intREGNO.ToString
            strSQL += " , " & .mudtKey.intKUBN.ToString
            strSQL += " , " & .mudtKey.lngKYAKU.ToString
            strSQL += " , " & .mudtKey.lngCCD.ToString
            strSQL += " , " & .mudtKey.intDDATE.ToString
            strSQL += " , " & .mudtKey.intDENP.ToString
            ' GYO is written as the constant 1, regardless of how many totals records were
            ' collected.
            strSQL += " , 1"    'GYO
            With lstT(0)
                strSQL += " , " & .lngTANTO.ToString
                strSQL += " , " & .intKYKSO.ToString
                strSQL += " , " & .intUTIME.ToString
                strSQL += " , " & .intDKUBN.ToString
                strSQL += " , " & .DecDATA1.ToString
                strSQL += " , " & .DecDATA2.ToString
                strSQL += " , " & .DecDATA3.ToString
                strSQL += " , " & .DecDATA4.ToString
                strSQL += " , " & .DecDATA5.ToString
                strSQL += " , " & .DecDATA6.ToString
                strSQL += " , " & .DecDATA7.ToString
                strSQL += " , " & .DecDATA8.ToString
                strSQL += " , " & .DecDATA9.ToString
                strSQL += " , " & .DecDATA10.ToString
                strSQL += " , " & .DecDATA11.ToString
                strSQL += " , " & .DecDATA12.ToString
                strSQL += " , " & .DecDATA13.ToString
                ' Doubling single quotes keeps the memo text inside its SQL string literal.
                strSQL += " , '" & Replace(.strMEMO1, "'", "''") & "'"
                strSQL += " , '" & Replace(.strMEMO2, "'", "''") & "'"
            End With
            ' Dates and times are written as plain numbers, e.g. a time of 9:05:07 becomes 090507,
            ' which the database reads as 90507.
            strSQL += " , " & Format(Today, "yyyyMMdd")  'SETDATE 
            ' A new row gets 0 for both HENDATE and DELDATE.
            strSQL += " , 0 "                           'HENDATE,DELDATE
            strSQL += " , 0 "
            strSQL += " , " & Format(Today, "yyyyMMdd")  'KOSDATE 
            strSQL += " , " & Format(Now, "HHmmss")     'KOSTIME 
            strSQL += " , " & gintIni端末.ToString     'TNMTNO
            strSQL += " , '" & Replace(gstrPGMID, "'", "''") & "'"                           'PGMID 
        End With
        strSQL += "     ) "

        Return strSQL

    End Function

    ''' <summary>
    ''' 売上ヘッダTの新規登録処理
    ''' </summary>
    ''' <param name="strSQL">SQL</param>
    ''' <returns>処理件数（異常時は-1）</returns>
    ''' <remarks></remarks>
    Private Function fncInsertT(ByVal strSQL As String) As Integer

        '------------------------------------------------------------------
        '   Insert処理
        '------------------------------------------------------------------
        Dim objCom As New OracleCommand
        ' Returns the affected row count from ExecuteNonQuery, or -1 if anything throws. A closed
        ' mcnnMate connection throws too and ends up as -1. On failure the SQL text is logged and
        ' the exception itself is not rethrown.
        Dim intRet As Integer = -1
        Try
            With objCom
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
            End With
            intRet = objCom.ExecuteNonQuery
        Catch ex As Exception
            Call gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
        End Try
        Return intRet

    End Function


End Module
