' Handles the fixed-width input records and their row fields. It joins fields into a line,
' validates the numeric and date fields, and flips the leading status character of written records
' to C. It also detects and converts between the format with a leading status character and the
' one without. gintFileNum and glngNowRecNum are shared with the slip-building code, which stores
' the current record number for each accepted row.
Option Strict Off
Option Explicit On
Module modToDB
	Public gint書込失敗件数 As Integer = 0
	Public glngNowRecNum As Long = 0
	
	Public gintFileNum As Integer = 0 'ファイルディスクリプタ
	
	''' <summary>
	''' Fields 0 to 9 are joined with no separator and end with a CRLF.
	''' </summary>
	Public Function fncMake1Line(ByVal strRowData() As String) As String
		Dim str1Line(10) As String

		'取得データを1行文字列に変換
		str1Line(0) = strRowData(0)
		str1Line(1) = strRowData(1)
		str1Line(2) = strRowData(2)
		str1Line(3) = strRowData(3)
		str1Line(4) = strRowData(4)
		str1Line(5) = strRowData(5)
		str1Line(6) = strRowData(6)
		str1Line(7) = strRowData(7)
		str1Line(8) = strRowData(8)
		str1Line(9) = strRowData(9)
		str1Line(10) = vbCrLf
		fncMake1Line = String.Concat(str1Line)
		
	End Function
	
	''' <summary>
	''' Checks run in order and the first failure's message is returned; an empty result means every
	''' check passed.
	''' </summary>
	Public Function fncCheckNumeric(ByVal strRowData() As String) As String
		Dim strMsg As String
		strMsg = ""
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.区分)) = False Then
				strMsg = "区分コードが数値でない " & strRowData(HtFldNum.区分)
			End If
		End If
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.店番)) = False Then
				strMsg = "店番コードが数値でない " & strRowData(HtFldNum.店番)
			End If
		End If
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.号機)) = False Then
				strMsg = "号機番号が数値でない " & strRowData(HtFldNum.号機)
			End If
		End If
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.汎用)) = False Then
				strMsg = "汎用コードが数値でない " & strRowData(HtFldNum.汎用)
			End If
		End If
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.商品)) = False Then
				strMsg = "商品コードが数値でない " & strRowData(HtFldNum.商品)
			End If
		End If
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.数量)) = False Then
				strMsg = "数量が数値でない " & strRowData(HtFldNum.数量)
			End If
		End If
		
		'日付の時だけ特例
		Dim strYYMMDD As String = "20" & strRowData(HtFldNum.日付).Insert(2, "/").Insert(5, "/")
		' The yymmdd field becomes 20yy/mm/dd. It is built before the message check, so a field
		' shorter than four characters throws at Insert even when an earlier check already failed.
		If strMsg = "" Then
			If IsDate(strYYMMDD) = False Then
				strMsg = "日付の値が不正 " & strRowData(HtFldNum.日付)
			End If
		End If
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.時刻)) = False Then
				strMsg = "時刻が数値でない " & strRowData(HtFldNum.時刻)
			End If
		End If
		
		If strMsg = "" Then
			If IsNumeric(strRowData(HtFldNum.担当)) = False Then
				strMsg = "担当者コードが数値でない " & strRowData(HtFldNum.担当)
			End If
		End If
		
		If strMsg = "" Then
			' A supplier field made only of spaces is accepted, matching the fallback to the
			' product's supplier when the slip is built.
			If strRowData(HtFldNum.仕入) <> Space(strRowData(HtFldNum.仕入).Length) Then
				If IsNumeric(strRowData(HtFldNum.仕入)) = False Then
					strMsg = "仕入先コードが数値でない " & strRowData(HtFldNum.仕入)
				End If
			End If
		End If
		
		fncCheckNumeric = strMsg
		
	End Function
	
	'レコードのフラグを更新
	Public Function fncReWriteFlg_C(ByVal lstRecNum As System.Collections.Generic.List(Of Long)) As Integer
		
		' Each record is read at its number with fixed length gintDataKeta + 3, gets C as its
		' first character and is written back in place. An exception logs and returns -1, and
		' records already handled stay updated.
		Try
			
			For Each lngRecNum As Long In lstRecNum
				
				Dim strBuff As String = Space(gintDataKeta + 3)
				
				FileGet(gintFileNum, strBuff, lngRecNum, True)
				
				'クリア
				Seek(gintFileNum, lngRecNum)
				
				Mid$(strBuff, 1, 1) = "C"
				
				FilePut(gintFileNum, strBuff, lngRecNum, True)
				
			Next 
			
			fncReWriteFlg_C = 0
			
		Catch ex As Exception
			subPutLog("ＤＢ書込み成功行のﾌﾗｸﾞ更新ｴﾗｰ : " & ex.Message)
			fncReWriteFlg_C = -1
		End Try
		
	End Function
	
	''' <summary>
	''' ファイルフォーマット形式をチェックする
	''' </summary>
	''' <param name="strFileName_S"></param>
	''' <returns>0 新形式
	''' 1 元形式
	''' -1 エラー
	''' </returns>
	Public Function fncCheckFileFormat(ByVal strFileName_S As String) As Integer
		
		Dim intChkRet As Integer = 0
		Dim intFileNum As Integer = FreeFile() 'ファイルディスクリプタ
		Dim strLine As String
		
		FileOpen(intFileNum, strFileName_S, OpenMode.Input)
		
		Do Until EOF(intFileNum)
			
			strLine = LineInput(FileNumber:=intFileNum) '1行取得
			
			' A line of gintDataKeta + 1 characters is new format and one of gintDataKeta is old.
			' The old length sets 1 but scanning continues, so a later bad line still gives -1; an
			' empty file gives 0.
			If strLine.Length <> gintDataKeta + 1 Then
				If strLine.Length = gintDataKeta Then
					intChkRet = 1
				Else
					intChkRet = -1
					Exit Do
				End If
			End If
			
		Loop
		
		FileClose(intFileNum)
		
		Return intChkRet
		
	End Function
	
	''' <summary>
	''' ファイルフォーマットを変換する
	''' </summary>
	''' <param name="blnMode">TRUE:新形式に変更,False:旧形式に変更</param>
	''' <param name="strFileName_S"></param>
	''' <remarks></remarks>
	Public Sub subReMakeToNewFormat(ByVal blnMode As Boolean, ByVal strFileName_S As String)
		'ファイル名(ファイルフルパス)
		Dim strFileName_S_Temp As String = Application.StartupPath & C_DIR_HANDY & "\Temp.HTALL"
		' Any leftover temp file is removed because the output is opened in Append mode.
		If My.Computer.FileSystem.FileExists(strFileName_S_Temp) Then
			My.Computer.FileSystem.DeleteFile(strFileName_S_Temp)
		End If
		
		Dim intFileNum_IN As Integer = FreeFile() 'ファイルディスクリプタ
		FileOpen(intFileNum_IN, strFileName_S, OpenMode.Input)
		
		' FreeFile is called after the input file is open, so the two file numbers differ.
		Dim intFileNum_OUT As Integer = FreeFile() 'ファイルディスクリプタ
		FileOpen(intFileNum_OUT, strFileName_S_Temp, OpenMode.Append)
		
		Dim strLine As String
		Do Until EOF(intFileNum_IN)
			strLine = LineInput(FileNumber:=intFileNum_IN) '1行取得
			
			' New mode prefixes A to lines starting with a digit, which have no status character;
			' an empty line would throw at Substring in either mode.
			If blnMode Then
				'元形式→新形式
				If IsNumeric(strLine.Substring(0, 1)) Then
					PrintLine(intFileNum_OUT, "A" & strLine)
				Else
					PrintLine(intFileNum_OUT, strLine)
				End If
			Else
				'新形式→元形式
				If strLine.Substring(0, 1) = "A" Or strLine.Substring(0, 1) = "B" Then
					' Only lines starting with "A" or "B" are kept, without the flag character; all
					' others, such as "C" records, are dropped.
					PrintLine(intFileNum_OUT, strLine.Substring(1))
				End If
			End If
		Loop
		
		FileClose(intFileNum_IN)
		FileClose(intFileNum_OUT)
		
		' The source file is moved away before the temp file is renamed to C_FILE_HTALL in the
		' same folder; an empty result leaves the temp file in place.
		subMoveToBackDir(strFileName_S)
		If 0 < My.Computer.FileSystem.GetFileInfo(strFileName_S_Temp).Length Then
			My.Computer.FileSystem.RenameFile(strFileName_S_Temp, C_FILE_HTALL)
		End If
		
	End Sub
End Module
