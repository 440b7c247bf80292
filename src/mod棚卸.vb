''' <summary>
''' Builds stocktake rows from handheld input and writes them as one slip. Each call to fncAdd棚卸明細
''' turns one split input line and its product record into a detail row. It stores that row with the
''' input's record number in module-level lists, and for set products (mintSETKUB = 1) it also adds
''' one component row per set member. fnc棚卸_1伝票_Insert copies the pending lists into gobjTNATZ,
''' writes them with up to three attempts, updates flags for the recorded record numbers if the
''' write succeeds, and then empties the lists. Rows therefore build up across calls until an insert
''' or subClear棚卸 runs.
''' </summary>
Module mod棚卸
    ''' <summary>
    ''' Every detail call overwrites this key, so the insert uses the shop, handheld number and
    ''' class taken from the last row added.
    ''' </summary>
    Private mudtKey As clsTNAT.ClsTNAT.Data_Key
    Private mlstM As New List(Of clsTNAT.ClsTNAT.Data_M)
    ''' <summary>
    ''' Component rows for set products, kept apart from mlstM and written to gobjTNATZ.mudtMB.
    ''' </summary>
    Private mlstBara As New List(Of clsTNAT.ClsTNAT.Data_M)
    ''' <summary>
    ''' Holds one entry per row in mlstM, in the same order, and is passed to fncReWriteFlg_C after
    ''' a successful insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    'INPUTの１行を項目ごとに区切り、棚卸明細にセットする
    'Modify 2007/02/07 会社コードの設定を追加

    Public Function fncAdd棚卸明細(ByVal strRowData() As String, _
                                   ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                   ByVal int行番号 As Integer, _
                                   ByVal intJAN_Flag As Integer, _
                                   ByVal intErrField As Integer) As Integer


        Dim intRetCD As Integer
        Dim udtM As New clsTNAT.ClsTNAT.Data_M
        Dim intSKUBN As Integer

        intSKUBN = 1 '単品
        intRetCD = 0

        '主キーをセット
        With mudtKey
            .intKAISYA = gintIni会社
            ' CInt raises an exception if the shop or handheld field is not numeric, so a bad line
            ' fails before any row is added.
            .intTENPO = CInt(strRowData(HtFldNum.店番))
            .intHTNO = CInt(strRowData(HtFldNum.号機))
            .intDENP = 0
            .intKUBN = intSKUBN
        End With


        'Modify 2007/02/07 棚卸単位にセット会社コードを追加
        gobjTNATZ.mlngTANTO = strRowData(HtFldNum.担当)


        '明細データ作成
        With udtM
            ' Line numbers are 1-based positions in the pending list, and component rows copy this
            ' value to link them to their parent.
            .intLine = mlstM.Count + 1  '行番号
            .intMKUBN = udtSYOHN.mintSETKUB
            .intGYO = int行番号
            .intBGYO = 0
            .intSDATE = gintPC処理日
            ' A six-digit time is used as it is, and a four-digit one gets seconds added, so
            ' "1230" becomes "123000". Any other length leaves intSTIME unchanged.
            If strRowData(HtFldNum.時刻).Length = 6 Then
                .intSTIME = strRowData(HtFldNum.時刻)
            ElseIf strRowData(HtFldNum.時刻).Length = 4 Then
                .intSTIME = strRowData(HtFldNum.時刻) & "00"
            End If
            .intTANA = strRowData(HtFldNum.汎用)
            .lngTANTO = strRowData(HtFldNum.担当)
            .intSIIRE = udtSYOHN.mintSIIRE
            .intMAKER = udtSYOHN.mintMAKER
            .intBUMON = udtSYOHN.mintBUMON
            .lngJAN = udtSYOHN.mlngCD
            .intITAK = udtSYOHN.mintITAK
            .intTAXKUBN = udtSYOHN.mintSIRTAX
            .decKOSU = strRowData(HtFldNum.数量)
            .decDKIN = udtSYOHN.mdecDKIN
            .decDKINS = udtSYOHN.mdecDKINS
            .decUKIN = udtSYOHN.mdecUKIN
            .decUKINS = udtSYOHN.mdecUKINS
            ' Each total is unit price times counted quantity, so a price of 150 with quantity 3
            ' gives 450.
            .decDKEI = .decDKIN * .decKOSU
            .decDKEIS = .decDKINS * .decKOSU
            .decUKEI = .decUKIN * .decKOSU
            .decUKEIS = .decUKINS * .decKOSU
            .intSKUBN = 1
            .intTNAERR = intErrField
            '商品情報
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
            .intJAN_Flag = intJAN_Flag

            .strNAME = udtSYOHN.mstrNM
            .strSIZENAME = fncGetSIZE_NM(0, udtSYOHN.mintSIZENO, udtSYOHN.mintBUMON)
            .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)

            .intSIRTAX = udtSYOHN.mintSIRTAX '2006/11/30
            .intSSDATE = udtSYOHN.mintSSDATE '2007.11.14
            .intESDATE = udtSYOHN.mintESDATE '2007.11.14
        End With


        ' Only set products are expanded. A negative result drops the whole row, while zero or a
        ' positive component count lets it be added.
        If udtSYOHN.mintSETKUB = 1 Then
            intRetCD = fncAdd棚卸バラ(udtM, udtSYOHN)
            If intRetCD < 0 Then
                fncAdd棚卸明細 = intRetCD
                Exit Function
            End If
        End If


        'データの設定
        mlstM.Add(udtM)
        ' Records the current input record number beside the row.
        mlstRecNum.Add(glngNowRecNum)

        fncAdd棚卸明細 = intRetCD

    End Function


    ''' <summary>
    ''' Loads the set's members and adds a component row for each member found in the product
    ''' master. It returns the member count, or the lookup's result when that is zero or less.
    ''' </summary>
    Private Function fncAdd棚卸バラ(ByVal udtM As clsTNAT.ClsTNAT.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
        Dim i As Integer
        Dim int件数 As Integer
        Dim udtB As New clsTNAT.ClsTNAT.Data_M
        Dim bln存在 As Boolean

        i = 0

        '２００７．０８．２７　追加
        gobjSETMF.mintKaisya = udtSYOHN.mintKAISYA
        gobjSETMF.mintTenpo = udtSYOHN.mintTENPO
        gobjSETMF.mlngCd = udtSYOHN.mlngCD

        ' The members are read into gobjSETMF.mudtSETMF, indexed from 1 to the returned count.
        int件数 = gobjSETMF.fncGetAll()
        If int件数 <= 0 Then
            fncAdd棚卸バラ = int件数
            Exit Function
        End If

        '該当バラの集計
        For i = 1 To int件数
            ' The shared gobjSYOHN is cleared and refilled for each member. Its previous contents
            ' are therefore lost to any caller.
            gobjSYOHN.sub商品_Clear_All()
            gobjSYOHN.mudtSYOHN(0).mintKAISYA = gintIni会社
            gobjSYOHN.mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
            gobjSYOHN.mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN

            ' A member missing from the product master adds no row, but it still counts toward the
            ' returned total.
            bln存在 = gobjSYOHN.fnc商品_get()
            If bln存在 = True Then
                With udtB
                    ' The parent's line, input row, date, time and operator fields are copied, so
                    ' a component can be traced back to its detail row.
                    .intLine = udtM.intLine '2007/07/17
                    .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB  '2007/07/17
                    .intGYO = udtM.intGYO
                    .intBGYO = gobjSETMF.mudtSETMF(i).mintGYO
                    .intSDATE = udtM.intSDATE
                    .intSTIME = udtM.intSTIME
                    .intTANA = udtM.intTANA
                    .lngTANTO = udtM.lngTANTO
                    .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                    .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                    .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                    .lngJAN = gobjSETMF.mudtSETMF(i).mlngJAN
                    .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                    .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                    ' Quantity and prices come from the set master entry, not from the parent
                    ' row's count.
                    .decKOSU = gobjSETMF.mudtSETMF(i).mdecKOSU
                    .decDKIN = gobjSETMF.mudtSETMF(i).mdecDKIN
                    .decDKINS = gobjSETMF.mudtSETMF(i).mdecDKINS
                    .decUKIN = gobjSETMF.mudtSETMF(i).mdecUKIN
                    .decUKINS = gobjSETMF.mudtSETMF(i).mdecUKINS
                    .decDKEI = .decKOSU * .decDKIN
                    .decDKEIS = .decKOSU * .decDKINS
                    .decUKEI = .decKOSU * .decUKIN
                    .decUKEIS = .decKOSU * .decUKINS
                    .intSKUBN = 1
                    .intTNAERR = 0
                End With
                mlstBara.Add(udtB)

            End If
        Next

        '2007.08.27 件数の設定
        fncAdd棚卸バラ = int件数

    End Function

    Public Function fnc棚卸_1伝票_Insert() As Boolean
        Dim bln As Boolean
        Dim i As Integer

        bln = False

        With gobjTNATZ
            '明細データの設定
            ReDim .mudtM(mlstM.Count)
            ReDim .mudtMB(mlstBara.Count)
            mlstM.CopyTo(.mudtM, 1)
            mlstBara.CopyTo(.mudtMB, 1)

            '主キーをセット
            .mudtKey = mudtKey


            '出力項目設定
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = .mudtM.Length - 1
            .mintMB_udt_Max = .mudtMB.Length - 1
        End With

        ' Tries up to three times and waits five seconds after each failure. The loop always
        ' leaves through Exit For, so i ends as the number of attempts made.
        For i = 1 To 3
            bln = gobjTNATZ.FncTNATZ_Insert_Syori
            If bln = True Or i = 3 Then
                Exit For
            Else
                System.Threading.Thread.Sleep(5000) '5秒待つ()
            End If
        Next
        ' Record flags are updated only on success. On failure, the detail count is added to the
        ' global failure counter.
        If bln = True Then
            fncReWriteFlg_C(mlstRecNum)
        Else
            '書込失敗件数加算
            gint書込失敗件数 += gobjTNATZ.mintM_udt_Max
        End If

        subPutLog("棚卸Insert Ret=" & bln.ToString & "  リトライ回数=" & i.ToString & "  明細件数=" & gobjTNATZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjTNATZ.mintMB_udt_Max.ToString)

        ' The lists are emptied whatever the outcome, so rows from a failed write are not included
        ' in the next slip.
        subClear棚卸()

        Return bln

    End Function

    ''' <summary>
    ''' Empties all pending rows and record numbers without writing them.
    ''' </summary>
    Public Sub subClear棚卸()
        If mlstM IsNot Nothing Then mlstM.Clear()
        If mlstBara IsNot Nothing Then mlstBara.Clear()
        If mlstRecNum IsNot Nothing Then mlstRecNum.Clear()
    End Sub


End Module
