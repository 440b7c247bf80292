''' <summary>
''' Turns a fixed-width handheld sales file into slip records. Syori_UriageHT reads each line,
''' rejects any line whose Shift_JIS byte count is not C_URI_KETA, and dispatches on the first two
''' characters. Detail lines are parsed by fncSetFieldMeisai and collected in mlstM, with バラ copies
''' in mlstBara. Total lines become Data_T rows in mlstT through the subSetFieldGoukei_ routines and
''' subSetGoukeiData. The module lists are handed to subCheckExistsInsert whenever a slip ends. A
''' subtotal-discount total line only stores its discount; the final total line then applies it
''' through subSetFieldGoukei_0, which spreads it over the details via subReSetMeisai.
''' </summary>
Module mod売上HT

    ''' <summary>
    ''' Detail items of the current slip, appended by fncSetMeisaiData and rewritten in place by
    ''' subReSetMeisai; cleared when each file starts.
    ''' </summary>
    Private mlstM As New List(Of clsURTZ.ClsURTZ.Data_M)
    ''' <summary>
    ''' Copies of detail items whose intMKUBN is 1, added by fncAdd売上バラ and flushed together with
    ''' mlstM.
    ''' </summary>
    Private mlstBara As New List(Of clsURTZ.ClsURTZ.Data_M)
    ''' <summary>
    ''' Total-record rows of the current slip, appended by subSetGoukeiData from each field array
    ''' the subSetFieldGoukei_ routines fill.
    ''' </summary>
    Private mlstT As New List(Of clsURTZ.ClsURTZ.Data_T)

    ''' <summary>
    ''' strFields is one buffer that every parse routine overwrites, so each fill must be consumed
    ''' by subSetGoukeiData or fncSetMeisaiData before the next line is parsed. blnIsMeisai and
    ''' str明細伝票番号 track the open slip, and the three subtotal-discount variables carry a discount
    ''' from its total line to the final total line.
    ''' </summary>
    Public Sub Syori_UriageHT(ByVal strFileName As String)
        Dim blnIsMeisai As Boolean
        Dim dec小計値引前_合計額 As Decimal, dec小計値引額 As Decimal, dec小計値引後_合計額 As Decimal
        Dim udtFileInfo As System.IO.FileInfo
        Dim intKetasu As Integer
        Dim intIdx As Integer
        Dim strFields(32) As String
        Dim strLine As String = ""
        Dim str明細伝票番号 As String = ""
        blnIsMeisai = False
        dec小計値引額 = 0
        dec小計値引後_合計額 = 0

        udtFileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
        Dim strFile As String = udtFileInfo.Directory.Name & "\" & udtFileInfo.Name
        Dim strErrmsg As String = ""
        dec小計値引前_合計額 = 0
        Dim str1till2 As String
        ' Discount kind for the summary record: "0" for none, or "1" or "2" as set by a
        ' subtotal-discount total line.
        Dim str小計値引区分 As String = "0"
        str1till2 = ""
        intKetasu = 0

        frmMT0103.lblUriResult.Text = "ハンディー売上データ処理開始・・・" & vbCrLf & strFileName

        ' The lists are module-level, so anything left over from an earlier file is dropped before
        ' reading starts.
        mlstM.Clear()
        mlstBara.Clear()
        mlstT.Clear()

        Try
            ' The reader is closed by Using before subMoveToBackDir moves the file.
            Using tmpUriagedatafile As New System.IO.StreamReader(strFileName, System.Text.Encoding.Default)

                While tmpUriagedatafile.Peek <> -1

                    strLine = tmpUriagedatafile.ReadLine

                    ' Length is measured in Shift_JIS bytes because full-width characters take two
                    ' bytes. The Substring positions below are character indexes, so they match
                    ' byte positions only for single-byte text.
                    intKetasu = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strLine)

                    ' A line of any other byte length is logged and skipped, and the slip being
                    ' collected stays open.
                    If intKetasu <> C_URI_KETA Then

                        strErrmsg = "●異常売上ﾃﾞｰﾀ。１行の桁数が不正、  桁数=" & CStr(intKetasu) & "  ﾌｧｲﾙ名=" & strFile
                        subPutLog(strErrmsg)
                        frmMT0103.lblUriResult.Text = strErrmsg

                    Else  '正常処理

                        str1till2 = strLine.Substring(0, 2)

                        ' Records 71, 72 and 73 stand alone. Each produces one total record and is
                        ' flushed immediately with the True flag, together with whatever mlstM and
                        ' mlstT already hold, and then the work state is reset.
                        Select Case str1till2
                            Case "71", "72", "73"  '準備,回収,最終

                                '前の伝票を処理
                                subSetFieldGoukei_準備回収最終(strLine, strFields)
                                subSetGoukeiData(strFields, mlstT)
                                subCheckExistsInsert(strFile, mlstM, mlstBara, mlstT, True)

                                '次の伝票分のワークデータの初期化
                                blnIsMeisai = False
                                dec小計値引額 = 0
                                dec小計値引前_合計額 = 0
                                str小計値引区分 = "0"

                        End Select


                        Select Case str1till2
                            Case C_URIAGE_MEISAI
                                '「明細行」

                                fncSetFieldMeisai(strLine, strFields)

                                ' A detail line with a new slip number while a slip is open means
                                ' the open slip had no final total line. That slip is logged and
                                ' flushed with what it holds before the new line is added.
                                If blnIsMeisai AndAlso str明細伝票番号 <> strFields(Field_M.DENP) Then
                                    strErrmsg = "●異常売上ﾃﾞｰﾀ。合計行なしで異なる伝票番号の明細行となる、  伝票番号=" & str明細伝票番号 & "  ﾌｧｲﾙ名=" & strFile
                                    subPutLog(strErrmsg)
                                    frmMT0103.lblUriResult.Text = strErrmsg

                                    subCheckExistsInsert(strFile, mlstM, mlstBara, mlstT, False)
                                End If

                                str明細伝票番号 = strFields(Field_M.DENP)
                                blnIsMeisai = True

                                ' On False the line is logged as lacking its item or department
                                ' code. The check below reads the last element of mlstM as the
                                ' item just added.
                                If fncSetMeisaiData(strFields, mlstM) Then

                                    If mlstM(mlstM.Count - 1).intMKUBN = 1 Then '売上区分が 1("バラ") の商品がある場合

                                        ' The store number from the detail line is passed along. A
                                        ' negative index is only logged, and the detail item stays
                                        ' in mlstM.
                                        intIdx = fncAdd売上バラ(mlstM(mlstM.Count - 1), mlstBara, CInt(strFields(Field_M.TENPO)))

                                        If intIdx < 0 Then
                                            strErrmsg = "●異常売上ﾃﾞｰﾀ。バラ商品情報 無し。  JAN=" & strFields(Field_M.JAN) & _
                                                                  "  部門番号=" & strFields(Field_M.BUMON) & "  伝票番号=" & str明細伝票番号 & _
                                                                  "  ﾌｧｲﾙ名=" & strFile

                                            subPutLog(strErrmsg)
                                            frmMT0103.lblUriResult.Text = strErrmsg

                                        End If

                                    End If
                                Else
                                    strErrmsg = "●異常売上ﾃﾞｰﾀ。商品ｺｰﾄﾞ 又は 部門ｺｰﾄﾞ 無し。  JAN=" & strFields(Field_M.JAN) & _
                                                           "  部門番号=" & strFields(Field_M.BUMON) & "  伝票番号=" & str明細伝票番号 & _
                                                           "  ﾌｧｲﾙ名=" & strFile

                                    subPutLog(strErrmsg)
                                    frmMT0103.lblUriResult.Text = strErrmsg

                                End If

                                ' A stored subtotal discount is discarded when another detail line
                                ' arrives, so a discount survives only across total lines up to
                                ' the final one.
                                dec小計値引額 = 0
                                dec小計値引前_合計額 = 0
                                str小計値引区分 = "0"

                            ' The slip number sits at characters 9-12 on both detail and total
                            ' lines. A total line for another slip first flushes the open one and
                            ' clears the discount state.
                            Case C_URIAGE_GOUKEI
                                '「合計行」
                                '明細行 且つ 異なる伝票番号の場合
                                If blnIsMeisai AndAlso str明細伝票番号 <> strLine.Substring(9, 4) Then
                                    strErrmsg = "●異常売上ﾃﾞｰﾀ。異なる伝票番号の合計行となる、  伝票番号=" & str明細伝票番号 & "  ﾌｧｲﾙ名=" & strFile
                                    subPutLog(strErrmsg)
                                    frmMT0103.lblUriResult.Text = strErrmsg

                                    subCheckExistsInsert(strFile, mlstM, mlstBara, mlstT, False)

                                    '次の伝票分のワークデータの初期化
                                    dec小計値引額 = 0
                                    dec小計値引前_合計額 = 0
                                    str小計値引区分 = "0"
                                End If

                                str明細伝票番号 = strLine.Substring(9, 4)
                                blnIsMeisai = True


                                ' Positions 78-86 hold the subtotal discount. A positive value
                                ' marks a subtotal-discount line, which only stores the amount and
                                ' kind and produces no record; e.g. 100 with "9" at position 77
                                ' stores 100 with kind "1".
                                dec小計値引前_合計額 = CDec(strLine.Substring(78, 9))

                                If 0 < dec小計値引前_合計額 Then
                                    dec小計値引額 = dec小計値引前_合計額

                                    ' Any other character at position 77 leaves the kind as it
                                    ' was, normally "0".
                                    If strLine.Substring(77, 1) = "9" Then
                                        str小計値引区分 = "1"
                                    ElseIf strLine.Substring(77, 1) = "8" Then
                                        str小計値引区分 = "2"
                                    End If
                                Else

                                    ' A "1" at position 103 marks the final total line, which
                                    ' closes the slip. Any other value marks an intermediate total
                                    ' that is stored as-is.
                                    If strLine.Substring(103, 1) = "1" Then

                                        ' The value returned here is the collected amount from
                                        ' positions 51-59.
                                        dec小計値引後_合計額 = fncSetFieldGoukei_Last(strLine, strFields)
                                        subSetGoukeiData(strFields, mlstT)

                                        ' T-04 返金データ追加
                                        If 0 <> dec小計値引後_合計額 And strLine.Substring(77, 1) <> "1" Then
                                            ' A refund record is added only when the collected
                                            ' amount is nonzero and the kind at position 77 is not
                                            ' "1". For example, kind "2" with 500 collected adds
                                            ' DATA1 = -500.
                                            subSetFieldGoukei_返金(strLine, strFields)
                                            subSetGoukeiData(strFields, mlstT)
                                        End If

                                        ' The summary record comes last because
                                        ' subSetFieldGoukei_0 also applies the stored discount to
                                        ' mlstM through subReSetMeisai, and the adjusted items
                                        ' must be in place before the flush below.
                                        subSetFieldGoukei_0(strLine, strFields, mlstM, dec小計値引額, str小計値引区分)
                                        subSetGoukeiData(strFields, mlstT)

                                        ' The slip is complete, so its details and every total
                                        ' record collected for it are flushed together.
                                        subCheckExistsInsert(strFile, mlstM, mlstBara, mlstT, False)

                                        '次の伝票分のワークデータの初期化
                                        blnIsMeisai = False
                                        dec小計値引額 = 0
                                        dec小計値引前_合計額 = 0
                                        str小計値引区分 = "0"

                                    Else

                                        ' An intermediate total is stored as a record. The slip
                                        ' stays open and the discount state is kept.
                                        subSetFieldGoukei_T(strLine, strFields)
                                        subSetGoukeiData(strFields, mlstT)

                                    End If
                                End If

                        End Select
                    End If
                End While

            End Using

            'サーバー上のデータ履歴保存フォルダに移動
            subMoveToBackDir(strFileName)

        Catch ex As Exception

            ' Any exception, such as a non-numeric field in CDec or a line too short for a
            ' Substring position, ends reading of the file. Items collected so far stay in the
            ' lists.
            strErrmsg = "▲売上処理 異常。  ﾌｧｲﾙ名=" & strFile & "  異常内容=" & ex.Message

            subPutLog(strErrmsg)
            frmMT0103.lblUriResult.Text = strErrmsg

            ' IndexOf returns 0 only when the message begins with this text. For every other
            ' message, including one without the text, the file is moved and the sub returns
            ' without flushing the lists.
            If ex.Message.IndexOf("別のプロセスで使用されているため") <> 0 Then

                'サーバー上のデータ履歴保存フォルダに移動
                subMoveToBackDir(strFileName)

                Exit Sub

            End If

        End Try

        ' Flushes a slip left open at the end of the file, e.g. details with no final total line.
        ' On this path the file has already been moved.
        If 0 < mlstM.Count Or 0 < mlstT.Count Then

            subCheckExistsInsert(strFile, mlstM, mlstBara, mlstT, False)

        End If

    End Sub

    ''' <summary>
    ''' Maps one 113-byte detail line onto strFields, in Field_M order, by fixed positions. Returns the net line
    ''' amount only for lines flagged "2" (positions 64-65 = "00"); lines flagged "1" return 0.
    ''' </summary>
    Public Function fncSetFieldMeisai(ByVal str1Line As String, ByVal strFields() As String) As Decimal
        Dim dec売価合計額 As Decimal
        Dim dec小計計上金額 As Decimal
        Dim decKOSU As Decimal
        Dim decTanka As Decimal
        Dim intBUMON As Integer

        ' 数量の取得
        dec売価合計額 = CDec(str1Line.Substring(55, 9))
        ' The net line amount is positions 55-63 minus this line discount, e.g. 1000 - 100 = 900.
        dec小計計上金額 = CDec(str1Line.Substring(78, 9))
        decKOSU = CDec(str1Line.Substring(50, 5))

        decTanka = 0

        Dim dec明細計上金額 As Decimal = 0

        intBUMON = CInt(str1Line.Substring(46, 4))

        '単価
        If decKOSU <> 0 Then
            ' Per-unit price of the net amount: 900 net over a quantity of 4 gives 225. Quantity 0
            ' leaves the price at 0 and skips the division.
            decTanka = (dec売価合計額 - dec小計計上金額) / decKOSU
        End If

        strFields(Field_M.D_KUBN) = str1Line.Substring(0, 2)
        ' The six characters at 66-71 get a "20" prefix, and both S_DATE and DDATE come from them.
        strFields(Field_M.S_DATE) = "20" & str1Line.Substring(66, 6)
        strFields(Field_M.TENPO) = str1Line.Substring(2, 4)
        strFields(Field_M.REGNO) = str1Line.Substring(6, 3)         '57DENKU
        strFields(Field_M.KUBN) = "1"
        strFields(Field_M.KYAKU) = str1Line.Substring(30, 13)
        strFields(Field_M.DDATE) = "20" & str1Line.Substring(66, 6)
        strFields(Field_M.DENP) = str1Line.Substring(9, 4)
        strFields(Field_M.GYO) = str1Line.Substring(13, 4)
        strFields(Field_M.TANTO) = str1Line.Substring(72, 5)
        ' The department goes through CInt, so leading zeros are dropped, e.g. "0012" becomes
        ' "12".
        strFields(Field_M.BUMON) = intBUMON.ToString
        strFields(Field_M.KYKSU) = "1"
        strFields(Field_M.JAN) = str1Line.Substring(17, 13)
        strFields(Field_M.MIX) = str1Line.Substring(93, 3)         '57SYOHI
        strFields(Field_M.TOKUBAI) = "0"
        strFields(Field_M.TAXKUBN) = IIf(str1Line.Substring(64, 2) = "00", "2", "1").ToString
        strFields(Field_M.KOSU) = str1Line.Substring(50, 5)
        strFields(Field_M.DKIN) = "0"
        strFields(Field_M.DKINS) = "0"
        strFields(Field_M.UKIN) = "0"
        strFields(Field_M.UKINS) = "0"
        ' URKIN and URKINS take Int of the unit price, which floors (Int(-2.5) is -3). URKEI and
        ' URKEIS hold the net amount, and flag "1" lines overwrite URKEI and URKIN below.
        strFields(Field_M.URKIN) = Int(decTanka).ToString
        strFields(Field_M.URKINS) = Int(decTanka).ToString
        strFields(Field_M.URKEI) = (dec売価合計額 - dec小計計上金額).ToString
        strFields(Field_M.URKEIS) = (dec売価合計額 - dec小計計上金額).ToString
        If 0 = dec小計計上金額 Then
            strFields(Field_M.NKUBN) = "0"
        Else
            strFields(Field_M.NKUBN) = str1Line.Substring(77, 1)
        End If
        ' NEBK and NEBKS keep the nine raw characters, leading zeros included.
        strFields(Field_M.NEBK) = str1Line.Substring(78, 9)
        strFields(Field_M.NEBKS) = str1Line.Substring(78, 9)
        strFields(Field_M.SKEIANBN) = "0"

        ' Only kind "3" copies the amount into MIXANBN.
        If strFields(Field_M.NKUBN) = "3" Then
            strFields(Field_M.MIXANBN) = strFields(Field_M.NEBKS)
        Else
            strFields(Field_M.MIXANBN) = "0"
        End If

        strFields(Field_M.TAXANBN) = "0"
        strFields(Field_M.KYKSO) = str1Line.Substring(43, 3)
        strFields(Field_M.UTIME) = str1Line.Substring(87, 6)

        Dim decKINGAKU As Decimal
        Dim dec単価 As Decimal

        ' For flag "1" lines, URKEI and URKIN are overwritten with the tax-excluded amount and
        ' its per-unit floor. URKEIS and URKINS keep the tax-included values.
        If strFields(Field_M.TAXKUBN) = "1" Then
            ' fncGet税抜額 receives the net amount, the rounding setting and the department. If it
            ' returns 818 for net 900 and quantity 4, URKIN becomes Int(204.5) = 204.
            decKINGAKU = fncGet税抜額(dec売価合計額 - dec小計計上金額, gint端数処理, intBUMON)

            dec単価 = 0

            If decKOSU <> 0 Then
                dec単価 = Int(decKINGAKU / decKOSU)
            End If

            strFields(Field_M.URKEI) = decKINGAKU.ToString
            strFields(Field_M.URKIN) = dec単価.ToString
        End If

        If strFields(Field_M.TAXKUBN) = "2" Then
            dec明細計上金額 = dec売価合計額 - dec小計計上金額
        End If

        ' Syori_UriageHT ignores this value and uses only strFields.
        fncSetFieldMeisai = dec明細計上金額

    End Function


    ''' <summary>
    ''' Spreads a subtotal discount over the module list mlstM in proportion to each item's
    ''' decURKES, then recomputes that item's amounts. Every item but the last gets Int(discount ×
    ''' decURKES / pre-discount total), and the last takes the remainder, so the shares sum exactly
    ''' to the discount: 100 over 333, 333 and 334 of 1000 gives 33, 33 and 34. The pre-discount
    ''' total must be nonzero when mlstM holds more than one item, or the Decimal division throws.
    ''' An empty list leaves the discount unapplied.
    ''' </summary>
    Public Sub subReSetMeisai(ByVal dec小計値引前_合計額 As Decimal, ByVal dec小計値引額 As Decimal)

        Dim udtM As clsURTZ.ClsURTZ.Data_M
        Dim dec値引額 As Decimal
        Dim i As Integer
        Dim dec売上額按分 As Decimal
        dec値引額 = 0

        For i = 0 To mlstM.Count - 1

            udtM = mlstM(i)

            If i < mlstM.Count - 1 Then
                dec売上額按分 = Int(dec小計値引額 * udtM.decURKES / dec小計値引前_合計額)
                dec値引額 = dec値引額 + dec売上額按分
            Else
                dec売上額按分 = dec小計値引額 - dec値引額
            End If

            '値引領域
            udtM.decNEBKS = udtM.decNEBKS + dec売上額按分
            udtM.decURKES = udtM.decURKES - dec売上額按分

            '値引区分
            If udtM.intNKUBN = 0 Then
                ' Items with kind 0 become kind 6, and any other kind is kept.
                udtM.intNKUBN = 6
            End If

            If udtM.decKOSU <> 0 Then
                ' The unit price is floored again from the reduced amount, e.g. (301 - 34) / 2
                ' gives 133.
                udtM.decURKINS = Int(udtM.decURKES / udtM.decKOSU)
            Else
                udtM.decURKINS = 0
            End If

            '課税商品
            If udtM.intTAXKUBN = 1 Then
                ' Kind 1 items recompute the tax-excluded amount from the reduced tax-included
                ' one. Other items copy the reduced values unchanged.
                udtM.decURKEN = fncGet税抜額(udtM.decURKES, gint端数処理, udtM.intBUMON)
                If udtM.decKOSU <> 0 Then
                    udtM.decURKIN = Int(udtM.decURKEN / udtM.decKOSU)
                Else
                    udtM.decURKIN = 0
                End If
            Else
                udtM.decURKEN = udtM.decURKES
                udtM.decURKIN = udtM.decURKINS
            End If

            '値引きの値
            udtM.decNEBK = udtM.decUKEI - udtM.decURKEN

            ' decNEBK is the gap between decUKEI and the new decURKEN, while decSKEIANBN records
            ' this item's share alone.
            udtM.decSKEIANBN = dec売上額按分

            mlstM(i) = udtM
        Next

    End Sub

    ''' <summary>
    ''' Intermediate total record for total lines without the final mark at position 103. DATA1
    ''' takes positions 42-50 unchanged.
    ''' </summary>
    Public Sub subSetFieldGoukei_T(ByVal str1Line As String, ByVal strFields() As String)

        strFields(Field_G.D_KUBN) = str1Line.Substring(0, 2)
        strFields(Field_G.S_DATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.TENPO) = str1Line.Substring(2, 4)
        strFields(Field_G.REGNO) = str1Line.Substring(6, 3)
        strFields(Field_G.KUBN) = "1"
        strFields(Field_G.KYAKU) = "0"
        strFields(Field_G.CCD) = str1Line.Substring(87, 13)
        strFields(Field_G.DDATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.DENP) = str1Line.Substring(9, 4)
        strFields(Field_G.GYO) = str1Line.Substring(13, 4)
        strFields(Field_G.TANTO) = str1Line.Substring(72, 5)
        strFields(Field_G.KYKSO) = str1Line.Substring(100, 3)
        strFields(Field_G.UTIME) = str1Line.Substring(66, 6)
        strFields(Field_G.DKUBN) = str1Line.Substring(77, 1)
        strFields(Field_G.DATA1) = str1Line.Substring(42, 9)
        strFields(Field_G.DATA2) = "0"  '釣錢金額
        strFields(Field_G.DATA3) = "0"
        strFields(Field_G.DATA4) = "0"
        strFields(Field_G.DATA5) = "0"
        strFields(Field_G.DATA6) = "0"
        strFields(Field_G.DATA7) = "0"
        strFields(Field_G.DATA8) = "0"
        strFields(Field_G.DATA9) = "0"
        strFields(Field_G.DATA10) = "0"
        strFields(Field_G.DATA11) = "0"
        strFields(Field_G.DATA12) = "0"
        strFields(Field_G.DATA13) = "0"


    End Sub
    ''' <summary>
    ''' Builds the final total record and returns the collected amount at positions 51-59, which
    ''' Syori_UriageHT uses to decide on a refund record. For kind "1" at position 77, the total at
    ''' 42-50 is split: a total of 1000 with 300 collected gives DATA1 700 and DATA2 300. Any other
    ''' kind puts the whole total in DATA1 and 0 in DATA2.
    ''' </summary>
    Public Function fncSetFieldGoukei_Last(ByVal str1Line As String, ByVal strFields() As String) As Decimal

        Dim dec合計額 As Decimal
        Dim dec回収額 As Decimal

        dec合計額 = CDec(str1Line.Substring(42, 9))
        dec回収額 = CDec(str1Line.Substring(51, 9))

        strFields(Field_G.D_KUBN) = str1Line.Substring(0, 2)
        strFields(Field_G.S_DATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.TENPO) = str1Line.Substring(2, 4)
        strFields(Field_G.REGNO) = str1Line.Substring(6, 3)
        strFields(Field_G.KUBN) = "1"
        strFields(Field_G.KYAKU) = "0"
        strFields(Field_G.CCD) = str1Line.Substring(87, 13)
        strFields(Field_G.DDATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.DENP) = str1Line.Substring(9, 4)
        strFields(Field_G.GYO) = str1Line.Substring(13, 4)
        strFields(Field_G.TANTO) = str1Line.Substring(72, 5)
        strFields(Field_G.KYKSO) = str1Line.Substring(100, 3)
        strFields(Field_G.UTIME) = str1Line.Substring(66, 6)
        strFields(Field_G.DKUBN) = str1Line.Substring(77, 1)
        If strFields(Field_G.DKUBN) = "1" Then
            strFields(Field_G.DATA1) = (dec合計額 - dec回収額).ToString
            strFields(Field_G.DATA2) = dec回収額.ToString
        Else
            strFields(Field_G.DATA1) = dec合計額.ToString
            strFields(Field_G.DATA2) = "0"
        End If
        strFields(Field_G.DATA3) = "0"
        strFields(Field_G.DATA4) = "0"
        strFields(Field_G.DATA5) = "0"
        strFields(Field_G.DATA6) = "0"
        strFields(Field_G.DATA7) = "0"
        strFields(Field_G.DATA8) = "0"
        strFields(Field_G.DATA9) = "0"
        strFields(Field_G.DATA10) = "0"
        strFields(Field_G.DATA11) = "0"
        strFields(Field_G.DATA12) = "0"
        strFields(Field_G.DATA13) = "0"

        fncSetFieldGoukei_Last = dec回収額

    End Function

    ''' <summary>
    ''' Refund record. The kind is forced to "1" and the collected amount is stored negated in
    ''' DATA1.
    ''' </summary>
    Public Sub subSetFieldGoukei_返金(ByVal str1Line As String, ByVal strFields() As String)

        Dim dec合計額 As Decimal
        Dim dec回収額 As Decimal

        dec合計額 = CDec(str1Line.Substring(42, 9))
        dec回収額 = CDec(str1Line.Substring(51, 9))

        strFields(Field_G.D_KUBN) = str1Line.Substring(0, 2)
        strFields(Field_G.S_DATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.TENPO) = str1Line.Substring(2, 4)
        strFields(Field_G.REGNO) = str1Line.Substring(6, 3)
        strFields(Field_G.KUBN) = "1"
        strFields(Field_G.KYAKU) = "0"
        strFields(Field_G.CCD) = str1Line.Substring(87, 13)
        strFields(Field_G.DDATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.DENP) = str1Line.Substring(9, 4)
        strFields(Field_G.GYO) = str1Line.Substring(13, 4)
        strFields(Field_G.TANTO) = str1Line.Substring(72, 5)
        strFields(Field_G.KYKSO) = str1Line.Substring(100, 3)
        strFields(Field_G.UTIME) = str1Line.Substring(66, 6)
        strFields(Field_G.DKUBN) = "1"
        ' For example, 500 collected at positions 51-59 is written as -500.
        strFields(Field_G.DATA1) = (-1 * dec回収額).ToString
        strFields(Field_G.DATA2) = "0"
        strFields(Field_G.DATA3) = "0"
        strFields(Field_G.DATA4) = "0"
        strFields(Field_G.DATA5) = "0"
        strFields(Field_G.DATA6) = "0"
        strFields(Field_G.DATA7) = "0"
        strFields(Field_G.DATA8) = "0"
        strFields(Field_G.DATA9) = "0"
        strFields(Field_G.DATA10) = "0"
        strFields(Field_G.DATA11) = "0"
        strFields(Field_G.DATA12) = "0"
        strFields(Field_G.DATA13) = "0"

    End Sub

    ''' <summary>
    ''' Summary record for the slip. Example: pre-discount total 1000 (33-41), discount 100, taxable
    ''' sales 600 (17-25). The after-discount total is 900 and the taxable share is Int(100 × 600 /
    ''' 1000) = 60. That leaves a taxable amount of 540, and DATA9 = 900 − 540 = 360.
    ''' </summary>
    Public Sub subSetFieldGoukei_0(ByVal str1Line As String, _
                                            ByVal strFields() As String, _
                                            ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M), _
                                            ByVal dec小計値引額 As Decimal, _
                                            ByVal str小計値引区分 As String)

        Dim dec小計計上額 As Decimal

        Dim dec売価計上額 As Decimal
        Dim dec小計値引後_税込額 As Decimal
        Dim dec小計値引後_合計額 As Decimal
        Dim dec小計値引前_合計額 As Decimal


        dec小計値引前_合計額 = CDec(str1Line.Substring(33, 9))
        dec売価計上額 = CDec(str1Line.Substring(17, 9))

        '小計値引後_合計額
        dec小計値引後_合計額 = dec小計値引前_合計額 - dec小計値引額

        '小計値引後_税込額
        dec小計値引後_税込額 = 0
        ' A zero discount or a zero pre-discount total leaves the taxable share at 0. DATA8 then
        ' equals the taxable sales at 17-25, and no division by zero occurs.
        If dec小計値引額 <> 0 AndAlso dec小計値引前_合計額 <> 0 Then
            dec小計値引後_税込額 = Int(dec小計値引額 * dec売価計上額 / dec小計値引前_合計額)
        End If

        '小計計上額
        dec小計計上額 = dec売価計上額 - dec小計値引後_税込額

        strFields(Field_G.D_KUBN) = str1Line.Substring(0, 2)
        strFields(Field_G.S_DATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.TENPO) = str1Line.Substring(2, 4)
        strFields(Field_G.REGNO) = str1Line.Substring(6, 3)
        strFields(Field_G.KUBN) = "1"
        strFields(Field_G.KYAKU) = "0"
        strFields(Field_G.CCD) = str1Line.Substring(87, 13)
        strFields(Field_G.DDATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.DENP) = str1Line.Substring(9, 4)
        strFields(Field_G.GYO) = str1Line.Substring(13, 4)
        strFields(Field_G.TANTO) = str1Line.Substring(72, 5)
        strFields(Field_G.KYKSO) = str1Line.Substring(100, 3)
        strFields(Field_G.UTIME) = str1Line.Substring(66, 6)
        strFields(Field_G.DKUBN) = "0"
        strFields(Field_G.DATA1) = "1"  '合計区分
        ' Quantity and detail-discount totals are taken before subReSetMeisai runs. DATA4
        ' therefore excludes the subtotal-discount shares that subReSetMeisai adds to decNEBKS.
        strFields(Field_G.DATA2) = fncGetTotalKosu(lstM)
        strFields(Field_G.DATA3) = dec小計値引後_合計額.ToString
        strFields(Field_G.DATA4) = fncGetTotal明細値引(lstM)
        strFields(Field_G.DATA5) = str小計値引区分
        ' The discount is written negated, e.g. 100 becomes -100, like the negated detail
        ' discounts in DATA4.
        strFields(Field_G.DATA6) = (-1 * dec小計値引額).ToString  '値引額
        strFields(Field_G.DATA7) = "0"
        strFields(Field_G.DATA8) = dec小計計上額.ToString
        strFields(Field_G.DATA9) = (dec小計値引後_合計額 - dec小計計上額).ToString
        strFields(Field_G.DATA10) = "0"
        ' DATA11 copies the seven characters at 26-32 unchanged.
        strFields(Field_G.DATA11) = str1Line.Substring(26, 7)
        strFields(Field_G.DATA12) = "0"
        strFields(Field_G.DATA13) = "0"
        '再設定処理
        If dec小計値引額 <> 0 Then
            ' subReSetMeisai works on the module list mlstM, not on lstM. Syori_UriageHT passes
            ' mlstM, so both refer to the same list.
            subReSetMeisai(dec小計値引前_合計額, dec小計値引額)
        End If

    End Sub

    ''' <summary>
    ''' Record for "71", "72" and "73" lines, with kind "25". The amount at 33-41 goes to DATA1
    ''' for "71" and to DATA2 for the others. Positions 42-50 go to DATA13.
    ''' </summary>
    Public Sub subSetFieldGoukei_準備回収最終(ByVal str1Line As String, ByVal strFields() As String)

        strFields(Field_G.D_KUBN) = str1Line.Substring(0, 2)
        strFields(Field_G.S_DATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.TENPO) = str1Line.Substring(2, 4)
        strFields(Field_G.REGNO) = str1Line.Substring(6, 3)
        strFields(Field_G.KUBN) = "1"
        strFields(Field_G.KYAKU) = "0"
        strFields(Field_G.CCD) = str1Line.Substring(87, 13)
        strFields(Field_G.DDATE) = "20" & str1Line.Substring(60, 6)
        strFields(Field_G.DENP) = str1Line.Substring(9, 4)
        strFields(Field_G.GYO) = str1Line.Substring(13, 4)
        strFields(Field_G.TANTO) = str1Line.Substring(72, 5)
        strFields(Field_G.KYKSO) = str1Line.Substring(100, 3)
        strFields(Field_G.UTIME) = str1Line.Substring(66, 6)
        strFields(Field_G.DKUBN) = "25"

        If strFields(Field_G.D_KUBN) = "71" Then
            strFields(Field_G.DATA1) = str1Line.Substring(33, 9)
            strFields(Field_G.DATA2) = "0"
        Else
            strFields(Field_G.DATA1) = "0"
            strFields(Field_G.DATA2) = str1Line.Substring(33, 9)
        End If
        strFields(Field_G.DATA3) = "0"
        strFields(Field_G.DATA4) = "0"
        strFields(Field_G.DATA5) = "0"
        strFields(Field_G.DATA6) = "0"
        strFields(Field_G.DATA7) = "0"
        strFields(Field_G.DATA8) = "0"
        strFields(Field_G.DATA9) = "0"
        strFields(Field_G.DATA10) = "0"
        strFields(Field_G.DATA11) = "0"
        strFields(Field_G.DATA12) = "0"
        strFields(Field_G.DATA13) = str1Line.Substring(42, 9)

    End Sub


    ''' <summary>
    ''' Sums decKOSU over the items and returns the total as a string; an empty list gives "0".
    ''' </summary>
    Public Function fncGetTotalKosu(ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As String

        Dim udtM As clsURTZ.ClsURTZ.Data_M
        Dim dec個数小計 As Decimal
        dec個数小計 = 0
        For Each udtM In lstM
            dec個数小計 = dec個数小計 + udtM.decKOSU
        Next

        Return dec個数小計.ToString

    End Function

    ''' <summary>
    ''' Sums decNEBKS and returns the sum negated as a string, e.g. 30 and 20 give "-50"; an empty
    ''' list gives "0".
    ''' </summary>
    Public Function fncGetTotal明細値引(ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As String

        Dim udtM As clsURTZ.ClsURTZ.Data_M
        Dim dec明細値引計 As Decimal
        dec明細値引計 = 0
        For Each udtM In lstM
            dec明細値引計 = dec明細値引計 + udtM.decNEBKS
        Next

        Return (-1 * dec明細値引計).ToString

    End Function

    ''' <summary>
    ''' Moves the file into its own directory path with C_DIR_BACK appended, creating that folder
    ''' first when it is missing. The True argument overwrites any file of the same name already
    ''' there.
    ''' </summary>
    Public Sub subMoveToBackDir(ByVal strFileName As String)

        Dim udtFileInfo As System.IO.FileInfo
        Dim strBakDirFolder As String

        udtFileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
        strBakDirFolder = udtFileInfo.DirectoryName & C_DIR_BACK

        If My.Computer.FileSystem.DirectoryExists(strBakDirFolder) = False Then
            My.Computer.FileSystem.CreateDirectory(strBakDirFolder)
        End If

        'サーバー上のデータ履歴保存フォルダに移動
        My.Computer.FileSystem.MoveFile(strFileName, strBakDirFolder & "\" & udtFileInfo.Name, True)


    End Sub

End Module
