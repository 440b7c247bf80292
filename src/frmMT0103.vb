' Polls for handheld-terminal and register data files and loads their rows into the head-office
' database, showing counts and progress on a small form. The constructor and Load read two
' Shift_JIS XML settings files, and Shown opens the database and starts Timer1. The first tick
' runs subLoop, which keeps cycling until mblnLoop is cleared. Each cycle handles one IP-named
' folder under the Handy directory through subSyori_Handy and, when enabled, the register folders
' listed in REGMF through subSyori_Pos. HT.dat rows go through fncToDBfromHT, and the shared
' counters and the pending-slip state decide when a slip is inserted.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Public Class frmMT0103
    ''' <summary>
    ''' Display and mode switches read from MT0103_集配信.xml; fields declared with Dim inside a
    ''' Structure are public, which is what lets XmlSerializer fill them.
    ''' </summary>
    Public Structure XmlData
        Dim XmlRadioHandy As String
        Dim XmlPos As String
        Dim XmlShow As String
    End Structure

    ''' <summary>
    ''' Field widths of an HT record, read from Handy.xml as strings; fncReadHandyIni checks that
    ''' each one is numeric and subToArrayHtFormat slices records in exactly this field order.
    ''' </summary>
    Public Structure HandyIni
        Dim XmlMyPrinter As String
        Dim XmlPort As String
        Dim XmlBaudRate As String
        Dim XmlModem As String
        Dim Xml桁数_区分 As String
        Dim Xml桁数_店番 As String
        Dim Xml桁数_号機 As String
        Dim Xml桁数_汎用 As String
        Dim Xml桁数_JAN As String
        Dim Xml桁数_数量 As String
        Dim Xml桁数_日付 As String
        Dim Xml桁数_時刻 As String
        Dim Xml桁数_担当 As String
        Dim Xml桁数_仕入先 As String
    End Structure
    ''' <summary>
    ''' Filled by fncReadHandyIni in Load, so it must be read before any HT.dat record is split.
    ''' </summary>
    Public gudtMyIni As HandyIni

    Private mudtXMLini As XmlData
    ''' <summary>
    ''' True while subLoop is running; FormClosing refuses to close while it is set, and btnQuit,
    ''' subMySleep and the quit-time check in subLoop all work through it.
    ''' </summary>
    Private mblnLoop As Boolean = False

    ''' <summary>
    ''' Per-file counters reset by subInitBefore and shown by subDispResult; the 仕入/返品 counts and
    ''' the 棚卸/移動 line numbers also mean that a slip is still waiting to be inserted.
    ''' </summary>
    Private mint対象件数 As Integer = 0
    Private mint正常件数 As Integer = 0
    Private mint内容不正件数 As Integer = 0
    Private mint仕入Count As Integer = 0
    Private mint返品Count As Integer = 0
    Private mint棚卸行番号 As Integer = 0
    Private mint移動出行番号 As Integer = 0

    ''' <summary>
    ''' Slip number (汎用 field) of the last 仕入 or 返品 row written; subCheckDbInsert compares the next
    ''' row against it to find where a slip ends.
    ''' </summary>
    Private mint前回仕入伝票 As Integer = 0
    Private mint前回返品伝票 As Integer = 0

    Private mlngRecCount As Long = 0    'レコード件数 @@@@

    ''' <summary>
    ''' Index of the IP folder that the next subSyori_Handy call will process, giving one folder per
    ''' loop cycle in turn.
    ''' </summary>
    Private mintN As Integer = 0

    ''' <summary>
    ''' Startup order matters: the log is opened first, then the settings are read, and the form
    ''' layout depends on the XmlShow, XmlPos and XmlRadioHandy values just read.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Kept off until Shown has opened the database, so that no tick can start processing
        ' earlier.
        Timer1.Enabled = False

        'ログファイル書込 Start
        subPutLog("AppStart ******************************")

        'ini ファイル取得
        If fncReadMyIni() <> 0 Then
            ' A missing file (-1) or an unreadable file (-2) both end the process at once with
            ' End, before the form is ever shown.
            Dim strErr As String = "設定ファイル(MT0103_集配信.Xml)の取得に失敗しました。" & vbCrLf & _
                                   "        集配信 の起動を中止します。"
            MessageBox.Show(strErr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            subPutLog("ReadXml Error   :" & strErr)
            End    '強制終了
        End If

        '表示Mode
        '　終了のみ画面
        Select Case mudtXMLini.XmlShow
            ' "0" hides the form, "1" shrinks it to a 260x50 strip that is not top-most, and any
            ' other value keeps the designer layout.
            Case "0"
                Me.Visible = False      '無表示
            Case "1"
                Me.TopMost = False
                Me.Width = 260
                Me.Height = 50
            Case Else
                'NO_ACTION
        End Select
        lblTenpo.Text = ""
        ' Both flags are compared as the string "1"; when neither is "1" the title stays as
        ' designed and the loop will do no work.
        If mudtXMLini.XmlPos = "1" And mudtXMLini.XmlRadioHandy = "1" Then
            '集信 ＆ 無線ﾊﾝﾃﾞｨｰ
            Me.Text = "集信 ＆ 無線ﾊﾝﾃﾞｨｰ"
        ElseIf mudtXMLini.XmlPos = "1" Then
            '集信
            Me.Text = "集信"
        ElseIf mudtXMLini.XmlRadioHandy = "1" Then
            ' In handheld-only mode the unused lblAccess2 column is cut off the compact strip, and
            ' the Quit button shifts left by the same width.
            If mudtXMLini.XmlShow = "1" Then
                Me.Width -= lblAccess2.Width
                btnQuit.Left -= lblAccess2.Width
            End If
            '無線ﾊﾝﾃﾞｨｰ
            Me.Text = "無線ﾊﾝﾃﾞｨｰ"
            lblAccess1.Text = "ＩＰ"
            lblAccess2.Visible = False
            lblReg.Visible = False
        End If
        ' Puts the form's right edge at the horizontal centre of the working area; for example, a
        ' 1920-pixel-wide area and a 260-pixel form give Left = 960 - 260 = 700.
        Me.Left = My.Computer.Screen.WorkingArea.Width \ 2 - Me.Width

    End Sub

    ''' <summary>
    ''' Runs after the constructor: the main start-up must succeed, the Handy folder and its backup
    ''' subfolder are created if absent, and the record width is derived from Handy.xml.
    ''' </summary>
    Private Sub MT0103_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strErr As String = ""
        Dim strDir As String

        If fncStartMain() = False Then
            End     '強制終了
        End If

        ' The backup folder under Handy receives processed files and the rotated log, and it is
        ' cleaned at exit, so both folders must exist before the loop runs.
        strDir = gstrAPL_PATH & C_DIR_HANDY
        If My.Computer.FileSystem.DirectoryExists(strDir) = False Then
            My.Computer.FileSystem.CreateDirectory(strDir)
        End If
        strDir = gstrAPL_PATH & C_DIR_HANDY & C_DIR_BACK
        If My.Computer.FileSystem.DirectoryExists(strDir) = False Then
            My.Computer.FileSystem.CreateDirectory(strDir)
        End If

        lbl対象件数.Text = ""
        lbl正常件数.Text = ""
        lbl内容不正件数.Text = ""
        lbl書込失敗件数.Text = ""
        lblResultMsg.Text = ""
        lblResultMsg.ForeColor = Color.Blue

        lblDenp.Text = ""
        lblRegNo.Text = ""
        lblUriFile.Text = ""
        lblUriResult.Text = ""

        'Handy.xmlﾁｪｯｸ @@@@@ 1.0.4.8---------------------------------Start--------
        gintDataKeta = fncReadHandyIni()
        ' fncReadHandyIni returns a negative code for a missing file, a parse error or a
        ' non-numeric width, and otherwise the total of the field widths.
        If gintDataKeta < 0 Then
            strErr = "設定ファイル Handy.xmlが無いか、又は 設定内容が不正です。"
            MessageBox.Show(strErr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.Close()
        End If

        ' Shows the total field width, for example "54桁モード", so the record layout in use can be
        ' seen on screen.
        lblDataKeta.Text = gintDataKeta.ToString & "桁モード"
        'Handy.xmlﾁｪｯｸ @@@@@ 1.0.4.8---------------------------------End----------
    End Sub

    ''' <summary>
    ''' The database is opened here rather than in Load so the form is already visible; a non-empty
    ''' return string is the error message and ends the process.
    ''' </summary>
    Private Sub MT0103_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim strErr As String = ""

        strErr = fncInitDB()
        If strErr <> "" Then
            MessageBox.Show(strErr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End     '強制終了
        End If

        lblCircle.ForeColor = Color.GreenYellow
        ' Starting the timer is what eventually starts subLoop; the colour of lblCircle signals
        ' the idle state.
        Timer1.Enabled = True

    End Sub

    '終了時
    Private Sub frmMT0103_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is blocked while the loop runs; Quit first clears mblnLoop, and Timer1_Tick then
        ' calls Me.Close once subLoop has returned.
        If mblnLoop = True Then
            e.Cancel = True
        End If
    End Sub

    '終了処理
    Private Sub MT0103_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Shutdown: rotate the log, delete old backups, then release the database objects; the
        ' last log line is written after the database is closed.
        Dim strFile As String
        Dim strBack As String

        'ログファイル書込 End
        strFile = gstrAPL_PATH & C_DIR_HANDY & "\" & C_FILE_LOG
        strBack = gstrAPL_PATH & C_DIR_HANDY & C_DIR_BACK & "\" & C_FILE_LOG
        ' Moves the log to the backup folder once it exceeds 700 KB (716,800 bytes), overwriting
        ' any earlier backup of the same name.
        subCheckSize_Move(strFile, strBack, 700)

        ' With True, subSyori_Handy only deletes backup files older than two months in each IP
        ' folder and processes no data.
        subSyori_Handy(True)
        mblnLoop = False

        ' Ends the common DB session and closes the connection before the shared object is
        ' released.
        gobjCommDB.psb共通終了()
        gobjCommDB.mcnnMate.Close()
        gobjCommDB = Nothing

        'ログファイル書込 End
        subPutLog("AppQuit ******************************")
    End Sub

    'ini ﾌｧｲﾙの読込
    Private Function fncReadMyIni() As Integer

        ' Returns 0 on success, -1 when the file is missing and -2 when it cannot be deserialized;
        ' the reader is closed on both paths.
        Const INI_Char As String = "Shift_JIS"
        '       ------------------------
        Dim ioEncode As Encoding = Encoding.GetEncoding(INI_Char)
        Dim mSz As New XmlSerializer(GetType(XmlData))
        '       ------------------------
        Dim strIniPath As String = My.Application.Info.DirectoryPath & "\INI\MT0103_集配信.xml"

        If My.Computer.FileSystem.FileExists(strIniPath) = False Then
            Return -1
        End If
        ' The file is decoded as Shift_JIS, so the XML must be saved in that encoding for the
        ' Japanese text to survive.
        Dim mReader As New StreamReader(strIniPath, ioEncode)
        Try
            Me.mudtXMLini = CType(mSz.Deserialize(mReader), XmlData)
            mReader.Close()
        Catch ex As Exception
            '例外が発生したとき
            mReader.Close()
            Return -2
        End Try
        Return 0
    End Function

    'ini ﾌｧｲﾙの読込
    Private Function fncReadHandyIni() As Integer

        ' Returns -1 if Handy.xml is missing, -2 if it fails to deserialize, -3 if any width is
        ' not numeric, and otherwise the sum of all ten widths.
        Const INI_Char As String = "Shift_JIS"
        '       ------------------------
        Dim ioEncode As Encoding = Encoding.GetEncoding(INI_Char)
        Dim mSz As New XmlSerializer(GetType(HandyIni))
        '       ------------------------
        Dim int総桁数 As Integer = 0    '@@@@@ 1.0.4.8 

        Dim strIniPath As String = My.Application.Info.DirectoryPath & "\INI\Handy.xml"

        If My.Computer.FileSystem.FileExists(strIniPath) = False Then
            Return -1
        End If
        Dim mReader As New StreamReader(strIniPath, ioEncode)
        Try
            Me.gudtMyIni = CType(mSz.Deserialize(mReader), HandyIni)
            mReader.Close()
        Catch ex As Exception
            '例外が発生したとき
            mReader.Close()
            Return -2
        End Try

        '@@@@@ 1.0.4.8-------------------------Start--------
        ' 桁数 数値ﾁｪｯｸ 
        If IsNumeric(Me.gudtMyIni.Xml桁数_区分) = False Then
            ' Every width is checked before any conversion, so CInt below never sees a non-numeric
            ' value.
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_店番) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_号機) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_汎用) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_JAN) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_数量) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_日付) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_時刻) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_担当) = False Then
            Return -3
        End If
        If IsNumeric(Me.gudtMyIni.Xml桁数_仕入先) = False Then
            Return -3
        End If

        ' 桁数 ﾃﾞｰﾀｾｯﾄ 
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_区分)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_店番)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_号機)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_汎用)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_JAN)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_数量)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_日付)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_時刻)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_担当)
        int総桁数 += CInt(Me.gudtMyIni.Xml桁数_仕入先)
        ' The sum is the data part of one record; for example, widths 2,4,2,6,13,5,8,4,4,6 give
        ' 54, and fncToDBfromHT then reads 57-character records.
        Return int総桁数 '@@@@@ 1.0.4.8-------------------------End----------

    End Function

    '無操作一定時間でループ終了準備
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is one-shot: it is disabled first, and subLoop blocks this handler until
        ' mblnLoop is cleared, after which the form closes.
        Timer1.Enabled = False
        mblnLoop = True
        subLoop()
        '自動的に強制終了して、集配信を再起動する
        Me.Close()
    End Sub

    'ループ
    Private Sub subLoop()
        ' Each pass processes at most one IP folder and then the registers, pauses about a second,
        ' and checks the quit time; UI events are pumped with DoEvents, so Quit is handled inside
        ' the loop.
        Do While mblnLoop = True
            lblCircle.ForeColor = Color.GreenYellow
            lblCircle.Refresh()
            If mudtXMLini.XmlRadioHandy = "1" Then
                '無線ハンディー処理
                subSyori_Handy(False)
            End If
            ' Lets the form repaint and react to Quit between the handheld and register steps.
            Application.DoEvents()    'Waitの代わり

            If mudtXMLini.XmlPos = "1" Then
                'PC処理(POS受信処理)
                subSyori_Pos()
            End If

            lblCircle.ForeColor = Color.GreenYellow
            lblCircle.Refresh()
            ' The pause returns early if Quit clears mblnLoop.
            subMySleep(1000)

            ' glngQuitDateTime and the current time minus two minutes are both compared as
            ' yyyyMMddHHmm numbers, so the loop stops once the quit time is more than two minutes
            ' in the past.
            If glngQuitDateTime < CLng(Format(Now.AddMinutes(-2), "yyyyMMddHHmm")) Then
                '自動的に強制終了して、集配信を再起動する
                mblnLoop = False
                ' If EndHostMsHT.exe is present it is launched hidden, and the loop then ends and
                ' the form closes.
                Dim shellFile As String = gstrAPL_PATH & "\EndHostMsHT.exe"
                If My.Computer.FileSystem.FileExists(shellFile) Then
                    Shell(shellFile, AppWinStyle.Hide)
                End If
            End If
        Loop
    End Sub

    Private Function fncGetRegInfo(ByVal strFileName As String) As Integer

        Return 0

    End Function

    'ﾌｧｲﾙ名変更
    Private Function fncReName(ByVal strFileName As String, ByVal strReFileName As String) As Boolean
        ' RenameFile takes only the new file name, not a path, so the file stays in its folder;
        ' any failure is reported as False instead of being thrown.
        Try
            'ﾌｧｲﾙ名の変更
            My.Computer.FileSystem.RenameFile(strFileName, strReFileName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Waits about intTimeOut milliseconds while pumping messages, and stops early as soon as
    ''' mblnLoop is False.
    ''' </summary>
    Public Sub subMySleep(ByVal intTimeOut As Integer)
        Dim dtmFrom As DateTime

        dtmFrom = Now.AddMilliseconds(intTimeOut)
        Do
            If mblnLoop = False Then
                Exit Do
            End If
            Application.DoEvents()
        Loop While Now < dtmFrom

    End Sub

    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        ' Only asks the loop to stop; the actual close happens when Timer1_Tick resumes after
        ' subLoop returns.
        mblnLoop = False
    End Sub

    '古いﾌｧｲﾙ消去
    Private Sub subDeleteOldFile(ByVal strDir As String)
        ' Deletes every top-level file in strDir that was created more than two months before now.
        Dim objFile As FileInfo
        For Each eFile As String In My.Computer.FileSystem.GetFiles(strDir)
            objFile = My.Computer.FileSystem.GetFileInfo(eFile)
            ' Uses the file creation time, not the last write time, for the age test.
            If objFile.CreationTime.AddMonths(2) < Now Then
                My.Computer.FileSystem.DeleteFile(eFile)
            End If
        Next
    End Sub

    'ログファイルサイズﾁｪｯｸ
    Private Sub subCheckSize_Move(ByVal strFileName As String, ByVal strBackFile As String, ByVal lngMaxKbyte As Long)

        ' lngMaxKbyte is in KB; the file is copied over strBackFile and then deleted, so the next
        ' log write starts a new file.
        Dim objFileInf As FileInfo

        If My.Computer.FileSystem.FileExists(strFileName) = True Then
            Dim lngLength As Long
            objFileInf = My.Computer.FileSystem.GetFileInfo(strFileName)
            lngLength = objFileInf.Length
            ' For example, 700 gives a limit of 716,800 bytes, and a 716,801-byte log is moved.
            If lngLength > lngMaxKbyte * 1024 Then
                'ログファイルMove
                My.Computer.FileSystem.CopyFile(strFileName, strBackFile, True)
                My.Computer.FileSystem.DeleteFile(strFileName)
            End If
        End If

    End Sub

    Private Sub TestLock()
        Dim intFile As Integer
        Dim strLine As String
        Dim strFileName As String = gstrAPL_PATH & "\Handy\10.1.1.191\ShareTestUrisend.dat"
        intFile = 1
        FileOpen(intFile, strFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.LockReadWrite)
        strLine = "60" & "000100" & "300070" & "001192" & "305503200200000000000000000001+0005+0001" & "200005080128444443+000003501419360030下の段          " & vbCrLf
        FilePut(intFile, strLine)
        strLine = "60" & "000100" & "300070" & "002978" & "488135621000000000000000000001+0001+0000" & "250005080128444443+000003501419390030本の上の段      " & vbCrLf
        FilePut(intFile, strLine)
        strLine = "61" & "000100" & "300070" & "001+00014500+000690+00012400+00012400" & "+00000000080128141945444441+0000000000000000000000001        0" & vbCrLf
        FilePut(intFile, strLine)
        FileClose(intFile)

    End Sub

    '各ﾌｫｰﾏｯﾄをDBに格納する処理
    '　　HT.dat
    Private Sub Syori_HTdat(ByVal strFileName As String)
        ' Handles one received HT.dat: checks its format, converts it into the HTALL file if
        ' needed, writes each record to the database and shows the result.
        Dim intChk As Integer
        Dim strMsg As String
        Dim strAllUrisend As String

        strMsg = ""
        strAllUrisend = ""
        intChk = fncCheckFileFormat(strFileName)
        ' fncCheckFileFormat returning 1 means the file needs conversion, and -1 means the file is
        ' rejected and moved to the backup folder; other values go straight on.
        If intChk = 1 Then
            subReMakeToNewFormat(True, strFileName)
        ElseIf intChk = -1 Then
            strMsg = "●HT.dat受信データのフォーマットが不正です。処理を中止します。"
            subPutLog(strMsg)
            subMoveToBackDir(strFileName)
            Exit Sub
        End If

        ' Everything after this point works on the combined HTALL file, not on the file that was
        ' passed in; if it does not exist there is nothing to do.
        strFileName = Application.StartupPath & C_DIR_HANDY & "\" & C_FILE_HTALL
        If My.Computer.FileSystem.FileExists(strFileName) = False Then
            Exit Sub
        End If

        subInitBefore()

        ' The processing date is today as an eight-digit year-month-day integer, and it is logged
        ' with the start message.
        gintPC処理日 = CInt(Format(Today, "yyyyMMdd"))
        subPutLog("送信処理 開始　処理日=" & gintPC処理日.ToString)

        ' An empty return means every record was flagged; only then is HTALL moved to backup, so a
        ' run that stopped part-way leaves it in place for the next pass.
        strMsg = fncToDBfromHT(strFileName)
        If strMsg <> "" Then
            subPutLog("● " & strMsg)
        Else
            subReMakeToNewFormat(False, strFileName)  'HTALL.datをバックアップフォルダに移す
        End If
        subDispResult()

    End Sub

    ''' <summary>
    ''' Resets the screen, the counters, the pending-slip buffers and the shared write-failure count
    ''' before each HTALL run, and reloads the lookup tables that the row checks use.
    ''' </summary>
    Private Sub subInitBefore()

        lbl対象件数.Text = ""
        lbl正常件数.Text = ""
        lbl内容不正件数.Text = ""
        lbl書込失敗件数.Text = ""
        lblResultMsg.Text = "データを本部データベースへ送信中 ・・・"
        lblResultMsg.ForeColor = Color.Blue
        lblResultMsg.Refresh()
        Me.Cursor = Cursors.WaitCursor
        Me.Refresh()

        ' Clearing these counters also drops any pending-slip state, so subCheckInsert cannot
        ' insert a slip left over from an earlier file.
        mlngRecCount = 0
        mint対象件数 = 0
        mint正常件数 = 0
        mint内容不正件数 = 0
        mint仕入Count = 0
        mint返品Count = 0
        mint棚卸行番号 = 0
        mint移動出行番号 = 0
        modToDB.gint書込失敗件数 = 0
        ProgressBar1.Value = 0

        ' The slip buffers are cleared together with their counters, so buffer contents and counts
        ' stay in step.
        subClearT()

        subClear仕入()
        subClear仕入Mate2()
        subClear返品()
        subClear棚卸()
        subClear移動()

        'インデックスTBL取得
        Const MP_COLOR As Integer = 8
        ' Both index tables are refreshed on every run, so changes to the master data are picked
        ' up without a restart.
        subMF_Index_Get_その他名(gdtbCOLOR, MP_COLOR, Nothing) ''@@@@@ 1.2.1.4 ADD
        subMF_Index_Get_Tenpo(Nothing)

    End Sub

    ''' <summary>
    ''' Builds the result message from the invalid-row count and the shared write-failure count, and
    ''' logs the totals.
    ''' </summary>
    Private Sub subDispResult()

        Dim strMsg As String = ""
        Dim strTmpMsg As String = "正常"
        Dim strTmpMsg2 As String = ""

        lbl対象件数.Text = mint対象件数.ToString
        lbl内容不正件数.Text = mint内容不正件数.ToString
        lbl書込失敗件数.Text = gint書込失敗件数.ToString
        Me.Cursor = Cursors.Default

        ' Invalid rows and write failures each add their own text in red; only when both counts
        ' are zero is the whole message replaced by the green success text.
        If mint内容不正件数 > 0 Then
            strMsg = "不正なデータがありました。F5 エラーデータ表示で確認して下さい。" & vbCrLf
            lblResultMsg.ForeColor = Color.Red
        End If
        If gint書込失敗件数 > 0 Then
            strMsg += vbCrLf & "データの送信に失敗したものがあります。 通信状態を確認して" & vbCrLf
            strMsg += "再度 F7 受信済データの本部送信 を行って下さい。"
            lblResultMsg.ForeColor = Color.Red
        End If
        If mint内容不正件数 = 0 And gint書込失敗件数 = 0 Then
            strMsg = "本部データベースへの送信を正常に終了しました。"
            lblResultMsg.ForeColor = Color.Green
        End If
        subPutLog("送信処理 終了    対象件数=" & mint対象件数.ToString & "    不正件数=" & mint内容不正件数.ToString & "    書込失敗件数=" & gint書込失敗件数.ToString)
        lblResultMsg.Text = strMsg
        lblResultMsg.Refresh()

    End Sub

    ''' <summary>
    ''' Reads HTALL as fixed-length random-access records, processes rows whose flag is A or B,
    ''' rewrites each one with its outcome flag in place, and stops at the first unknown flag.
    ''' </summary>
    Private Function fncToDBfromHT(ByVal strFileName As String) As String
        Dim ii As Long
        Dim ret As Integer
        Dim strRowData(9) As String
        Dim strRtMsg As String
        Dim intRecordLength As Integer

        ' The record length is the field total plus three: one flag character at the front and two
        ' more characters after the fields.
        intRecordLength = gintDataKeta + 3
        strRtMsg = ""
        gintFileNum = FreeFile()

        FileOpen(gintFileNum, strFileName, OpenMode.Random, OpenAccess.ReadWrite, , intRecordLength)
        ' Integer division drops a trailing partial record; for example, 580 bytes at 57 per
        ' record gives 10 records.
        mlngRecCount = LOF(gintFileNum) \ intRecordLength

        ' Maximum is one above the record count, so it stays positive even for an empty file.
        ProgressBar1.Maximum = mlngRecCount + 1
        ProgressBar1.Visible = True

        Dim strData As String
        For ii = 1 To mlngRecCount
            strData = Space(intRecordLength)

            ' The buffer is pre-sized to the record length so that FileGet reads exactly one
            ' record into it.
            FileGet(gintFileNum, strData, ii, True)

            'ﾌﾗｸﾞ桁(1桁)をみてB,C,E,ｽﾍﾟｰｽ?
            glngNowRecNum = ii
            ' A and B mean not yet done, and C and E were finished in an earlier run and are
            ' skipped; any other flag is counted and ends the run with an error message.
            Select Case strData.Substring(0, 1)
                Case "A", "B"
                    mint対象件数 += 1
                    subToArrayHtFormat(strData, strRowData)
                    '仕入、返品、棚卸、売変 処理
                    subCheckDbInsert(strRowData)

                    '書込処理
                    ret = fncSet_WriteData(strRowData)

                    ' The row's outcome code chooses the new flag; a failed rewrite ends the run,
                    ' because the file would no longer show which rows are done.
                    If 0 = fncReWriteFlg_B_E(ii, fncMake1Line(strRowData), ret) Then
                        'nop
                    Else
                        strRtMsg = "ﾌﾗｸﾞ桁の更新失敗、処理を中止します。"
                        subPutLog(strRtMsg & " Ret=" & ret.ToString)
                        Exit For    '強制終了
                    End If
                Case "C"
                    'nop
                Case "E"
                    'nop
                Case Else
                    ' The row is counted as a target even though it is not processed, so the
                    ' displayed total includes it.
                    mint対象件数 += 1
                    strRtMsg = "不正な受信データです、処理を中止します。"
                    subPutLog(strRtMsg & " Line=" & strData)
                    Exit For    '強制終了
            End Select

            '10件に１回表示
            If ii Mod 10 = 0 Then
                ' The bar and DoEvents run only on every tenth record, which keeps UI cost low on
                ' large files.
                ProgressBar1.Value = ii
                ProgressBar1.Refresh()
                Application.DoEvents()
            End If
        Next

        'ループ終了時
        subCheckInsert()

        ' The slips still pending after the last row are inserted just before this close, so the
        ' final slip is not lost.
        FileClose(gintFileNum)

        Return strRtMsg

    End Function

    ''' <summary>
    ''' Returns True when a row's key fields differ from the previous row's; the Static locals keep
    ''' their values between calls and between files, and start as Nothing, which VB compares equal
    ''' to "". A change of 区分 between "10" and "11" does not count, and for those two codes a change
    ''' of 汎用 is also ignored because that field may hold a line counter.
    ''' </summary>
    Private Function fncCheckChange(ByVal strRowData() As String) As Boolean

        Static strPrev区分 As String
        Static strPrev店番 As String
        Static strPrev号機 As String
        Static strPrev汎用 As String
        Static strPrev処理日 As String
        Static strPrev担当者 As String

        Dim blnCheck As Boolean = False

        ' Rows that switch only between 10 and 11 are treated as the same batch.
        If strRowData(HtFldNum.区分) <> strPrev区分 Then
            If strRowData(HtFldNum.区分) = "10" AndAlso strPrev区分 = "11" Then
                'nop
            ElseIf strRowData(HtFldNum.区分) = "11" AndAlso strPrev区分 = "10" Then
                'nop
            Else
                blnCheck = True
            End If
        End If
        If strRowData(HtFldNum.店番) <> strPrev店番 Then
            blnCheck = True
        End If
        If strRowData(HtFldNum.号機) <> strPrev号機 Then
            blnCheck = True
        End If
        If strRowData(HtFldNum.汎用) <> strPrev汎用 Then
            '行ｶｳﾝﾀｰの時もある。
            If strRowData(HtFldNum.区分) = "10" Or strRowData(HtFldNum.区分) = "11" Then
                'nop
            Else
                blnCheck = True
            End If
        End If
        If strRowData(HtFldNum.日付) <> strPrev処理日 Then
            blnCheck = True
        End If
        If strRowData(HtFldNum.担当) <> strPrev担当者 Then
            blnCheck = True
        End If

        ' The previous values are updated on every call, whatever the result.
        strPrev区分 = strRowData(HtFldNum.区分)
        strPrev店番 = strRowData(HtFldNum.店番)
        strPrev号機 = strRowData(HtFldNum.号機)
        strPrev汎用 = strRowData(HtFldNum.汎用)
        strPrev処理日 = strRowData(HtFldNum.日付)
        strPrev担当者 = strRowData(HtFldNum.担当)

        Return blnCheck

    End Function

    ''' <summary>
    ''' Inserts every slip that still has pending rows and zeroes its counter; it runs when the keys
    ''' change and after the last record.
    ''' </summary>
    Private Sub subCheckInsert()
        Dim blnRet As Boolean
        Dim strMsg As String = ""

        '仕入伝票 未insertを登録
        If mint仕入Count > 0 Then
            ' gintIniMATE = 1 selects the 仕入 insert routine, and any other value selects the Mate2
            ' variant; 返品 below follows the same rule.
            If gintIniMATE = 1 Then
                blnRet = fnc仕入_1伝票_Insert()
            Else
                blnRet = fnc仕入Mate2_1伝票_Insert()
            End If
            mint仕入Count = 0
        End If

        If mint返品Count > 0 Then
            If gintIniMATE = 1 Then
                blnRet = fnc返品_1伝票_Insert()
            Else
                blnRet = fnc返品Mate2_1伝票_Insert()
            End If
            mint返品Count = 0
        End If

        ' 棚卸 and 移動 are pending whenever their line number is above zero.
        If mint棚卸行番号 > 0 Then
            blnRet = fnc棚卸_1伝票_Insert()
            mint棚卸行番号 = 0
        End If

        If mint移動出行番号 > 0 Then
            blnRet = fnc移動_1伝票_Insert()
            mint移動出行番号 = 0
        End If

    End Sub

    'HTﾌｫｰﾏｯﾄに従えば、新ﾌｫｰﾏｯﾄが作成される。
    Private Sub subToArrayHtFormat(ByVal str1Line As String, ByRef strRowData() As String)
        ' Slices one record into strRowData using the Handy.xml widths in order, starting after
        ' the flag character at index 0; the caller must pass an array with at least ten slots.
        Dim i As Integer = 1    '1始まり

        i = 1   '先頭はﾌﾗｸﾞ桁なので
        ' For example, with 区分 width 2 and 店番 width 4, 区分 is characters 1-2 and 店番 is characters
        ' 3-6.
        strRowData(HtFldNum.区分) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_区分))
        i += CInt(gudtMyIni.Xml桁数_区分)
        strRowData(HtFldNum.店番) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_店番))
        i += CInt(gudtMyIni.Xml桁数_店番)
        strRowData(HtFldNum.号機) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_号機))
        i += CInt(gudtMyIni.Xml桁数_号機)
        strRowData(HtFldNum.汎用) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_汎用))
        i += CInt(gudtMyIni.Xml桁数_汎用)
        strRowData(HtFldNum.商品) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_JAN))
        i += CInt(gudtMyIni.Xml桁数_JAN)
        strRowData(HtFldNum.数量) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_数量))
        i += CInt(gudtMyIni.Xml桁数_数量)
        strRowData(HtFldNum.日付) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_日付))
        i += CInt(gudtMyIni.Xml桁数_日付)
        strRowData(HtFldNum.時刻) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_時刻))
        i += CInt(gudtMyIni.Xml桁数_時刻)
        strRowData(HtFldNum.担当) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_担当))
        i += CInt(gudtMyIni.Xml桁数_担当)
        strRowData(HtFldNum.仕入) = str1Line.Substring(i, CInt(gudtMyIni.Xml桁数_仕入先))

    End Sub
    '目的
    '　・仕入伝票１枚ごとに仕入ヘッダレコードを作成する。
    '　・棚卸、移動は最大行数に達したら１件追加する。
    '　・登録する前に伝票番号の変わり目を判定して、次へ移る時に
    '　　前のレコードを登録する。
    Private Sub subCheckDbInsert(ByVal strRowData() As String)

        ' Runs before the current row is written, so every insert here closes slips made only of
        ' earlier rows.
        Dim blnRet As Boolean
        Dim str区分 As String

        str区分 = strRowData(HtFldNum.区分)

        ' A change of any key field closes all pending slips at once.
        If fncCheckChange(strRowData) = True Then
            subCheckInsert()
        End If

        If mint仕入Count > 0 Then
            If str区分 = "21" Or str区分 = "22" Then
                ' For 仕入 rows, a different 汎用 slip number from the previous 仕入 row closes the
                ' pending 仕入 slip.
                If CInt(strRowData(HtFldNum.汎用)) <> mint前回仕入伝票 Then
                    '仕入伝票 未insertを登録
                    If gintIniMATE = 1 Then
                        blnRet = fnc仕入_1伝票_Insert()
                    Else
                        blnRet = fnc仕入Mate2_1伝票_Insert()
                    End If
                    mint仕入Count = 0
                End If
            End If
        End If

        If mint返品Count > 0 Then
            If str区分 = "50" Then
                If CInt(strRowData(HtFldNum.汎用)) <> mint前回返品伝票 Then
                    '返品伝票 未insertを登録
                    If gintIniMATE = 1 Then
                        blnRet = fnc返品_1伝票_Insert()
                    Else
                        blnRet = fnc返品Mate2_1伝票_Insert()
                    End If
                    mint返品Count = 0
                End If
            End If
        End If

        ' A full slip is inserted before the new row is added; for example, with a maximum of 3,
        ' the fourth 棚卸 row starts a new slip.
        If gintMax棚卸行 <= mint棚卸行番号 Then
            blnRet = fnc棚卸_1伝票_Insert()
            mint棚卸行番号 = 0
        End If

        If gintMax移動行 <= mint移動出行番号 Then
            blnRet = fnc移動_1伝票_Insert()
            mint移動出行番号 = 0
        End If
    End Sub

    'DBへのINSERT処理
    Private Function fncSet_WriteData(ByVal strRowData() As String) As Integer

        ' Checks one row and writes it by class, returning a negative code on rejection and
        ' otherwise the value returned by the class routine; the caller turns the sign into the E,
        ' B or C flag. Each rejection is appended to the error file and counted in mint内容不正件数.
        Dim blnRet As Boolean

        Dim intRet As Integer = 0   'Retをｾｯﾄするかどうか(0:ret | -1:ret=-1 | -2:ret=-2)
        Dim intJAN_Flag As Integer

        Dim intErrField As Integer

        Dim strBikou As String = ""
        Dim strNMzaiko As String = ""
        Dim strWork As String = ""

        intJAN_Flag = 0
        intErrField = 0

        strBikou = ""

        '数値ﾁｪｯｸ
        strBikou = fncCheckNumeric(strRowData)
        ' A row with a non-numeric field is rejected before any lookup that would convert its
        ' fields.
        If strBikou <> "" Then
            subAppendErrFile(strRowData, strBikou, " ", " ")
            mint内容不正件数 += 1
            Return -2
        End If

        strWork = strRowData(HtFldNum.区分)

        intJAN_Flag = 0
        intErrField = 0

        '企業判定---------------------------------------------------
        'Begin----------------------------------------------------------------------
        '店舗存在ﾁｪｯｸ
        Dim intTen向先 As Integer
        ' For 移動 rows (40/41), the issuing shop is the first four characters of 汎用, and for all
        ' other classes it is the 店番 field.
        If strWork = "40" Or strWork = "41" Then
            intTen向先 = CInt(strRowData(HtFldNum.汎用).Substring(0, 4))
        Else
            intTen向先 = CInt(strRowData(HtFldNum.店番))
        End If
        strNMzaiko = fncGetNM_MyTable(gdtbTENPO, intTen向先)
        ' The lookup returns the text 未登録 for an unknown shop.
        If strNMzaiko = "未登録" Then
            If strWork = "40" Or strWork = "41" Then
                strBikou += "　／出庫店舗 未登録 " & strRowData(HtFldNum.汎用).Substring(0, 4)
            Else
                strBikou += "　／店舗未登録" & strRowData(HtFldNum.店番)
            End If
            subAppendErrFile(strRowData, strBikou, " ", " ")
            '集信へはWriteする。但し、商品が無かった時。
            mint内容不正件数 += 1

            ' For classes 10, 11 and 20, an unknown shop is logged and counted but the row goes on
            ' with intErrField = 2. Every other class is rejected here.
            If strWork = "20" Or strWork = "10" Or strWork = "11" Then
                '棚卸の商品登録チェックをしない　Checkも行わない @@@1.0.4.0
                intErrField = 2
            Else
                Return -2
            End If
        End If

        ' In Mate2 mode, 仕入 rows are matched against order data through gobjHACY instead of the
        ' product master.
        If gintIniMATE = 2 AndAlso (strWork = "21" Or strWork = "22") Then
            'KAISYAのセット
            gobjHACY.mintKaisya = gintIni会社

            gobjHACY.mudtKey.intTENPO = intTen向先
            gobjHACY.mudtKey.intKUBN = 1
            ' A non-numeric supplier field becomes 0 instead of raising an error.
            gobjHACY.mudtKey.intSIIRE = If(IsNumeric(strRowData(HtFldNum.仕入)), CInt(strRowData(HtFldNum.仕入)), 0)
            blnRet = gobjHACY.FncFindJAN(CLng(strRowData(HtFldNum.商品)))
            If blnRet = False Or gobjHACY.mintM_Raed_Max = 0 Then
                strBikou += "　／発注未登録 又は 仕入完了"
                subAppendErrFile(strRowData, strBikou, strNMzaiko, " ")
                mint内容不正件数 += 1
                Return -2
            End If
        Else
            ' The lookup array is rebuilt with one entry keyed by company, shop and product code;
            ' later steps read the product from mudtSYOHN(0).
            With gobjSYOHN
                '企業ｺｰﾄﾞの代わりに KAISYAを配列に入れる。
                ReDim .mudtSYOHN(0)
                With .mudtSYOHN(0)
                    .mintKAISYA = gintIni会社
                    .mintTENPO = intTen向先
                    .mlngCD = CLng(strRowData(HtFldNum.商品))
                End With
                blnRet = gobjSYOHN.fnc商品_get()
                If blnRet = False Then   '商品読込
                    If strWork = "10" Or strWork = "11" Then
                        '棚卸行
                        '店舗に合った商品がない場合は、商品M(TENPO=0)を検索する。
                        gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
                        blnRet = gobjSYOHN.fnc商品_get()
                        ' intJAN_Flag = 2 records that the product came from the TENPO 0 record and is
                        ' passed on to fncAdd棚卸明細.
                        If blnRet Then
                            '商品見つける 2
                            intJAN_Flag = 2
                        Else
                            '商品見つけれ無い 1
                            If intErrField = 0 Then
                                ' The guard stops a row that was already counted for an unknown
                                ' shop from being counted a second time.
                                strBikou += "　／商品未登録"
                                subAppendErrFile(strRowData, "　／商品未登録", strNMzaiko, " ")
                                mint内容不正件数 += 1
                            End If
                            intErrField = 1
                        End If
                    Else
                        strBikou += "　／商品未登録"
                        subAppendErrFile(strRowData, "　／商品未登録", strNMzaiko, " ")
                        mint内容不正件数 += 1
                        ' For class 20, a missing product is recorded and the row still goes on
                        ' with intErrField = 1, while other classes are rejected.
                        If strRowData(HtFldNum.区分) = "20" Then
                            intErrField = 1
                        Else
                            Return -2
                        End If
                    End If
                End If
            End With
        End If

        ' At this point the row has passed the shop and product checks, or has been let through
        ' with intErrField set; this block picks the writer by class code.
        Select Case strWork
            Case "10", "11"
                ' A -1 return is counted as an invalid row and returned as-is, which gives the row
                ' an E flag; otherwise the 棚卸 line number advances.
                intRet = fncAdd棚卸明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint棚卸行番号, intJAN_Flag, intErrField)
                If intRet = -1 Then
                    'ｲﾝｻｰﾄする明細行が無い　バラ商品無し
                    subAppendErrFile(strRowData, "　／バラ商品未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                Else
                    mint棚卸行番号 += 1
                End If

            Case "20"

                ' In Mate2 mode, class 20 rows are rejected here.
                If gintIniMATE = 2 Then
                    '発注ﾃﾞｰﾀは発注にてSHRRCVする
                    subAppendErrFile(strRowData, "　／発注データ", strNMzaiko, " ")
                    mint内容不正件数 += 1
                    Return -2
                Else
                    '発注
                    intRet = fnc発注処理(strRowData, gobjSYOHN.mudtSYOHN(0), strBikou)
                    If strBikou <> "" Then
                        'ｲﾝｻｰﾄする明細行が無い　バラ商品無し
                        subAppendErrFile(strRowData, strBikou, strNMzaiko, gobjSYOHN.mudtSYOHN(0).mstrNM)
                        mint内容不正件数 += 1
                    End If
                End If
            Case "21", "22"
                ' The slip number is stored before the detail is added, so the next row's change
                ' check compares against this row.
                mint前回仕入伝票 = CInt(strRowData(HtFldNum.汎用))
                '仕入
                If gintIniMATE = 1 Then
                    intRet = fncAdd仕入明細(strRowData, gobjSYOHN.mudtSYOHN(0))
                Else
                    intRet = fncAdd仕入明細Mate2(strRowData, gobjHACY)
                End If

                ' The codes -1, -2 and -3 mean an unknown loose product, an unknown supplier and
                ' an unknown department; only a zero or positive result counts as a pending 仕入
                ' line.
                If intRet >= 0 Then
                    mint仕入Count += 1
                ElseIf intRet = -1 Then
                    '商品ｺｰﾄﾞ
                    subAppendErrFile(strRowData, "　／バラ商品未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                ElseIf intRet = -2 Then
                    '仕入先ｺｰﾄﾞ
                    subAppendErrFile(strRowData, "　／仕入先未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                ElseIf intRet = -3 Then
                    '部門
                    subAppendErrFile(strRowData, "　／部門未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                End If
            Case "50"
                ' 返品 rows use the same pattern as 仕入, with their own slip number and counter.
                mint前回返品伝票 = CInt(strRowData(HtFldNum.汎用))
                '返品
                If gintIniMATE = 1 Then
                    intRet = fncAdd返品明細(strRowData, gobjSYOHN.mudtSYOHN(0))
                Else
                    intRet = fncAdd返品明細Mate2(strRowData, gobjSYOHN.mudtSYOHN(0))
                End If

                If intRet >= 0 Then
                    mint返品Count += 1
                ElseIf intRet = -1 Then
                    '商品ｺｰﾄﾞ
                    subAppendErrFile(strRowData, "　／バラ商品未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                ElseIf intRet = -2 Then
                    '仕入先ｺｰﾄﾞ
                    subAppendErrFile(strRowData, "　／仕入先未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                ElseIf intRet = -3 Then
                    '部門
                    subAppendErrFile(strRowData, "　／部門未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                End If
            Case "40", "41"
                '移動出                                 ------------------------------------
                strNMzaiko = fncGetNM_MyTable(gdtbTENPO, CInt(strRowData(HtFldNum.汎用).Substring(4, 4)))
                If strNMzaiko = "未登録" Then
                    strBikou += "　／入庫店舗 未登録 " & strRowData(HtFldNum.汎用).Substring(4, 4)
                    subAppendErrFile(strRowData, "　／入庫店舗 未登録 " & strRowData(HtFldNum.汎用).Substring(4, 4), " ", " ")
                    mint内容不正件数 += 1
                    Return -2
                ElseIf strRowData(HtFldNum.汎用).Substring(0, 4) = strRowData(HtFldNum.汎用).Substring(4, 4) Then
                    ' A transfer from a shop to itself is rejected.
                    subAppendErrFile(strRowData, "　／移動店舗番号 同一", strNMzaiko, " ")
                    mint内容不正件数 += 1
                    Return -2
                End If
                mint移動出行番号 += 1
                intRet = fncAdd移動明細(strRowData, gobjSYOHN.mudtSYOHN(0), mint移動出行番号)
                If intRet = -1 Then
                    'ｲﾝｻｰﾄする明細行が無い　バラ商品無し
                    subAppendErrFile(strRowData, "　／バラ商品未登録", strNMzaiko, " ")
                    mint内容不正件数 += 1
                End If
            Case "30"
                '売価変更
                If gintIniMATE = 2 Then
                    subAppendErrFile(strRowData, "　／売価変更データ", strNMzaiko, " ")
                    mint内容不正件数 += 1
                    Return -2
                Else
                    ' 売変 rows are only appended to the 売変 file here; intRet stays 0, so the row
                    ' gets the C flag.
                    subAppend売変File(strRowData)
                End If
            Case Else
                '不正区分
                subAppendErrFile(strRowData, "　／不正区分 = " & strWork, strNMzaiko, " ")
                mint内容不正件数 += 1
                Return -2
        End Select
        'End-----------------------------------------------------------------------
        Return intRet

    End Function

    ''' <summary>
    ''' Rewrites record lngRecNum as its flag plus the rebuilt line; returns 0 on success and -1
    ''' after logging any I/O error.
    ''' </summary>
    Private Function fncReWriteFlg_B_E(ByVal lngRecNum As Long, ByVal str1Line As String, ByVal intRet As Integer) As Integer

        Try
            Seek(gintFileNum, lngRecNum)

            ' A successful class 20 or 30 row gets C, which fncToDBfromHT skips later; other
            ' successful rows get B, and failed rows get E.
            If 0 <= intRet Then
                If str1Line.Substring(0, 2) = "20" OrElse str1Line.Substring(0, 2) = "30" Then
                    FilePut(gintFileNum, "C" & str1Line, lngRecNum, True)
                Else
                    FilePut(gintFileNum, "B" & str1Line, lngRecNum, True)
                End If
            Else
                FilePut(gintFileNum, "E" & str1Line, lngRecNum, True)
            End If

            Return 0
        Catch ex As Exception
            subPutLog("行の読取後のﾌﾗｸﾞ更新ｴﾗｰ : " & ex.Message)
            Return -1
        End Try

    End Function

    'ｴﾗｰﾃﾞｰﾀの追加
    '　１行ごと追加する
    Private Sub subAppendErrFile(ByVal strRowData() As String, ByVal strErrMsg As String, ByVal str店舗名称 As String, ByVal str商品名称 As String)

        ' Appends one CSV line to the HT error file: the ten row fields, then the message, the
        ' shop name and the product name.
        Dim ii As Integer
        Dim strErrFile As String = ""
        Dim strLine As String = ""

        strErrFile = gstrAPL_PATH & C_DIR_HANDY & "\" & C_FILE_HT_ERR

        ' Indexes 0 to 9 must be the same ten slots that subToArrayHtFormat fills.
        For ii = 0 To 9
            strLine += strRowData(ii) & ","
        Next
        strLine += strErrMsg & "," & str店舗名称 & "," & str商品名称 & vbNewLine

        ' Appending in the system default encoding creates the file on first use.
        My.Computer.FileSystem.WriteAllText(strErrFile, strLine, True, System.Text.Encoding.Default)

    End Sub

    'HtALl.datから売変データ抽出
    Private Sub subAppend売変File(ByVal strRowData() As String)

        Dim strErrFile As String = ""
        Dim strLine As String = ""

        ' The 売変 file receives the rebuilt row line, one per line, in the system default encoding.
        strErrFile = gstrAPL_PATH & C_DIR_HANDY & "\" & C_FILE_BAIHEN
        strLine = fncMake1Line(strRowData)
        My.Computer.FileSystem.WriteAllText(strErrFile, strLine & vbNewLine, True, System.Text.Encoding.Default)

    End Sub

    'ﾊﾝﾃﾞｨｰ｢精算機毎の処理
    '　・精算機毎に繰り返し
    '　・Handyの変更は下記に影響するため要注意
    Private Sub subSyori_Handy(ByVal blnBeforeQuit As Boolean)

        ' Gathers the Handy subfolders whose names contain two dots, then handles one of them per
        ' call in turn; with blnBeforeQuit it only cleans each folder's backups and processes
        ' nothing.
        Dim ary(C_MAX_HHT) As String
        Dim intCnt As Integer
        Dim roColDir As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim diInf As System.IO.DirectoryInfo

        Dim strDir As String = gstrAPL_PATH & C_DIR_HANDY

        intCnt = -1

        roColDir = My.Computer.FileSystem.GetDirectories(strDir)
        For Each eDir As String In roColDir
            diInf = My.Computer.FileSystem.GetDirectoryInfo(eDir)
            ' CheckIPdir returns a positive index only when the name has at least two dots.
            If CheckIPdir(diInf.Name) > 0 Then
                intCnt += 1
                ary(intCnt) = eDir
                If blnBeforeQuit Then
                    '終了直前のとき
                    '古いﾌｧｲﾙを消去する
                    subDeleteOldFile(eDir & C_DIR_BACK & "\")
                End If
            End If
        Next

        ' Returns when no IP folder exists, and always in quit mode, after the cleanup above.
        If intCnt = -1 Or blnBeforeQuit Then
            '対象なし
            Exit Sub
        End If

        ' Wraps the round-robin index; for example, with three folders (intCnt = 2), calls handle
        ' 0, 1 and 2, then mintN = 3 is reset to 0.
        If intCnt < mintN Then
            mintN = 0
        End If


        'ip01.ip02---UriSend.dat、 *Uri.dat、*HT.dat
        Syori_RcvFile(ary(mintN), "*UriSend.dat")
        Syori_RcvFile(ary(mintN), "*Uri.dat")
        Syori_RcvFile(ary(mintN), "*HT.dat")

        ' Advancing after the three file types means each folder is visited once per full cycle,
        ' in the order UriSend, Uri and then HT.
        mintN += 1

    End Sub

    'IPアドレス形式でないﾌｫﾙﾀﾞ名の時は0以下の値が返る。
    Private Function CheckIPdir(ByVal strDir As String) As Integer

        ' Returns the index of the second dot, or -1; for example, "a.b.c" gives 3, while "a.b"
        ' and "abc" both give -1.
        Dim iPointPosi As Integer

        iPointPosi = strDir.IndexOf("."c)
        If iPointPosi <> -1 Then
            iPointPosi = strDir.IndexOf("."c, iPointPosi + 1)
        End If

        Return iPointPosi

    End Function

    Private Sub Syori_RcvFile(ByVal strDir As String, ByVal strFileType As String)

        Dim roColFile As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim aryDirs() As String

        ' The split is on the whole path, so the last piece is whatever follows the last dot in
        ' the folder name.
        aryDirs = strDir.Split("."c)

        roColFile = My.Computer.FileSystem.GetFiles(strDir, FileIO.SearchOption.SearchTopLevelOnly, strFileType)

        Me.lblCircle.ForeColor = Color.Red
        Me.lblAccess1.Text = "ＩＰ"
        ' Shows that last dot-separated piece of the folder name while its files are handled.
        Me.lblTenpo.Text = aryDirs(aryDirs.Length - 1)
        Me.lblCircle.Refresh()

        ' Only the first matching file is processed on each call, so further files wait for later
        ' cycles.
        If roColFile.Count > 0 Then
            Select Case strFileType.ToUpper
                Case "*URISEND.DAT", "*URI.DAT"
                    '売上ﾃﾞｰﾀの場合　売上専用のHT.xml,fncReadHandyIniの桁数で処理
                    Call Syori_UriageHT(roColFile(0))

                Case "*HT.DAT"
                    '棚卸、発注、仕入、返品、移動の場合
                    Call Syori_HTdat(roColFile(0))

                Case Else

            End Select

        End If

    End Sub

    'POS受信ﾃﾞｰﾀの処理
    '　・レジ毎に繰り返し
    '　・集信の変更は下記に影響するため要注意
    Private Sub subSyori_Pos()

        ' Reads the register rows for the configured company and processes the receive folder of
        ' each open register whose terminal type is MATE.
        Dim strSQL As String

        '店母体
        strSQL = ""
        strSQL += " SELECT "
        ' NVL is Oracle's null replacement, so OPEN_SW, TANMATU and JYUSIN_DIR always have values
        ' and the CInt and ToString calls below do not meet nulls.
        strSQL += "  NVL(NM         ,' ' ) "
        strSQL += " ,NVL(OPEN_SW    ,0   ) OPEN_SW "
        strSQL += " ,NVL(PC_IP      ,' ' ) "
        strSQL += " ,NVL(TANMATU    ,' ' ) TANMATU "
        strSQL += " ,NVL(JYUSIN_DIR ,' ' ) JYUSIN_DIR "
        strSQL += " ,NVL(RECVDATE   ,0   ) "
        strSQL += " ,NVL(RECVTIME   ,0   ) "
        strSQL += " ,NVL(RECV       ,0   ) "
        strSQL += " ,NVL(RECV_CNT   ,0   ) "
        strSQL += " ,NVL(EODDATE    ,0   ) "
        strSQL += " ,NVL(EODTIME    ,0   ) "
        strSQL += " ,NVL(EOD        ,0   ) "
        strSQL += " ,NVL(EOD_CNT    ,0   ) "
        strSQL += " ,NVL(SEND_SW    ,0   ) "
        strSQL += " ,NVL(SOSIN_DIR  ,' ' ) "
        strSQL += " ,NVL(SENDDATE   ,0   ) "
        strSQL += " ,NVL(SENDTIME   ,0   ) "
        strSQL += " ,NVL(SEND       ,0   ) "
        strSQL += " ,NVL(SEND_CNT   ,0   ) "
        strSQL += " FROM REGMF "
        strSQL += " WHERE "
        strSQL += "       KAISYA  = " & gintIni会社.ToString

        With gobjRegMF
            If .fncSQL_DataTable_EXEC(strSQL) Then
                For Each dr As DataRow In .mDBTable.Rows
                    ' OPEN_SW = 0 is required, and TANMATU must equal MATE after trimming and
                    ' upper-casing.
                    If CInt(dr("OPEN_SW")) = 0 Then
                        If dr("TANMATU").ToString.Trim.ToUpper = "MATE" Then
                            subSyori_RegData(dr("JYUSIN_DIR").ToString)
                        End If
                    End If
                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' Handles at most one sales CSV per call: the first matching file is renamed and then passed
    ''' to fncToDB.
    ''' </summary>
    Private Sub subSyori_RegData(ByVal strRecvDir As String)
        Dim strNowFile As String
        Dim strReName As String

        '無限ﾙｰﾌﾟ対策
        If My.Computer.FileSystem.DirectoryExists(strRecvDir) = False Then
            Exit Sub
        End If

        For Each eFile As String In My.Computer.FileSystem.GetFiles(strRecvDir, FileIO.SearchOption.SearchTopLevelOnly, C_FILE_REG & "*")
            ' The match on -URIAGE.CSV ignores case, and the file must also start with the
            ' C_FILE_REG prefix.
            If eFile.ToUpper.IndexOf("-URIAGE.CSV") > 0 Then
                strNowFile = eFile
                ' After the rename the name no longer contains -URIAGE, so later scans do not pick
                ' the same file up again.
                strReName = IO.Path.GetFileName(strNowFile).Replace("-URIAGE", "-RENAME")
                If fncReName(strNowFile, strReName) = False Then
                    'ﾘﾈｰﾑ失敗、ループ脱出
                    Exit For
                End If
                ' fncToDB receives the renamed path in the same receive folder.
                fncToDB(strRecvDir & "\" & strReName)
                Exit Sub
            End If
        Next

    End Sub

End Class
