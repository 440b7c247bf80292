' Helpers that set keys on shared master objects and read back the result: a new JAN from the
' label sequence, whether a product exists, a size name, and a product-number category name.
Option Strict Off
Option Explicit On
Friend Module modSK_Tool
	''' <summary>
	''' Sequence 5 gives 210000000005 before the check routine runs; 0 is returned when that routine
	''' fails.
	''' </summary>
	Public Function fncGetNewJAN() As Long
		
		fncGetNewJAN = 0
		
		'SEQ_999を取得
		gobjCommDB.pfcGetLabelSEQ_999()
		'JANを作成 「21」+0000+99999999
		gobj共通JAN.mlngInJAN = 210000000000 + gobjCommDB.mintLabelSEQ_999
		
		If gobj共通JAN.fncＪＡＮ_Chk_Add = True Then
			fncGetNewJAN = gobj共通JAN.mlngOutJAN
		End If
	End Function
	
	''' <summary>
	''' Returns 1 when the product exists for the store and 2 otherwise.
	''' </summary>
	Public Function fncGetJAN_Flag(ByVal intTenpo As Integer, ByVal lngJAN As Long) As Integer
		
		fncGetJAN_Flag = 0
		
		gobjSYOHN.mintKaisya = gintIni会社
		gobjSYOHN.mintTenpo = intTenpo
		gobjSYOHN.mlngCd = lngJAN
		
		If gobjSYOHN.fncSyohn_Check Then
			fncGetJAN_Flag = 1
		Else
			fncGetJAN_Flag = 2
		End If
	End Function
	Public Function fncGetSIZE_NM(ByVal intSIZEKUBN As Integer, ByVal intSIZENO As Integer, Optional ByVal intBUMON As Integer = 0) As String
		
		Const intLen As Short = 10
		Dim intKbn As Integer
		
		
		intKbn = intSIZEKUBN
		
		' A positive department code replaces the size category with the department's own, and a
		' failed department read gives an empty name.
		If 0 < intBUMON Then
			ReDim gobjBumon.mudtBUMON(0)
			With gobjBumon.mudtBUMON(0)
				.mintKAISYA = gintIni会社
				.mintCD = intBUMON
			End With
			
			If gobjBumon.fnc部門_get Then
				intKbn = gobjBumon.mudtBUMON(0).mintSIZEKUBN
			Else
				Return ""
			End If
			
		End If
		
		With gobjSName
			.mintKaisya = gintIni会社
			.mintMain = intKbn
			.mlngSub = intSIZENO
		End With
		
		If gobjSName.fncSname_Check Then
			fncGetSIZE_NM = fncTrimByteSize(gobjSName.mstrSname_Name, intLen)
		Else
			fncGetSIZE_NM = ""
		End If
		
	End Function
	Public Function fncGetBumonNMForTag(ByVal intBUMON As Integer, ByVal intKIKAKMEISAI As Integer) As String
		
		Dim strBumon As String
		
		strBumon = ""
		
		
		Return strBumon
		
	End Function
	
	Public Function fncGet品番区分名称(ByVal intHINKUBN1 As Integer, ByVal intHINKUBN2 As Integer) As String
		'共通
		With gobjSName
			.mintKaisya = gintIni会社
			.mintMain = intHINKUBN1
			.mlngSub = intHINKUBN2
		End With
		
		gobjSName.fncSname_Check()
		
		fncGet品番区分名称 = gobjSName.mstrSname_Name
		
	End Function
End Module
