'============================================================================
'	Class		: modMT0103
'	Content		: モジュール
'				: 
'	Histroy		: 
'============================================================================
''' <summary>
''' Holds the program's shared state: one instance of each data class, the settings read at startup
''' and the values taken from the system master. All of it is global, so every form sees and changes
''' the same objects.
''' </summary>
Module modMT0103

    '********************************************************
    ' プログラム名　　:
    ' プログラムID　　:
    '********************************************************
    'グローバル定数の定義
    Public gstrName As String = "WELVOLOR_MATE"            'アプリケーション名
    Public gstrVER As String = "Ver 1.00"                       '最終更新バージョン
    Public gstrPGMID As String = "MT0103"
    '運用管理

    Public gobjCommDB As New clsCommDB.mclsCommDB          '汎用ＤＢクラス
    ' 変換データ
    Public gobjHACF As New clsHACF.mclsHACF                 '変換マスタクラス 

    ''' <summary>
    ''' Each data and master object declared here exists from startup but has no connection until
    ''' fncInitDB copies gobjCommDB's connection and the gobjCommDB reference into it. An object
    ''' added to this list needs the same two assignments there.
    ''' </summary>
    Public gobjTNATZ As New clsTNAT.ClsTNAT                            '日中内訳データクラス / 内ヘッダー
    Public gobjIDOTZ As New clsIDOT.ClsIDOT                 '移動データクラス / 内ヘッダー
    Public gobjSITZ As New clsSITZ.ClsSITZ                  '新仕入データクラス / 内ヘッダー
    Public gobjURTZ As New clsURTZ.ClsURTZ                  '売上データクラス / 内ヘッダー
    Public gobjHACY As New clsHACY.ClsHACY                  '発注データクラス / 内ヘッダー


    Public gobjTENPO As New clsTENPO.mclsTENPO            '店舗
    Public gobjRegMF As New clsREGMF.mclsREGMF            'レジステーション
    Public gobjBumon As New clsBUMON.mclsBUMON            '部門マスタ
    Public gobjSYOHN As New clsSYOHN.mclsSYOHN            '商品マスタ
    Public gobjSIIRE As New clsSIIRE.mclsSIIRE            '仕入先
    Public gobjSETMF As New clsSETMF.mclsSETMF            'セット
    Public gobjSYOHN_H As New clsSYOHN_H.mclsSYOHN_H      '商品ヘッダ
    Public gobjTaxmf As New clsTAXMF.mclsTAXMF            '税率マスタクラス
    Public gobjSystem As New clsSYSTM.mclsSYSTM           'システムマスタクラス
    Public gobjHinban As New clsHINBAN.mclsHINBAN         '品番マスタクラス

    ''' <summary>
    ''' gobjSName is the object through which subMF_Index_Get_その他名 fills its name tables.
    ''' </summary>
    Public gobjSName As New clsSNAME.mclsSNAME           '試供

    Public gobjKmf As New clsKMF.mclsKMF                 'KMF再発行マスタ

    ' 税率クラス
    Public gobj共通TAX As New cls共通.mclsTAX
    ' ユーティリティクラス
    Public gobj共通JAN As New cls共通.mClsＪＡＮ管理

    '汎用リージョン

    '運用管理リージョン

    'ユーザーリージョン
    Public gstrIniプリンター As String = "" 'レシート発行時のプリンタ名称

    '変換マスタコード
    Public Enum Field_G As Integer
        ''' <summary>
        ''' Members take consecutive values from 0, so D_KUBN is 0, DATA1 is 14, DATA13 is 26 and
        ''' FLG_END is 27, giving 28 positions.
        ''' </summary>
        D_KUBN = 0
        S_DATE
        TENPO
        REGNO
        KUBN
        KYAKU
        CCD
        DDATE
        DENP
        GYO
        TANTO
        KYKSO
        UTIME
        DKUBN
        DATA1
        DATA2
        DATA3
        DATA4
        DATA5
        DATA6
        DATA7
        DATA8
        DATA9
        DATA10
        DATA11
        DATA12
        DATA13
        FLG_END
    End Enum

    ''' <summary>
    ''' These values also run from 0, but Field_M has no CCD, so shared names sit at other
    ''' positions: DDATE is 7 in Field_G and 6 here, and KYKSO is 11 there and 31 here. UTIME ends
    ''' the list at 32, giving 33 positions.
    ''' </summary>
    Public Enum Field_M As Integer
        D_KUBN = 0
        S_DATE
        TENPO
        REGNO
        KUBN
        KYAKU
        DDATE
        DENP
        GYO
        TANTO
        BUMON
        KYKSU
        JAN
        MIX
        TOKUBAI
        TAXKUBN
        KOSU
        DKIN
        DKINS
        UKIN
        UKINS
        URKIN
        URKINS
        URKEI
        URKEIS
        NKUBN
        NEBK
        NEBKS
        SKEIANBN
        MIXANBN
        TAXANBN
        KYKSO
        UTIME
    End Enum

    'ＨＴデータのフィールドポジション
    Public Enum HtFldNum
        区分 = 0
        店番 = 1
        号機 = 2
        汎用 = 3
        商品 = 4
        数量 = 5
        日付 = 6
        時刻 = 7
        担当 = 8
        仕入 = 9
    End Enum
    Public Const C_KUBN_URIAGE As String = "01"             ' レジ区分
    'TRデータ 区分
    Public Const C_URIAGE_MEISAI As String = "60"
    Public Const C_URIAGE_GOUKEI As String = "61"
    Public Const C_GOUKEI_END As String = "0"

    'バーコード定義
    Public Const C_MAX_HHT As Integer = 64          'ＨＨＴインスト可能台数
    Public Const C_URI_KETA As Integer = 113        '売上明細１行の桁数
    '共通定数
    Public Const C_FILE_REG As String = "SEND-TEN" ' 受信対象ファイル名
    ''' <summary>
    ''' The directory constants begin with a backslash and are appended straight onto a folder path,
    ''' as subPutLog does with StartupPath, so no separator goes in between.
    ''' </summary>
    Public Const C_DIR_HANDY As String = "\Handy"
    Public Const C_DIR_BACK As String = "\Data_Bak"
    Public Const C_FILE_HTALL As String = "HtALL.dat"
    Public Const C_FILE_HT_ERR As String = "HtErr.dat"
    Public Const C_FILE_HT_TEMP As String = "HtTemp.dat"
    Public Const C_FILE_BAIHEN As String = "HtBaihen.dat"
    ''' <summary>
    ''' C_FILE_LOG names the file that subPutLog appends to inside the C_DIR_HANDY folder.
    ''' </summary>
    Public Const C_FILE_LOG As String = "Handy.Log"

    'ＩＮＩ値


    Public gintIni会社 As Integer
    ''' <summary>
    ''' These and all the other Ini values keep their type defaults (0, Nothing, False) until
    ''' fncStartMain copies them from gobjCommDB's settings, so code that runs earlier sees only the
    ''' defaults.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    '汎用リージョン__________________________________________________________
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String                   'LOGのＰＡＴＨ
    Public gstrIniLOG As String                   'LOG可否 C_FILE_LOG
    '運用管理リージョン__________________________________________________________
    Public gintIni端末Level As Integer                '端末種別
    Public gintIni担当Level As Integer                '担当
    Public gintIniメンテMode As Integer               'メンテモード
    Public gblnIni実行chk As Boolean                   '実行チェック
    Public gintIniSuperPassWord As Integer            '伝票変更時のＰＡＳＳＷ
    Public gintIniPrintNo As Integer                  'プリント件数
    '環境設定。その他_________________________________________________________
    Public gintIni検索 As Integer                       '商品検索時の使用
    Public gintIni処理店舗 As Integer                   '処理を行う店舗コード
    Public gintIni週開始曜日 As Integer                 '計上日チェック時の週始めとした場合の開始曜日（サン・マンデー）
    Public gintIni合計検証 As Integer                   '合計検証機能を使うかどうか

    Public gintIni複数実行 As Integer
    Public gintIni履歴実行 As Integer
    Public gintIniMATE As Integer                       'MATE,HT用のデータを作成する。0:仕分区不使用  1:仕分区使用

    Public gintIni発仕分配 As Integer                   '伝票発行時の仕分区分

                                                        ' 0: 1%で配賦1: 0で配賦

    Public gintIni伝票変更Pass As Integer               '0:利用しない。 1: 利用する。
    Public gintIni伝票削除Pass As Integer               '0:利用しない。 1: 利用する。
    Public gintIni下代表示 As Integer               ' 0:表示しない。 1: 表示する。


    'ユーザー定数/変数
    Public gstrAPL_PATH As String
    '開始日
    Public gintSTART_Date As Integer
    '開始時刻
    Public gintSTART_Time As Integer

    '端数処理
    Public gint端数処理 As Integer 'システムマスター取得

    'システム日付
    Public gintPC処理日 As Integer
    '項目設定桁数
    Public gintDataKeta As Integer
    '量販店休みを除いた実日付と現在時刻を数値にしたもの
    Public glngQuitDateTime As Long

    ''' <summary>
    ''' 100 is the default row limit. fncInitDB replaces each of these three only when the system
    ''' master holds a value above 0 for it.
    ''' </summary>
    Public gintMax仕入行 As Integer = 100
    Public gintMax移動行 As Integer = 100
    Public gintMax棚卸行 As Integer = 100

    '********************************************************************************
    '　機能：起動処理
    '　戻値：True-成功、False-失敗
    '　備考：
    '********************************************************************************
    Public Function fncStartMain() As Boolean
        '変数宣言
        Dim strErrMsg As String = ""

        ' The startup folder is stored both globally and on gobjCommDB before pfc共通開始 runs, so the
        ' path is already set for that call.
        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' On failure no setting is copied and the method returns False after the message, leaving
        ' every Ini global at its default.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            strErrMsg = "プログラム開始できませんでした。強制終了いたします。"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            ' Each numeric or Boolean setting goes through CInt, CLng or CBool. A value that
            ' cannot be converted, including a blank one, throws an InvalidCastException that is
            ' not caught here, so the method raises instead of returning False.
            gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
            gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
            gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
            gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
            gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
            glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
            gintIni複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
            gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル

            gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
            gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
            gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
            gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
            gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
            gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
            gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
            gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH


            gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
            gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

            gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
            gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
            gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
            gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
            gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)

            gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)

            gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
            gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
            gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
            ' The printer name kept here is the fallback that fncCheckPrinter returns when the
            ' requested printer is not installed but this one is.
            gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター

            gintIni合計検証 = CInt(gobjCommDB.Xml初期設定.Xml合計検証)

            gintIni複数実行 = CInt(gobjCommDB.Xml初期設定.Xml複数実行)
            gintIni履歴実行 = CInt(gobjCommDB.Xml初期設定.Xml履歴実行)
            gintIniMATE = CInt(gobjCommDB.Xml初期設定.XmlMATE)

            gintIni発仕分配 = CInt(gobjCommDB.Xml初期設定.Xml発仕分配)

            gintIni伝票変更Pass = CInt(gobjCommDB.Xml初期設定.Xml伝票変更Pass)
            gintIni伝票削除Pass = CInt(gobjCommDB.Xml初期設定.Xml伝票削除Pass)

            gintIni下代表示 = CInt(gobjCommDB.Xml初期設定.Xml下代表示)

            Return True
        End If
    End Function

    ''' <summary>
    ''' Wires every data object to the database and reads the system master. It returns an empty
    ''' string on success and the message text on failure. It must follow fncStartMain, because the
    ''' system-master lookup uses gintIni会社.
    ''' </summary>
    Public Function fncInitDB() As String
        '各ＤＢクラスのコネクションを汎用ＤＢクラスから取得する
        If gobjCommDB.pfcDBOpen = False Then
            ' If the connection cannot be opened, no object is wired and the start date, start
            ' time and system-master values stay unset.
            Return "データベースに接続できませんでした。強制終了いたします。"
        End If
        ' The connection is handed out only after pfcDBOpen has succeeded, so each object receives
        ' an opened connection from the single gobjCommDB.
        gobjHACF.mcnnMate = gobjCommDB.mcnnMate
        gobjTNATZ.mcnnMate = gobjCommDB.mcnnMate
        gobjIDOTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = gobjCommDB.mcnnMate
        gobjURTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjHACY.mcnnMate = gobjCommDB.mcnnMate

        gobjRegMF.mcnnMate = gobjCommDB.mcnnMate
        gobjTENPO.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjSYOHN.mcnnMate = gobjCommDB.mcnnMate
        gobjSIIRE.mcnnMate = gobjCommDB.mcnnMate
        gobjSETMF.mcnnMate = gobjCommDB.mcnnMate
        gobjSYOHN_H.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxmf.mcnnMate = gobjCommDB.mcnnMate
        gobjSystem.mcnnMate = gobjCommDB.mcnnMate
        gobjHinban.mcnnMate = gobjCommDB.mcnnMate
        gobjSName.mcnnMate = gobjCommDB.mcnnMate
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate

        '各ＤＢクラスに汎用ＤＢクラスを再セットする
        gobjHACF.mobjcommDB = gobjCommDB
        gobjTNATZ.mobjcommDB = gobjCommDB
        gobjIDOTZ.mobjcommDB = gobjCommDB
        gobjSITZ.mobjcommDB = gobjCommDB
        gobjURTZ.mobjcommDB = gobjCommDB
        gobjHACY.mobjcommDB = gobjCommDB

        gobjRegMF.mobjcommDB = gobjCommDB
        gobjTENPO.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjSYOHN.mobjcommDB = gobjCommDB
        gobjSIIRE.mobjcommDB = gobjCommDB
        gobjSETMF.mobjcommDB = gobjCommDB
        gobjSYOHN_H.mobjcommDB = gobjCommDB
        gobjTaxmf.mobjcommDB = gobjCommDB
        gobjSystem.mobjcommDB = gobjCommDB
        gobjHinban.mobjcommDB = gobjCommDB
        gobjSName.mobjcommDB = gobjCommDB
        gobjKmf.mobjcommDB = gobjCommDB

        ' pfcGetSysdate is called first so that mintSYSDATE and mintSYSDATE_Time hold a current
        ' reading. The start date and time are captured once here and nothing in this module
        ' refreshes them.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE

        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        'システムマスター
        With gobjSystem
            ' The record array is cleared and only the company code is placed in element 0 before
            ' fncシステム_get runs. The results are then read back from that same element.
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get = True Then
                gint端数処理 = .mudtSYSTM(0).mintHASU

                ' A line count of zero or below from the master leaves the default of 100 in
                ' place.
                If 0 < .mudtSYSTM(0).mintSIDENGYO Then
                    gintMax仕入行 = .mudtSYSTM(0).mintSIDENGYO
                End If
                If 0 < .mudtSYSTM(0).mintIDDENGYO Then
                    gintMax移動行 = .mudtSYSTM(0).mintIDDENGYO
                End If
                If 0 < .mudtSYSTM(0).mintTADENGYO Then
                    gintMax棚卸行 = .mudtSYSTM(0).mintTADENGYO
                End If

                ' The cut-off mintS_TIME is compared with the current time in HHmm form. If now is
                ' earlier, the cut-off falls today; otherwise, including an equal time, it falls
                ' tomorrow. With a cut-off of 0500 at 0430, the value is today's yyyyMMdd × 10000
                ' + 500; at 0600 tomorrow's date is used instead. CLng is applied before
                ' multiplying, so the twelve-digit result stays inside Long.
                If CInt(Format(Now, "HHmm")) < .mudtSYSTM(0).mintS_TIME Then
                    glngQuitDateTime = CLng(Format(Today, "yyyyMMdd")) * 10000 + .mudtSYSTM(0).mintS_TIME
                Else
                    glngQuitDateTime = CLng(Format(Today.AddDays(1), "yyyyMMdd")) * 10000 + .mudtSYSTM(0).mintS_TIME
                End If
            Else
                ' A failed lookup returns the message without setting gint端数処理 or the row limits.
                Return "システムマスター情報の取得に失敗しました。強制終了します。"
            End If
        End With

        Return ""
    End Function

    '************************************************************
    'ログファイルに書き込む
    '　機能：ログファイルに書き込む
    '　引数：strFunction（Function名称）、strMessage（書き込む情報）
    '  戻値：無し
    '  備考：
    '************************************************************
    Public Sub Write_Log(ByVal strFunction As String, ByVal strMessage As String)
        Dim strFileName As String
        Dim strWriteMsg As String

        ' The file name has no directory part, so the log lands in the process's current working
        ' directory, which can differ from the startup folder that subPutLog uses. Each call
        ' appends one line: the timestamp, two spaces, the function name padded on the right to at
        ' least 10 characters (longer names are not cut), then the message with no separator.
        strFileName = My.Application.Info.AssemblyName & ".LOG"
        strWriteMsg = String.Format("{0:yyyy/MM/dd HH:mm:ss}  {1,-10}", Now, strFunction) _
            & strMessage & vbCrLf

        My.Computer.FileSystem.WriteAllText(strFileName, strWriteMsg, True, System.Text.Encoding.Default)

    End Sub

    Public Sub subPutLog(ByVal strSummary As String)
        Dim strFilePathDefault As String
        Dim strText As String

        ' This log lives at StartupPath\Handy\Handy.Log, separate from Write_Log's file, and each
        ' call appends one line.
        strFilePathDefault = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\" & C_FILE_LOG

        ' Now.ToString follows the current culture, so the timestamp format can vary by machine,
        ' unlike the fixed pattern in Write_Log.
        strText = Now.ToString & " : " & strSummary & vbCrLf

        My.Computer.FileSystem.WriteAllText(strFilePathDefault, strText, True, System.Text.Encoding.Default)
    End Sub

End Module
