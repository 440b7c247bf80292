Imports System.Reflection

'============================================================================
'	Module		: modDBAccess
'	Content		: データクラス共通のＤＢ入出力
'				: 構造体のフィールドは型接頭辞を除いた名前の列に対応する
'				: (mintCD → CD, decKOSU → KOSU, DecDATA1 → DATA1)
'============================================================================
Friend Module modDBAccess

    '列名 = フィールド名から型接頭辞を除いたもの
    Friend Function fncColumnName(ByVal strField As String) As String
        ' Only one leading prefix, with an optional m, is cut, and only these exact spellings
        ' match: mintS_TIME gives S_TIME, lngJan_Old gives Jan_Old, and a name with no listed
        ' prefix is kept whole.
        Return Text.RegularExpressions.Regex.Replace(strField, "^m?(int|lng|dec|Dec|str|bln)", "")
    End Function

    'SQLを実行して結果をDataTableで返す。値は :NAME のパラメータで渡す（名前, 値, 名前, 値 ...）
    Friend Function fncSelect(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal ParamArray aryParam() As Object) As DataTable
        Dim dtb As New DataTable
        Using cmd As New OracleCommand(strSQL, cnn)
            subAddParams(cmd, aryParam)
            Using adp As New OracleDataAdapter(cmd)
                adp.Fill(dtb)
            End Using
        End Using
        Return dtb
    End Function

    '更新系SQLの実行。戻値は処理件数
    Friend Function fncExecute(ByVal cnn As OracleConnection, ByVal trn As OracleTransaction, ByVal strSQL As String, ByVal ParamArray aryParam() As Object) As Integer
        Using cmd As New OracleCommand(strSQL, cnn, trn)
            subAddParams(cmd, aryParam)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Sub subAddParams(ByVal cmd As OracleCommand, ByVal aryParam() As Object)
        ' Items are read as name and value pairs, and an odd last item is ignored, so five items
        ' bind two parameters.
        For i As Integer = 0 To aryParam.Length - 2 Step 2
            cmd.Parameters.AddWithValue(CStr(aryParam(i)), aryParam(i + 1))
        Next
    End Sub

    '１トランザクションで実行。コミットできたら True、失敗はロールバックしてログに書き False
    Friend Function fncTransaction(ByVal cnn As OracleConnection, ByVal objCommDB As clsCommDB.mclsCommDB, ByVal strPGMID As String,
                                   ByVal strWhat As String, ByVal subWork As Action(Of OracleTransaction)) As Boolean
        ' trn stays Nothing until BeginTransaction succeeds, so a failure to begin skips the
        ' rollback.
        Dim trn As OracleTransaction = Nothing
        Try
            trn = cnn.BeginTransaction()
            ' Exceptions from the work and from Commit both end in the Catch.
            subWork(trn)
            trn.Commit()
            Return True
        Catch ex As Exception
            Try
                ' The rollback has its own Try, so an error there does not replace the original
                ' exception that is logged.
                If trn IsNot Nothing Then trn.Rollback()
            Catch
                '接続が切れている時のロールバックの例外は無視
            End Try
            objCommDB.psbログ出力ERR(strPGMID, strWhat, ex)
            Return False
        End Try
    End Function

    '行の値を構造体へ。行に無い列のフィールドはそのまま
    Friend Sub subRowToData(Of T As Structure)(ByVal dr As DataRow, ByRef udtData As T)
        Dim objBox As ValueType = udtData      'Object だと引数渡しで複製されるため ValueType
        For Each fld As FieldInfo In GetType(T).GetFields()
            Dim strCol As String = fncColumnName(fld.Name)
            ' A missing column or a null leaves the field as it was; ChangeType turns a Decimal
            ' 2.5 into the Integer 2, and a value too large throws OverflowException.
            If dr.Table.Columns.Contains(strCol) AndAlso Not dr.IsNull(strCol) Then
                fld.SetValue(objBox, Convert.ChangeType(dr(strCol), fld.FieldType))
            End If
        Next
        ' SetValue changed the boxed copy, so it is copied back here into the caller's variable.
        udtData = CType(objBox, T)
    End Sub

    '１行のINSERT。列は aryKey(名前, 値 ...) と構造体の全フィールド
    Friend Function fncInsertData(ByVal cnn As OracleConnection, ByVal trn As OracleTransaction, ByVal strTable As String,
                                  ByVal objData As Object, ByVal ParamArray aryKey() As Object) As Integer
        ' The columns are the key pairs first, then one pair per field; a field named like a key
        ' column would repeat that column.
        Dim lstParam As New List(Of Object)(aryKey)
        For Each fld As FieldInfo In objData.GetType().GetFields()
            Dim objValue As Object = fld.GetValue(objData)
            ' Unset strings are sent as a single space rather than null.
            If objValue Is Nothing AndAlso fld.FieldType Is GetType(String) Then objValue = " "
            lstParam.Add(fncColumnName(fld.Name))
            lstParam.Add(objValue)
        Next
        Dim lstCol As New List(Of String)
        For i As Integer = 0 To lstParam.Count - 2 Step 2
            lstCol.Add(CStr(lstParam(i)))
        Next
        ' For example, a key KAISYA and a field intGYO give INSERT INTO T (KAISYA,GYO) VALUES
        ' (:KAISYA,:GYO).
        Dim strSQL As String = "INSERT INTO " & strTable & " (" & String.Join(",", lstCol) & ") VALUES (:" & String.Join(",:", lstCol) & ")"
        Return fncExecute(cnn, trn, strSQL, lstParam.ToArray())
    End Function

    '配列の 1 から intMax までを INSERT（0 は未使用）
    Friend Sub subInsertAll(ByVal cnn As OracleConnection, ByVal trn As OracleTransaction, ByVal strTable As String,
                            ByVal aryData As Array, ByVal intMax As Integer, ByVal aryKey() As Object)
        ' Slot 0 is skipped and an intMax of 0 inserts nothing; an intMax past the array's end
        ' throws, which aborts the caller's transaction.
        For i As Integer = 1 To intMax
            fncInsertData(cnn, trn, strTable, aryData.GetValue(i), aryKey)
        Next
    End Sub

    '店舗ごとの次の伝票番号
    Friend Function fncNextDENP(ByVal cnn As OracleConnection, ByVal strTable As String, ByVal intKAISYA As Integer, ByVal intTENPO As Integer) As Integer
        ' NVL makes the first number 1 for a store with no rows; otherwise it is the highest plus
        ' one, so 41 gives 42.
        Return CInt(fncSelect(cnn, "SELECT NVL(MAX(DENP),0) + 1 FROM " & strTable & " WHERE KAISYA = :KAISYA AND TENPO = :TENPO",
                              "KAISYA", intKAISYA, "TENPO", intTENPO).Rows(0)(0))
    End Function

End Module
