''' <summary>
''' Loads a comma-separated sales file whose columns already follow Field_M and Field_G order.
''' fncToDB skips rows whose KUBN is not C_KUBN_URIAGE, turns detail rows into mlstM items with バラ
''' copies in mlstBara, and appends total rows to mlstT. A total row whose FLG_END equals
''' C_GOUKEI_END ends the slip, and subCheckInsert hands the lists to gobjURTZ and then clears them.
''' </summary>
Module mod売上Pos

    Private mlstM As New List(Of clsURTZ.ClsURTZ.Data_M)
    Private mlstBara As New List(Of clsURTZ.ClsURTZ.Data_M)
    Private mlstT As New List(Of clsURTZ.ClsURTZ.Data_T)

    ''' <summary>
    ''' The lists are not cleared when a file starts, so rows after the last end-marked total row
    ''' stay and join the next slip processed.
    ''' </summary>
    Public Function fncToDB(ByVal strFileName As String) As Integer

        Dim strDelim As String = ","
        Dim intIdx As Integer
        Dim strFields() As String


        Using tmpUriagedatafile As New Microsoft.VisualBasic.FileIO.TextFieldParser(strFileName, System.Text.Encoding.Default)

            tmpUriagedatafile.SetDelimiters(strDelim)

            While tmpUriagedatafile.EndOfData = False

                strFields = tmpUriagedatafile.ReadFields

                ' Rows of other kinds are passed over without a log entry.
                If strFields(Field_M.KUBN) <> C_KUBN_URIAGE Then

                Else   '正常処理

                    Select Case strFields(Field_M.D_KUBN)
                        Case C_URIAGE_MEISAI

                            If fncSetMeisaiData(strFields, mlstM) Then

                                If mlstM(mlstM.Count - 1).intMKUBN = 1 Then '売上区分が 1("バラ") の商品がある場合

                                    intIdx = fncAdd売上バラ(mlstM(mlstM.Count - 1), mlstBara, CInt(strFields(Field_M.TENPO)))

                                    If intIdx < 0 Then

                                        subPutLog("●異常売上ﾃﾞｰﾀ。バラ商品情報 無し。    " & _
                                                    "JAN = " & strFields(Field_M.JAN) & _
                                                    "    部門番号=" & strFields(Field_M.BUMON) & _
                                                    "    伝票番号=" & strFields(Field_M.TENPO) & _
                                                    "    ﾌｧｲﾙ名=" & strFileName)

                                    End If
                                End If
                            End If

                        Case C_URIAGE_GOUKEI
                            subSetGoukeiData(strFields, mlstT)
                            If strFields(Field_G.FLG_END) = C_GOUKEI_END Then
                                subCheckInsert(strFileName)
                            End If

                    End Select

                End If

            End While

        End Using

    End Function


    Private Sub subCheckInsert(ByVal strFileName As String)

        Dim strMSG As String

        strMSG = ""

        ' Each array gets upper bound Count and CopyTo starts at index 1, so element 0 stays
        ' unused and items are 1-based; three items give Length 4 and a Max of 3.
        ReDim gobjURTZ.mudtM(mlstM.Count)
        ReDim gobjURTZ.mudtMB(mlstBara.Count)
        ReDim gobjURTZ.mudtT(mlstT.Count)

        mlstM.CopyTo(gobjURTZ.mudtM, 1)
        mlstBara.CopyTo(gobjURTZ.mudtMB, 1)
        mlstT.CopyTo(gobjURTZ.mudtT, 1)

        With gobjURTZ
            .mintTNMTNO = gintIni端末
            ' mudtT(1) exists only when mlstT held at least one row.
            .mlngTANTO = gobjURTZ.mudtT(1).lngTANTO
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjURTZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjURTZ.mudtMB.Length - 1
            .mintT_udt_Max = gobjURTZ.mudtT.Length - 1
            .mintM_Raed_Max = 0
        End With

        ' A nonzero check result is logged as already existing, and nothing is inserted.
        If gobjURTZ.FncURTZ_Check(False) = 0 Then
            If gobjURTZ.FncURTZ_Insert_Syori Then
                strMSG = "○売上 書込成功。    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                          "    ﾊﾝﾃﾞｨｰ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                          "    ﾌｧｲﾙ名=" & strFileName
            Else
                strMSG = "●売上 書込失敗。    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                          "    ﾊﾝﾃﾞｨｰ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                          "    ﾌｧｲﾙ名=" & strFileName

            End If
        Else
            strMSG = "●売上 既に存在。    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                      "    ﾊﾝﾃﾞｨｰ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                      "    ﾌｧｲﾙ名=" & strFileName
        End If

        subPutLog(strMSG)
        ' The lists are cleared whatever the outcome, so a failed or duplicate slip is not
        ' retried.
        mlstM.Clear()
        mlstBara.Clear()
        mlstT.Clear()

    End Sub
End Module
