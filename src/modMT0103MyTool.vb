''' <summary>
''' Shared helpers for tax conversion, printer choice, number and date parsing, and width handling
''' in Shift_JIS bytes. The two tax functions map a department to a tax code through gobjBumon, map
''' that code to a rate through gobjTaxmf, and convert the amount through gobj共通TAX. Because they
''' write into those shared global objects, anything a caller had stored in gobjBumon.mudtBUMON or
''' gobjTaxmf.mudtTAXMF is replaced. The byte helpers count width with the Shift_JIS encoding, where
''' a full-width character takes two bytes and an ASCII character one.
''' </summary>
Module modMT0103MyTool
    ''' <summary>
    ''' Turns a tax-exclusive amount into a tax-inclusive one. With intBumon at 0 or below, the tax
    ''' code stays 1. If the department or rate lookup fails, the rate stays 0, the failure is
    ''' logged, and the conversion still runs at rate 0.
    ''' </summary>
    Public Function fncGet税込額(ByVal dec税抜額 As Decimal, ByVal int端数処理 As Integer, ByVal intBumon As Integer) As Decimal
        Dim intTaxNO As Integer
        Dim decTaxRitu As Decimal
        Dim strWork As String
        Dim blnTax As Boolean

        intTaxNO = 1

        decTaxRitu = 0

        blnTax = True

        '部門から税率コード取得
        If 0 < intBumon Then
            ' ReDim without Preserve leaves one fresh element, dropping whatever the shared array
            ' held before the department lookup.
            ReDim gobjBumon.mudtBUMON(0)

            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = intBumon

            blnTax = gobjBumon.fnc部門_get()

            If blnTax = True Then
                intTaxNO = gobjBumon.mudtBUMON(0).mintTAXNO
            End If
        End If

        '税率の取得
        If blnTax = True Then
            ReDim gobjTaxmf.mudtTAXMF(0)
            With gobjTaxmf
                ' The rate lookup is keyed through properties on gobjTaxmf itself. Its results are
                ' read from mudtTAXMF(0) and the mdecRITU fields.
                .mintKAISYA = gintIni会社
                .mintCD = intTaxNO

                blnTax = .fncTAXMF_Check()

                '取得した税率の格納
                If blnTax = True Then
                    gobjCommDB.pfcGetSysdate()
                    ' Comparing with Nothing tests against the type's default, so a numeric change
                    ' date of 0, or one later than today, selects mdecRITU1. A date on or before
                    ' today selects mdecRITU2, so the new rate applies from the change date
                    ' itself.
                    If gobjTaxmf.mudtTAXMF(0).mintZDATE = Nothing Or gobjTaxmf.mudtTAXMF(0).mintZDATE > gobjCommDB.mintSYSDATE Then
                        decTaxRitu = .mdecRITU1
                    Else
                        decTaxRitu = .mdecRITU2
                    End If
                End If
            End With
        End If

        If blnTax = False Then
            strWork = "税率の取得失敗。 税率 = 0"
            subPutLog(strWork)
        End If

        With gobj共通TAX
            .mdecTAXOutData = dec税抜額       '変換したい額
            .mintInType = int端数処理        '１：四捨五入　２：切り上げ　３：切り捨て
            .mintInKeta = 0                  '小数点下桁数（０は整数）
            .mintTAX = decTaxRitu          '消費税率（１の位まで）　ex）８％　８　５％なら　５
            .subTAXIN()
        End With

        Return (gobj共通TAX.mdecTAXInData)   '戻り値
    End Function

    ''' <summary>
    ''' Mirrors fncGet税込額 with the same lookups and fallbacks; only the direction differs. It feeds
    ''' mdecTAXInData to subTAXOut and returns mdecTAXOutData, so any change to the rate lookup must
    ''' be made in both functions.
    ''' </summary>
    Public Function fncGet税抜額(ByVal dec税込額 As Decimal, ByVal int端数処理 As Integer, ByVal intBumon As Integer) As Decimal
        Dim intTaxNO As Integer
        Dim decTaxRitu As Decimal
        Dim strWork As String
        Dim blnTax As Boolean

        intTaxNO = 1

        decTaxRitu = 0

        blnTax = True

        '部門から税率コード取得
        If 0 < intBumon Then
            ReDim gobjBumon.mudtBUMON(0)

            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = intBumon

            blnTax = gobjBumon.fnc部門_get()

            If blnTax = True Then
                intTaxNO = gobjBumon.mudtBUMON(0).mintTAXNO
            End If
        End If

        '税率の取得
        If blnTax = True Then
            ReDim gobjTaxmf.mudtTAXMF(0)
            With gobjTaxmf
                .mintKAISYA = gintIni会社
                .mintCD = intTaxNO

                blnTax = .fncTAXMF_Check()

                '取得した税率の格納
                If blnTax = True Then
                    gobjCommDB.pfcGetSysdate()
                    If gobjTaxmf.mudtTAXMF(0).mintZDATE = Nothing Or gobjTaxmf.mudtTAXMF(0).mintZDATE > gobjCommDB.mintSYSDATE Then
                        decTaxRitu = .mdecRITU1
                    Else
                        decTaxRitu = .mdecRITU2
                    End If
                End If
            End With
        End If

        If blnTax = False Then
            strWork = "税率の取得失敗。 税率 = 0"
            subPutLog(strWork)
        End If

        With gobj共通TAX
            .mdecTAXInData = dec税込額       '変換したい額
            .mintInType = int端数処理        '１：四捨五入　２：切り上げ　３：切り捨て
            .mintInKeta = 0                  '小数点下桁数（０は整数）
            .mintTAX = decTaxRitu          '消費税率（１の位まで）　ex）８％　８　５％なら　５
            .subTAXOut()
        End With

        Return (gobj共通TAX.mdecTAXOutData)   '戻り値
    End Function

    '********************************************************************************
    '　機能：プリンターが使用可能かどうかを判別する
    '　戻り値：使用可能なプリンターの名称、失敗のときは、空文字列
    '　引数：プリンタ名
    '********************************************************************************
    Public Function fncCheckPrinter(ByVal strMyPrinter As String) As String
        ' Choice order: the requested name as soon as it appears among the installed printers,
        ' then gstrIniプリンター if it is installed, then the default printer. With no printers or no
        ' default, the result is empty. For a request of A that is not installed and a setting of
        ' B that is, B is returned.
        Dim strDefaultPrinterName As String = ""
        Dim blnIniPrinter As Boolean = False
        Dim objPI As System.Drawing.Printing.PrinterSettings

        objPI = New System.Drawing.Printing.PrinterSettings

        ' インストールされているすべてのプリンターをリストする
        ' PrinterSettings.InstalledPrintersは、
        ' インストールされているプリンター名のコレクションを返す
        For Each sPrinter As String In _
            System.Drawing.Printing.PrinterSettings.InstalledPrinters

            ' One PrinterSettings object is reused, and pointing its PrinterName at each entry is
            ' what makes IsDefaultPrinter answer for that printer.
            objPI.PrinterName = sPrinter

            If objPI.IsDefaultPrinter Then
                'デフォルトのプリンタを取得
                strDefaultPrinterName = sPrinter
            End If

            If sPrinter = gstrIniプリンター Then
                blnIniPrinter = True
            End If


            If sPrinter = strMyPrinter Then
                Return strMyPrinter
            End If
        Next sPrinter

        If blnIniPrinter = True Then
            Return gstrIniプリンター
        Else
            Return strDefaultPrinterName
        End If
    End Function

    '********************************************************************************
    '　機能：対象文字列（Null or 空白）をゼロ文字列にする関数 
    '　引数：
    '　戻値：
    '　備考：
    '********************************************************************************
    Public Function fncCheckNothing(ByVal objValue As Object) As String
        Dim strWork As String = ""

        ' Only Nothing becomes "0". Other values have commas and backslashes stripped, so "\1,200"
        ' returns "1200", while a blank string comes back blank.
        If objValue Is Nothing Then
            Return "0"
        End If
        strWork = Replace(objValue.ToString, ",", "")
        strWork = Replace(strWork, "\", "")

        Return strWork

    End Function

    '********************************************************************************
    '　機能：対象文字列（Null又は空白）をゼロ文字列にする関数 
    '　引数：
    '　戻値：
    '　備考：
    '********************************************************************************
    Public Function fncCheck_CInt(ByVal strValue As String) As Integer
        Dim strWork As String

        ' Trim turns Nothing into an empty string, so both Nothing and whitespace give 0. Commas,
        ' slashes and colons are removed first, so "1,234" gives 1234 and "12:30" gives 1230. Any
        ' other non-numeric text makes CInt throw, and a value beyond the Integer range overflows.
        If Trim(strValue) = "" Then
            Return 0
        End If

        strWork = Replace(strValue, ",", "")
        strWork = Replace(strWork, "/", "")
        strWork = Replace(strWork, ":", "")

        Return CInt(strWork)

    End Function

    '********************************************************************************
    '　機能：対象文字列（Null又は空白）をゼロ文字列にする関数 
    '　引数：
    '　戻値：
    '　備考：
    '********************************************************************************
    Public Function fncCheck_CLng(ByVal strValue As String) As Long
        Dim strWork As String

        ' Follows the same rules as fncCheck_CInt but returns a Long, so longer digit runs such as
        ' "12:30:45" (giving 123045) fit. Other characters still make it throw.
        If Trim(strValue) = "" Then
            Return 0
        End If

        strWork = Replace(strValue, ",", "")
        strWork = Replace(strWork, "/", "")
        strWork = Replace(strWork, ":", "")

        Return CLng(strWork)

    End Function

    '********************************************************************************
    '　機能：バイト数を取得した文字列を指定バイト数になるまで続けて返す。
    '　引数：
    '　戻値：
    '　備考：
    '********************************************************************************
    Public Function fncPadRightByte(ByVal strSorce As String, ByVal intWidth As Integer) As String
        Dim intByte As Integer
        Dim strTmp As String

        strTmp = strSorce

        ' Width is counted in Shift_JIS bytes, not characters: "あA" is 3 bytes, so a width of 6
        ' appends 3 spaces. A string already at or over the width is returned unchanged, never
        ' cut.
        intByte = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strSorce)

        If intWidth > intByte Then
            strTmp = strSorce & Space(intWidth - intByte)
        End If

        Return strTmp
    End Function

    '********************************************************************************
    '　機能：文字列が指定バイト数となるように終端をトリムする。
    '　　　：バイト数が指定より中途半端なときは＋一文字分取得する
    '　引数：
    '　戻値：
    '　備考：
    '********************************************************************************
    Public Function fncTrimByteSize(ByVal strSorce As String, ByVal intWidth As Integer) As String
        Dim intLen As Integer
        Dim intByte As Integer
        Dim strRet As String

        strRet = strSorce

        ' Characters are dropped from the end one at a time until the byte count fits. So "あいう" (6
        ' bytes) at width 5 becomes "あい" (4 bytes), ending short rather than splitting a
        ' character. The loop stops at length 1, so a width smaller than the first character still
        ' returns that character, and an empty source returns empty.
        For intLen = strSorce.Length To 1 Step -1

            strRet = strSorce.Substring(0, intLen)

            intByte = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strRet)

            If intByte <= intWidth Then
                Exit For
            End If
        Next
        Return strRet
    End Function

    '********************************************************************************
    '　機能：文字列に2バイト文字が含まれているか
    '　引数：文字列
    '　戻値：True - 含まれている
    '　　　：False- 含まれていない
    '　備考：
    '********************************************************************************
    Public Function fncCheck_2ByteStr(ByVal strStr As String) As Boolean
        Dim intLen As Integer
        Dim intByte As Integer

        ' Any character that takes two Shift_JIS bytes makes the byte count exceed the length.
        ' Half-width katakana take one byte, so a string made only of them counts as having none.
        intByte = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strStr)

        intLen = strStr.Length

        If intLen = intByte Then
            Return False    '2バイト文字が含まれていない
        End If

        Return True    '2バイト文字が含まれている
    End Function


    '********************************************************************************
    '　機能：文字列を/区切りの日付に変換して戻す
    '　引数：
    '　戻値：
    '　備考：
    '********************************************************************************
    Public Function fcCheckDate(ByVal strValue As String) As String
        Dim intDate As Integer
        Dim strSysDate As String
        Dim strDate As String

        ' Missing leading parts are filled from today's yyyyMMdd. One or two digits give a day of
        ' this month, three or four digits a month and day of this year, and five or six digits
        ' get this century's first two digits added. Seven digits take only the first digit of the
        ' year, so "0315" becomes this year's 03/15.
        strDate = strValue.Replace("/", "")
        strSysDate = Format(Now(), "yyyyMMdd")

        ' Input that is empty once slashes are removed returns today's date.
        If strDate = "" Then
            Return Format(Now(), "yyyy/MM/dd")
        End If

        Select Case Len(strDate)
            Case 1, 2    '　日だけ
                intDate = CInt(strSysDate.Substring(0, 6)) * 100 + CInt(strDate)
            Case 3, 4         '　月日だけ 
                intDate = CInt(strSysDate.Substring(0, 4)) * 10000 + CInt(strDate)
            Case 5, 6         '　年月日 
                intDate = CInt(strSysDate.Substring(0, 2)) * 1000000 + CInt(strDate)
            Case 7
                intDate = CInt(strSysDate.Substring(0, 1)) * 10000000 + CInt(strDate)
            Case 8
                intDate = CInt(strDate)
        End Select

        ' More than 8 digits matches no case and leaves intDate at 0, which does not form a valid
        ' date. That case, and any impossible date such as month 13, fails IsDate and returns an
        ' empty string. Non-digit input makes CInt throw before this point.
        If IsDate(Format(intDate, "####/##/##")) Then
            Return Format(intDate, "####/##/##")
        End If

        Return ""

    End Function
End Module
