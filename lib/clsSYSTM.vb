'============================================================================
'	Class		: mclsSYSTM
'	Content		: システムマスタ（SYSTM）　会社ごとに１行
'============================================================================
Namespace clsSYSTM
    Public Class mclsSYSTM

        ''' <summary>
        ''' Each field is read from the column of the same name without its prefix; for example,
        ''' mintS_TIME is read from S_TIME.
        ''' </summary>
        Public Structure Data
            Dim mintKAISYA As Integer
            Dim mintHASU As Integer
            Dim mintSIDENGYO As Integer
            Dim mintIDDENGYO As Integer
            Dim mintTADENGYO As Integer
            Dim mintS_TIME As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSYSTM() As Data = New Data(0) {}

        Public Sub subシステム_Clear_All()
            ' ReDim without Preserve gives a new one-slot array with every field zero, so
            ' mintKAISYA must be set again before fncシステム_get.
            ReDim mudtSYSTM(0)
        End Sub

        'システムマスタ読込：mudtSYSTM(0).mintKAISYA の行
        Public Function fncシステム_get() As Boolean
            Const strSQL As String = "SELECT * FROM SYSTM WHERE KAISYA = :KAISYA"
            Try
                Dim dtb As DataTable = fncSelect(mcnnMate, strSQL, "KAISYA", mudtSYSTM(0).mintKAISYA)
                ' If the company has no row, this returns False and leaves slot 0 unchanged; a
                ' failure also returns False, after logging.
                If dtb.Rows.Count = 0 Then Return False
                subRowToData(dtb.Rows(0), mudtSYSTM(0))
                Return True
            Catch ex As Exception
                mobjcommDB.psbログ出力ERR("clsSYSTM", strSQL, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
