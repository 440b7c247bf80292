' Builds one purchase slip in memory from split row fields and writes it with a single insert.
' fncAdd仕入明細 runs once per row. It resolves the supplier and tax class, adds a detail line to
' mlstM, expands set products into component lines in mlstBara, adds the line into the running
' totals in gobjSITZ.mudtT, and records the source record number. fnc仕入_1伝票_Insert then copies the
' lists into gobjSITZ, inserts with retries, flags the source records on success and clears the
' accumulated state. All rows of a slip must therefore be added before it is called.
Option Strict Off
Option Explicit On

Module mod仕入
	
	''' <summary>
	''' Slip key, rewritten by every added row, so the last row added before the insert supplies the
	''' key that is written.
	''' </summary>
	Private mudtKey As clsSITZ.ClsSITZ.Data_Key
	
	''' <summary>
	''' Detail lines of the current slip; its count plus one gives the next line number, and only
	''' subClear仕入 empties it.
	''' </summary>
	Private mlstM As New System.Collections.Generic.List(Of clsSITZ.ClsSITZ.Data_M)
	Private mlstBara As New System.Collections.Generic.List(Of clsSITZ.ClsSITZ.Data_M)
	Private mlstT As New System.Collections.Generic.List(Of clsSITZ.ClsSITZ.Data_T)
	''' <summary>
	''' Source record numbers of accepted rows, passed to fncReWriteFlg_C after a successful insert.
	''' </summary>
	Private mlstRecNum As New System.Collections.Generic.List(Of Long)
	
	''' <summary>
	''' Returns 0 or a non-negative component count on success, -2 when the supplier read fails, -3
	''' when the department read fails, or a negative count from fncAdd仕入バラ; only non-negative
	''' results put the line into the slip.
	''' </summary>
	Public Function fncAdd仕入明細(ByVal strRowData() As String, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
		Dim blnRet As Boolean
		Dim intRet As Integer
		Dim intSIRCD As Integer
		Dim intDENP1 As Integer
		Dim udt仕入M As clsSITZ.ClsSITZ.Data_M
		udt仕入M = New clsSITZ.ClsSITZ.Data_M
		
		
		'<仕入先コード>
		'データが存在しない場合は商品の設定コードをセット（実際はCBの仕入先）
		intSIRCD = 0
		
		'変数にコードをセット
		intDENP1 = 1
		
		intRet = 0
		
		' A non-numeric or blank supplier field leaves the code at 0, which then falls back to the
		' product's supplier.
		If IsNumeric(strRowData(HtFldNum.仕入)) Then
			intSIRCD = CType(strRowData(HtFldNum.仕入), Integer)
		End If
		
		If intSIRCD = 0 Then
			intSIRCD = udtSYOHN.mintSIIRE
		End If
		
		' Category 50 makes the slip kind 2; every other category gives 1.
		If strRowData(HtFldNum.区分) = "50" Then
			intDENP1 = 2
		End If
		
		'仕入先の「総額」より税区分をセット
		'仕入先M
		ReDim gobjSIIRE.mudtSIIRE(0)
		gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
		gobjSIIRE.mudtSIIRE(0).mintCD = intSIRCD
		
		'仕入先MをRead
		blnRet = gobjSIIRE.fnc仕入先_get
		
		If blnRet = False Then
			fncAdd仕入明細 = -2
			Exit Function
		End If
		
		' A supplier flagged 1 forces tax class 1; otherwise class 9 is replaced by the
		' department's class and any other class is kept. The resulting class picks the inclusive
		' fields below and the totals bucket.
		If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 Then
			'仕入先M.総額が０：内税（標準）、１：外税
			udtSYOHN.mintSIRTAX = 1 '内税 : 外税(10)
		Else
			'仕入先M.総額が２：内税（非課税）
			If udtSYOHN.mintSIRTAX = 9 Then
				'部門Mより。担保部門コードより（経費の場合）
				ReDim gobjBumon.mudtBUMON(0)
				gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
				gobjBumon.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
				
				'部門MをRead
				blnRet = gobjBumon.fnc部門_get
				
				If blnRet = False Then
					fncAdd仕入明細 = -3
					Exit Function
				End If
				
				udtSYOHN.mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
			End If
		End If
		
		
		'KEY
		mudtKey.intS_DATE = gintPC処理日
		mudtKey.intTENPO = CType(strRowData(HtFldNum.店番), Integer)
		mudtKey.intKUBN = intDENP1
		mudtKey.intSIIRE = intSIRCD
		' A six-digit yymmdd field gains the prefix 20 and becomes an eight-digit yyyymmdd
		' integer.
		mudtKey.intDDATE = CType("20" & strRowData(HtFldNum.日付), Integer)
		mudtKey.intDENP = CType(strRowData(HtFldNum.汎用), Integer)
		
		
		'<担当者>
		gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))
		
		'主　汎用 ※
		udt仕入M.intLine = mlstM.Count + 1
		
		'マスタ区分 --商品（★・設定区分）
		udt仕入M.intMKUBN = udtSYOHN.mintSETKUB
		
		'番号
		udt仕入M.intBGYO = 0
		
		'<担当者>
		udt仕入M.lngTANTO = gobjSITZ.mlngTANTO
		
		'<メーカー>
		udt仕入M.intMAKER = udtSYOHN.mintMAKER
		
		'<部門>
		udt仕入M.intBUMON = udtSYOHN.mintBUMON
		
		'<ＪＡＮ>
		udt仕入M.lngJAN = udtSYOHN.mlngCD
		
		'<特売>
		udt仕入M.intTOKUBAI = 0
		
		'<発注区分>
		udt仕入M.intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU
		
		'<委託>
		udt仕入M.intITAK = udtSYOHN.mintITAK
		
		'<税区分>
		udt仕入M.intTAXKUBN = udtSYOHN.mintSIRTAX
		
		'<個数>
		udt仕入M.decKOSU = CType(strRowData(HtFldNum.数量), Decimal)
		
		'データをセットする
		'<代価>
		'<売価>
		'<総額代価>
		'<総額売価>
		With udt仕入M
			.decDKIN = udtSYOHN.mdecDKIN
			.decDKINS = udtSYOHN.mdecDKINS
			.decUKIN = udtSYOHN.mdecUKIN
			.decUKINS = udtSYOHN.mdecUKINS
			'<代価計>
			'<売価計>
			'<総額代価計>
			'<総額売価計>
			.decDKEI = .decKOSU * .decDKIN
			.decDKEIS = .decKOSU * .decDKINS
			.decUKEI = .decKOSU * .decUKIN
			.decUKEIS = .decKOSU * .decUKINS
			.intZKOSIN = 0
			
			'<代価内税>
			'<売価内税>
			'<代価内税計>
			'<売価内税計>
			If udtSYOHN.mintSIRTAX = 0 Then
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
			.intchkDelete = 0
		End With
		
		'仕入バラファイル作成
		If udtSYOHN.mintSETKUB = 1 Then
			intRet = fncAdd仕入バラ(udt仕入M, udtSYOHN)
		End If
		
		'エラー以外はリストにセットしておく
		If intRet >= 0 Then
			
			' Because the line number was Count + 1 before this add, a rejected row's number is
			' reused by the next row.
			mlstM.Add(udt仕入M)
			
			subAdd仕入合計(udt仕入M, udtSYOHN, gobjSIIRE.mudtSIIRE(0).mintTAXCOMP)
			
			' glngNowRecNum must already hold the current source record's number when a row is
			' added.
			mlstRecNum.Add(glngNowRecNum)
			
		End If
		
		fncAdd仕入明細 = intRet
		
	End Function
	
	''' <summary>
	''' Reads the set master for the product and builds one component line per entry, indexed 1 to
	''' the returned count. A count of zero or less is returned unchanged with no lines added.
	''' Entries whose product lookup fails are skipped but still counted in the result.
	''' </summary>
	Private Function fncAdd仕入バラ(ByVal udtM As clsSITZ.ClsSITZ.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
		
		Dim blnRet As Boolean
		Dim intRet As Integer
		Dim intLoopCnt As Integer
		Dim intKens As Integer
		Dim udt仕入MB As clsSITZ.ClsSITZ.Data_M
		udt仕入MB = New clsSITZ.ClsSITZ.Data_M
		intLoopCnt = 0
		intRet = 0
		
		'設定マスタ
		With gobjSETMF
			.mintKaisya = udtSYOHN.mintKAISYA
			.mintTenpo = udtSYOHN.mintTENPO
			.mlngCd = udtSYOHN.mlngCD
		End With
		
		intKens = gobjSETMF.fncGetAll()
		
		If intKens <= 0 Then
			fncAdd仕入バラ = intKens
			Exit Function
		End If
		
		For intLoopCnt = 1 To intKens
			
			' gobjSYOHN is shared, so it is cleared and reloaded for each component; parent data
			' comes only from the udtSYOHN parameter.
			gobjSYOHN.sub商品_Clear_All()
			
			With gobjSYOHN
				.mudtSYOHN(0).mintKAISYA = gintIni会社
				.mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
				.mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intLoopCnt).mlngJAN
				
				'商品マスタリード
				blnRet = gobjSYOHN.fnc商品_get()
			End With
			
			' Each component line keeps the parent's line number and takes its row number from the
			' set master, so the pair identifies it within the slip.
			If blnRet = True Then
				
				'バラファイルセット
				
				With udt仕入MB
					'主　汎用 ※
					.intLine = udtM.intLine
					'マスタ区分 ※
					.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
					'番号 ※
					.intBGYO = gobjSETMF.mudtSETMF(intLoopCnt).mintGYO
					
					'＊＊ 項目 ＊＊
					'<担当者>
					.lngTANTO = udtM.lngTANTO
					'<メーカー>
					.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
					'<部門>
					.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
					'<ＪＡＮ>
					.lngJAN = gobjSETMF.mudtSETMF(intLoopCnt).mlngJAN
					'<特売>
					.intTOKUBAI = 0
					'<発注区分>
					.intHAHOU = udtM.intHAHOU
					'<委託>
					.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
					'<税区分>
					.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
					
					'<数量>
					.decKOSU = gobjSETMF.mudtSETMF(intLoopCnt).mdecKOSU
					'<主＝代価(税抜き)
					'<主＝売価(税抜き)
					'<総額代価(内税)/エラー更新/返品
					'<総額売価(内税)/エラー更新/返品
					'<主＝代価(税分)
					'<主＝売価(税分)
					'<総額代価(外税)
					'<総額売価(外税)
					'<主＝代価
					'<主＝売価
					'<総額代価
					'<総額売価
					.decDKIN = gobjSETMF.mudtSETMF(intLoopCnt).mdecDKIN
					.decDKINS = gobjSETMF.mudtSETMF(intLoopCnt).mdecDKINS
					.decUKIN = gobjSETMF.mudtSETMF(intLoopCnt).mdecUKIN
					.decUKINS = gobjSETMF.mudtSETMF(intLoopCnt).mdecUKINS
					'＊＊ 計 項目 ＊＊
					'<代価計　=　数量　＊　代価>
					'<売価計　=　数量　＊　売価>
					'<総額代価計　=　数量　＊　総額代価>
					'<総額売価計　=　数量　＊　総額売価>
					.decDKEI = .decKOSU * .decDKIN
					.decDKEIS = .decKOSU * .decDKINS
					.decUKEI = .decKOSU * .decUKIN
					.decUKEIS = .decKOSU * .decUKINS
					'<前行伝票に対する和>
					.intZKOSIN = 0
					'＊＊ 内税計 項目 ＊＊
					'＊税込区分＝０のとき
					'　総額代価計／売価計
					'　代価内税額　　＝　代価つまり、代価計と同額となる
					'　売価内税額　　＝　売価つまり、売価計と同額となる
					'　→　発注書作成時には整数位未満を単位（∴小数点第２位）とした「総額代価」から求めるためあらかじめ単価に対して行っても差し支えない
					'＊税込区分＝１のとき
					'　総額代価計／売価計　　＝　0　となる
					'　代価内税額　　＝　代価（税分）　と同額となる
					'　売価内税額　　＝　売価（税分）　と同額となる
					'　→　発注書作成時には整数位未満を単位（∴小数点第２位）とした「総額代価」+「内税額」から求めるためあらかじめ単価に対して行っても差し支えない
					'<代価内税>　（仕入＝主代価・バラ代価）
					'<売価内税>　（仕入＝主売価・バラ売価）
					'<代価内税計>　＝　数量　＊　代価内税
					'<売価内税計>　＝　数量　＊　売価内税
					If udtSYOHN.mintSIRTAX = 0 Then
						' The inclusive-field choice follows the parent product's tax class, not
						' the component's own class stored in intTAXKUBN.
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
					
					'＊＊ 条件 項目 ＊＊
					'1-1105-00 無条件
					.intchkDelete = 0
					
				End With
				
				mlstBara.Add(udt仕入MB)
			Else
				'該当取引先がないケースは、エラーとして処理したいが、台帳をあわせる必要により
			End If
			
		Next 
		
		fncAdd仕入バラ = intKens
		
	End Function
	
	''' <summary>
	''' Copies the accumulated lists into gobjSITZ and inserts the slip, returning the insert
	''' result; slip state is cleared whether or not the insert succeeded.
	''' </summary>
	Public Function fnc仕入_1伝票_Insert() As Boolean
		'mlst に溜めてある１伝票分をそれぞれs()にセットし１伝票をインサートする
		
		fnc仕入_1伝票_Insert = False
		
		Dim intLoopCnt As Integer
		
		' The upper bound equals the count and CopyTo starts at 1, so element 0 stays default and
		' lines sit at 1..Count; with 4 lines the array length is 5 and the max set below is 4.
		ReDim gobjSITZ.mudtM(mlstM.Count)
		ReDim gobjSITZ.mudtMB(mlstBara.Count)
		
		mlstM.CopyTo(gobjSITZ.mudtM, 1)
		mlstBara.CopyTo(gobjSITZ.mudtMB, 1)
		
		gobjSITZ.mudtKey = mudtKey
		
		Dim blnRet As Boolean
		
		With gobjSITZ
			.mintTNMTNO = gintIni端末
			.mintKaisya = gintIni会社
			.mstrPGMID = gstrPGMID
			.mintM_udt_Max = gobjSITZ.mudtM.Length - 1
			.mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1
		End With
		
		' At most three attempts with a 5-second pause between them, so a full failure waits 10
		' seconds; after Exit For the counter holds the attempt number that is logged.
		For intLoopCnt = 1 To 3
			blnRet = gobjSITZ.FncSITZ_Insert_Syori()
			If blnRet Or intLoopCnt = 3 Then
				Exit For
			End If
			Threading.Thread.Sleep(5000)
		Next 
		
		If blnRet = True Then
			'ＤＢ書込み成功行のフラグを更新する
			fncReWriteFlg_C(mlstRecNum)
		Else
			' Only detail lines are added to the failure count, not component lines.
			gint書込失敗件数 += gobjSITZ.mintM_udt_Max
		End If
		
		subPutLog("仕入Insert Ret=" & blnRet.ToString & "  リトライ回数=" & intLoopCnt.ToString & "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)
		
		'クリア
		Call subClearT()
		' Lists and totals are reset even after a failure, so a failed slip's rows are not retried
		' here and their records keep their flag.
		Call subClear仕入()
		
		fnc仕入_1伝票_Insert = blnRet
		
	End Function
	
	''' <summary>
	''' Adds one detail line into the slip totals in gobjSITZ.mudtT; subClearT must run between
	''' slips or the totals carry over.
	''' </summary>
	Public Sub subAdd仕入合計(ByVal udtM As clsSITZ.ClsSITZ.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal intTAXCOMP As Integer)
		
		
		Dim decTAX As Decimal
		decTAX = 0
		
		
		'合計
		With gobjSITZ
			.mudtT.lngTANTO = udtM.lngTANTO '合計は主の単価を使用
			'< 数 量　 ＞
			.mudtT.decTKOSU = .mudtT.decTKOSU + udtM.decKOSU
			'< 代価計　（　消費税対象　＋　非課税対象　+　課税対象　） >
			.mudtT.decTDKEI = .mudtT.decTDKEI + udtM.decDKEI
			.mudtT.decTDKEIS = .mudtT.decTDKEIS + udtM.decDKEIS
			.mudtT.decTDKEIN = .mudtT.decTDKEIN + udtM.decDKEIN
			'< 売価計　（　消費税対象　＋　非課税対象　+　課税対象　） >
			.mudtT.decTUKEI = .mudtT.decTUKEI + udtM.decUKEI
			.mudtT.decTUKEIS = .mudtT.decTUKEIS + udtM.decUKEIS
			.mudtT.decTUKEIN = .mudtT.decTUKEIN + udtM.decUKEIN
			'< 代価計（消費税対象額）>
			'< 売価計（消費税対象額）>
			'< 代価計（軽税　消費税対象額）>
			'< 売価計（軽税　消費税対象額）>
			'< 代価計（非課税　非課税対象額　のち　課税売上高対象額）>
			'< 売価計（非課税　非課税対象額　のち　課税売上高対象額）>
			Select Case udtSYOHN.mintSIRTAX
				' Tax class 0, 1 and 2 feed the S, U and H buckets; any other class adds to no
				' bucket.
				Case 0
					.mudtT.decSZEI_TAISYO_D = .mudtT.decSZEI_TAISYO_D + udtM.decDKEI
					.mudtT.decSZEI_TAISYO_U = .mudtT.decSZEI_TAISYO_U + udtM.decUKEI
				Case 1
					.mudtT.decUZEI_TAISYO_D = .mudtT.decUZEI_TAISYO_D + udtM.decDKEI
					.mudtT.decUZEI_TAISYO_U = .mudtT.decUZEI_TAISYO_U + udtM.decUKEI
				Case 2
					.mudtT.decHZEI_TAISYO_D = .mudtT.decHZEI_TAISYO_D + udtM.decDKEI
					.mudtT.decHZEI_TAISYO_U = .mudtT.decHZEI_TAISYO_U + udtM.decUKEI
			End Select
			' Tax is recomputed from the cumulative class-0 cost total on every call rather than
			' summed per line, so TAXKIN always equals the inclusive amount of that running total
			' minus the total itself.
			decTAX = fncGet税込額(.mudtT.decSZEI_TAISYO_D, intTAXCOMP, udtSYOHN.mintBUMON)
			.mudtT.decNEBIKI = 0
			.mudtT.decSORYO = 0
			.mudtT.decTAXKIN = decTAX - .mudtT.decSZEI_TAISYO_D
			.mudtT.intITAK = udtM.intITAK
			.mudtT.decSKEI = 0
			.mudtT.lngTEGATA = 0
			.mudtT.intTEDATE = 0
			.mudtT.decTESURYO = 0
			.mudtT.lngZAN = 0
			.mudtT.strMEMO = ""
		End With
		
	End Sub
	
	''' <summary>
	''' Zeroes every slip total and sets the memo to a single space; it runs after each insert.
	''' </summary>
	Public Sub subClearT()
		
		With gobjSITZ
			'< 行　 数 >
			.mudtT.intGYO = 0
			'< 担当者 >
			.mudtT.lngTANTO = 0
			'< 数 量　 ＞
			.mudtT.decTKOSU = 0
			'< 代価計　（　消費税対象　＋　非課税対象　+　課税対象　） >
			.mudtT.decTDKEI = 0
			.mudtT.decTDKEIS = 0
			.mudtT.decTDKEIN = 0
			'< 売価計　（　消費税対象　＋　非課税対象　+　課税対象　） >
			.mudtT.decTUKEI = 0
			.mudtT.decTUKEIS = 0
			.mudtT.decTUKEIN = 0
			'< 代価計（消費税対象額）>
			.mudtT.decSZEI_TAISYO_D = 0
			'< 売価計（消費税対象額）>
			.mudtT.decSZEI_TAISYO_U = 0
			'< 代価計（軽税　消費税対象額）>
			.mudtT.decUZEI_TAISYO_D = 0
			'< 売価計（軽税　消費税対象額）>
			.mudtT.decUZEI_TAISYO_U = 0
			'< 代価計（非課税　非課税対象額　のち　課税売上高対象額）>
			.mudtT.decHZEI_TAISYO_D = 0
			'< 売価計（非課税　非課税対象額　のち　課税売上高対象額）>
			.mudtT.decHZEI_TAISYO_U = 0
			'< 値引額　　（代価計・売価計での値引額　＋　　数量計・金額計での値引額）>
			.mudtT.decNEBIKI = 0
			'< 送料 >
			.mudtT.decSORYO = 0
			'< 消費税額 >
			.mudtT.decTAXKIN = 0
			'< 委託 >
			.mudtT.intITAK = 0
			'< 特売計 >
			.mudtT.decSKEI = 0
			'< 手形金額（額面） >
			.mudtT.lngTEGATA = 0
			'< 手形期日 >
			.mudtT.intTEDATE = 0
			'< 手数料 >
			.mudtT.decTESURYO = 0
			'< 残高 >
			.mudtT.lngZAN = 0
			'< メモ >
			.mudtT.strMEMO = " "
		End With
		
	End Sub
	
	''' <summary>
	''' Empties the detail, component and record-number lists; the key is left as is and is
	''' rewritten by the next added row.
	''' </summary>
	Public Sub subClear仕入()
		
		If Not mlstM Is Nothing Then
			mlstM.Clear()
		End If
		If Not mlstBara Is Nothing Then
			mlstBara.Clear()
		End If
		
		If Not mlstRecNum Is Nothing Then
			mlstRecNum.Clear()
		End If
		
		
	End Sub
	
End Module
