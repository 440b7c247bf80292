''' <summary>
''' Loads master code and name lists into shared DataTables and looks names up by code. Each load
''' builds its table once, with an Integer CD primary key and an NM column. It then asks a master
''' object to fill the table for the current company and, when a ComboBox is given, binds the box to
''' show NM. fncGetNM_MyTable finds a row by that key, returning 未登録 for an unknown code and an
''' empty string when the table was never built.
''' </summary>
Module modMyMF_IndexGet

    'マスター取得
    Public Const C_NM_NG As String = "未登録"  '存在しない・なし
    Public gdtbTENPO As DataTable
    Public gdtbSIIRE As DataTable
    Public gdtbTANTO As DataTable
    Public gdtbBUMON As DataTable
    Public gdtbCOLOR As DataTable
    Public gdtb季節 As DataTable

    Public Sub subMF_Index_Get_Tenpo(Optional ByRef ctrl As ComboBox = Nothing)
        Dim ary(0) As DataColumn

        If gdtbTENPO Is Nothing Then
            gdtbTENPO = New DataTable
            ary(0) = gdtbTENPO.Columns.Add("CD", GetType(Integer))
            gdtbTENPO.PrimaryKey = ary
            gdtbTENPO.Columns.Add("NM", GetType(String))
        End If

        With gobjTENPO
            .mintKAISYA = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbTENPO)
        End With

        If Not ctrl Is Nothing Then
            With ctrl
                .DataSource = gdtbTENPO
                .DisplayMember = "NM"
            End With
        End If
    End Sub

    'その他名称マスター
    Public Sub subMF_Index_Get_その他名(ByRef dtb As DataTable, ByVal intMainKey As Integer, Optional ByRef ctrl As ComboBox = Nothing)
        Dim ary(0) As DataColumn

        Dim lngSUBCD As Long = 1
        Dim lngADDCD As Long = 0

        ' dtb is ByRef, so a table created here replaces the caller's Nothing and is reused on
        ' later calls.
        If dtb Is Nothing Then
            dtb = New DataTable
            ary(0) = dtb.Columns.Add("CD", GetType(Integer))
            dtb.PrimaryKey = ary
            dtb.Columns.Add("NM", GetType(String))
        End If

        With gobjSName
            .mintKaisya = gintIni会社
            .fncMainDBTable(dtb, intMainKey, lngSUBCD, lngADDCD)
        End With

        If Not ctrl Is Nothing Then
            With ctrl
                .DataSource = dtb
                .DisplayMember = "NM"
            End With
        End If
    End Sub

    Public Function fncGetNM_MyTable(dtb As DataTable, objCD As Object) As String
        Dim aryKey(0) As Object
        Dim dtrNM As DataRow
        Dim strNM As String = C_NM_NG

        If dtb Is Nothing Then
            Return ""
        End If
        aryKey(0) = objCD

        dtrNM = dtb.Rows.Find(aryKey)

        If Not dtrNM Is Nothing Then
            strNM = dtrNM("NM").ToString
        End If

        Return strNM
    End Function

End Module
