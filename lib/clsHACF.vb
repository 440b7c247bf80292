'============================================================================
'	Class		: mclsHACF
'	Content		: ハンディー発注明細（HACFL）
'============================================================================
Namespace clsHACF
    ''' <summary>
    ''' Writes handheld order lines to HACFL. Callers fill mudtM(1) through mudtM(mintM_udt_Max),
    ''' then call FncHACFL_Insert_Syori.
    ''' </summary>
    Public Class mclsHACF

        Public Structure Data_M
            Dim intKAISYA As Integer
            Dim intTENPO As Integer
            Dim intSDATE As Integer
            Dim intNDATE As Integer
            Dim intHDATE As Integer
            Dim lngJAN As Long
            Dim strJANNM As String
            Dim intBUNRI As Integer
            Dim intBUMON As Integer
            Dim intSIIRE As Integer
            Dim strSIIRENM As String
            Dim lngTANTO As Long
            Dim intKUBN As Integer
            Dim intHAHOU As Integer
            Dim intIKUBN As Integer
            Dim intTAXKUBN As Integer
            Dim intERFLAG As Integer
            Dim decUKIN As Decimal
            Dim decDKIN As Decimal
            Dim decUKINS As Decimal
            Dim decDKINS As Decimal
            Dim decKOSU As Decimal
            Dim intKOSI As Integer
            Dim strMEMO1 As String
            Dim strMEMO2 As String
            Dim intHTNO As Integer
            Dim intTNMTNO As Integer
            Dim strPGMID As String
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB

        ''' <summary>
        ''' Slot 0 is a placeholder, so the array needs at least mintM_udt_Max + 1 elements.
        ''' </summary>
        Public mudtM() As Data_M = New Data_M(0) {}     '1 から mintM_udt_Max まで
        Public mintM_udt_Max As Integer
        Public mintKaisya As Integer
        Public mlngTANTO As Long
        Public mintTNMTNO As Integer
        Public mstrPGMID As String = ""

        '発注明細の登録（１トランザクション）
        Public Function FncHACFL_Insert_Syori() As Boolean
            ' All rows are written under the single transaction trn passed to the lambda, and the
            ' Boolean result comes from fncTransaction.
            Return fncTransaction(mcnnMate, mobjcommDB, mstrPGMID, "HACFL INSERT",
                Sub(trn)
                    ' No shared key pairs are passed here, unlike the IDOTZ and SITZ inserts.
                    ' Per-row values such as intKAISYA, intTENPO, lngTANTO and strPGMID come only
                    ' from each Data_M element.
                    subInsertAll(mcnnMate, trn, "HACFL", mudtM, mintM_udt_Max, New Object() {})
                End Sub)
        End Function

    End Class
End Namespace
