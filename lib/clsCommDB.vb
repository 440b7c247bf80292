Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

'============================================================================
'	Class		: mclsCommDB
'	Content		: 汎用ＤＢクラス　共通設定の読込、接続、システム日付、ログ
'============================================================================
Namespace clsCommDB
    ''' <summary>
    ''' Holds the loaded settings, the Oracle connection object, the database date and time, and the
    ''' error log writer. pfc共通開始 must succeed before pfcDBOpen, because the connection string comes
    ''' from the loaded settings.
    ''' </summary>
    Public Class mclsCommDB

        '共通設定（INI\共通設定.xml、Shift_JIS）
        Public Structure CommonIni
            ''' <summary>
            ''' XmlSerializer fills these fields by matching XML element names, so renaming a field
            ''' breaks loading. Every field is a String, flags and paths alike, and an element
            ''' absent from the file leaves its field Nothing.
            ''' </summary>
            Dim Xml会社 As String
            Dim Xml店舗 As String
            Dim Xml名称 As String
            Dim Xml端末 As String
            Dim Xml端末名称 As String
            Dim Xml担当者 As String
            Dim Xml複数起動 As String
            Dim Xmlオラクル As String
            Dim XmlCSV_READ_PATH As String
            Dim XmlCSV_READ_PATHLast As String
            Dim XmlCSV_READ_Last As String
            Dim XmlCSV_WRITE_PATH As String
            Dim XmlCSV_WRITE_PATHLast As String
            Dim XmlCSV_WRITE_Last As String
            Dim XmlEXCEL_PATH As String
            Dim XmlPDF_PATH As String
            Dim XmlLOG_PATH As String
            Dim XmlLOG As String
            Dim Xml端末Level As String
            Dim Xml担当Level As String
            Dim XmlメンテMode As String
            Dim Xml実行チェック As String
            Dim XmlSuperPassWord As String
            Dim XmlPrintNo As String
            Dim Xml検索 As String
            Dim Xml処理店舗 As String
            Dim Xml週開始曜日 As String
            Dim Xmlプリンター As String
            Dim Xml合計検証 As String
            Dim Xml複数実行 As String
            Dim Xml履歴実行 As String
            Dim XmlMATE As String
            Dim Xml発仕分配 As String
            Dim Xml伝票変更Pass As String
            Dim Xml伝票削除Pass As String
            Dim Xml下代表示 As String
        End Structure

        ''' <summary>
        ''' This is appended to mstrPATH, so mstrPATH should have no trailing backslash: "C:\APP"
        ''' gives "C:\APP\INI\共通設定.xml".
        ''' </summary>
        Public Const C_INI_FILE As String = "\INI\共通設定.xml"

        ''' <summary>
        ''' Base folder for the settings file and for a relative log folder. It must be set before
        ''' pfc共通開始.
        ''' </summary>
        Public mstrPATH As String = ""
        Public Xml初期設定 As CommonIni
        Public mcnnMate As New OracleConnection("")  '開く前から在る。接続文字列は pfcDBOpen で渡す

        ''' <summary>
        ''' Filled by pfcGetSysdate from the database clock, not the PC clock. It is zero until then
        ''' and again after psb共通終了.
        ''' </summary>
        Public mintSYSDATE As Integer           'yyyyMMdd
        Public mintSYSDATE_Time As Integer      'HHmmss
        ''' <summary>
        ''' Last value drawn by pfcGetLabelSEQ_999. Each successful call consumes a new sequence
        ''' number, whether or not the caller uses it.
        ''' </summary>
        Public mintLabelSEQ_999 As Long

        '共通開始：共通設定を読み込む。無い・読めない時は False
        Public Function pfc共通開始(ByVal frm As Object) As Boolean
            Dim strIniPath As String = mstrPATH & C_INI_FILE
            ' A missing file returns False without writing anything to the error log.
            If File.Exists(strIniPath) = False Then
                Return False
            End If
            Try
                ' The file is decoded as Shift_JIS. A file saved in another encoding without a BOM
                ' garbles the Japanese element names, and deserialization then fails.
                Using mReader As New StreamReader(strIniPath, Encoding.GetEncoding("Shift_JIS"))
                    ' The whole structure is replaced only on success. If Deserialize throws,
                    ' Xml初期設定 keeps its earlier values.
                    Xml初期設定 = CType(New XmlSerializer(GetType(CommonIni)).Deserialize(mReader), CommonIni)
                End Using
            Catch ex As Exception
                ' Read and parse errors are swallowed here and not logged.
                Return False
            End Try
            Return True
        End Function

        '共通終了：接続の後始末は呼び出し側。ここでは保持中の日付を消す
        Public Sub psb共通終了()
            mintSYSDATE = 0
            mintSYSDATE_Time = 0
        End Sub

        'データベース接続
        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string is taken straight from the loaded settings, so it is
                ' Nothing when pfc共通開始 was never run or failed.
                mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
                ' Opening a connection that is already open throws in ADO.NET. That case is logged
                ' and returns False, even though the connection stays open.
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                psbログ出力ERR("pfcDBOpen", "", ex)
                Return False
            End Try
        End Function

        'データベースのシステム日付・時刻
        Public Function pfcGetSysdate() As Boolean
            Try
                ' Date and time come from one SELECT, so both share a single SYSDATE instant. They
                ' are returned as digit strings, so CInt turns "093005" into 93005 for 09:30:05.
                Dim dtb As DataTable = fncSelect(mcnnMate, "SELECT TO_CHAR(SYSDATE,'YYYYMMDD') D, TO_CHAR(SYSDATE,'HH24MISS') T FROM DUAL")
                mintSYSDATE = CInt(dtb.Rows(0)("D"))
                mintSYSDATE_Time = CInt(dtb.Rows(0)("T"))
                Return True
            Catch ex As Exception
                psbログ出力ERR("pfcGetSysdate", "", ex)
                Return False
            End Try
        End Function

        'ラベル用シーケンス SEQ_999 の次の値
        Public Function pfcGetLabelSEQ_999() As Boolean
            Try
                ' NEXTVAL is the only column, so the value is read from Rows(0)(0).
                mintLabelSEQ_999 = CLng(fncSelect(mcnnMate, "SELECT SEQ_999.NEXTVAL FROM DUAL").Rows(0)(0))
                Return True
            Catch ex As Exception
                psbログ出力ERR("pfcGetLabelSEQ_999", "", ex)
                Return False
            End Try
        End Function

        'エラーログ：XmlLOG_PATH フォルダ（相対は mstrPATH から）の XmlLOG ファイルに１行追加
        Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
            ' XmlLOG_PATH is Nothing when its element is absent. It is turned into "", which then
            ' resolves to mstrPATH itself.
            Dim strDir As String = If(Xml初期設定.XmlLOG_PATH, "")
            ' A relative folder is resolved against mstrPATH: "C:\APP" with "LOG" gives
            ' "C:\APP\LOG".
            If Path.IsPathRooted(strDir) = False Then
                strDir = Path.Combine(mstrPATH, strDir)
            End If
            ' An empty or absent XmlLOG falls back to the file name MATE_ERR.LOG.
            Dim strFile As String = Path.Combine(strDir, If(String.IsNullOrEmpty(Xml初期設定.XmlLOG), "MATE_ERR.LOG", Xml初期設定.XmlLOG))
            Try
                ' CreateDirectory does nothing when the folder already exists, so running it on
                ' every call is harmless.
                Directory.CreateDirectory(strDir)
                ' Writes one line per error: timestamp, program id, message and SQL. CR LF pairs
                ' inside the message or SQL become spaces so each entry stays on one line. A
                ' Nothing ex writes an empty message.
                File.AppendAllText(strFile, String.Format("{0:yyyy/MM/dd HH:mm:ss} {1} {2} {3}", Now, strPGMID,
                                   If(ex Is Nothing, "", ex.Message), strSQL).Replace(vbCrLf, " ") & vbCrLf, Encoding.Default)
            Catch
                'ログが書けない時は何もしない
            End Try
        End Sub

    End Class
End Namespace
