'============================================================================
'	Class		: mclsSYOHN_H
'	Content		: 発注商品マスタ（SYOHN_H）
'============================================================================
Namespace clsSYOHN_H
    Public Class mclsSYOHN_H

        ''' <summary>
        ''' Fields fill the columns KAISYA, TENPO, CD and HATDATE by name, once the type prefix is
        ''' cut off.
        ''' </summary>
        Public Structure Data
            Dim mintKAISYA As Integer
            Dim mintTENPO As Integer
            Dim mlngCD As Long
            Dim mintHATDATE As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Slot 0 holds both the key the caller sets and the row that is found.
        ''' </summary>
        Public mudtSYOHN_H() As Data = New Data(0) {}

        '発注商品読込：mudtSYOHN_H(0) の会社・店舗・コードで１件
        Public Function fnc発注商品_get() As Boolean
            Const strSQL As String = "SELECT * FROM SYOHN_H WHERE KAISYA = :KAISYA AND TENPO = :TENPO AND CD = :CD"
            Try
                With mudtSYOHN_H(0)
                    Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", .mintKAISYA, "TENPO", .mintTENPO, "CD", .mlngCD)
                    ' With no row, the slot is left as it was, so the key fields keep what the
                    ' caller set.
                    If dtb.Rows.Count = 0 Then Return False
                    ' Only columns that are present and not null overwrite fields; the other
                    ' fields keep their old values.
                    subRowToData(dtb.Rows(0), mudtSYOHN_H(0))
                End With
                Return True
            Catch ex As Exception
                ' A failure also returns False, the same as not found, after the SQL and the
                ' exception are logged.
                mobjcommDB.psbログ出力ERR("clsSYOHN_H", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
