'============================================================================
'	Namespace	: cls共通
'	Content		: 税額計算とＪＡＮチェックデジット
'============================================================================
Namespace cls共通

    ''' <summary>
    ''' Set mintTAX, mintInType, mintInKeta and one amount, then call subTAXIN or subTAXOut to fill
    ''' the other.
    ''' </summary>
    Public Class mclsTAX
        Public mdecTAXOutData As Decimal        '税抜額
        Public mdecTAXInData As Decimal         '税込額
        Public mintTAX As Integer               '消費税率（％）
        Public mintInType As Integer            '１：四捨五入　２：切り上げ　３：切り捨て
        Public mintInKeta As Integer            '小数点下桁数（０は整数）

        '税抜額から税込額
        Public Sub subTAXIN()
            ' For example, 1007 at 8% is 1087.56, which gives 1088 for types 1 and 2 and 1087 for
            ' type 3.
            mdecTAXInData = fncRound(mdecTAXOutData * (100 + mintTAX) / 100)
        End Sub

        '税込額から税抜額
        Public Sub subTAXOut()
            ' A round trip need not return the start: 1088 at 8% is 1007.407..., which becomes
            ' 1008 when rounding up.
            mdecTAXOutData = fncRound(mdecTAXInData * 100 / (100 + mintTAX))
        End Sub

        '端数処理（符号は保ったまま絶対値で丸める）
        Private Function fncRound(ByVal decValue As Decimal) As Decimal
            ' mintInKeta 2 gives a scale of 100, so 12.345 becomes 1234.5, then 1235, then 12.35.
            Dim decScale As Decimal = CDec(10 ^ mintInKeta)
            Dim decAbs As Decimal = Math.Abs(decValue) * decScale
            ' Any type other than 2 or 3 rounds half away from zero.
            Select Case mintInType
                Case 2
                    decAbs = Math.Ceiling(decAbs)
                Case 3
                    decAbs = Math.Floor(decAbs)
                Case Else
                    decAbs = Math.Round(decAbs, MidpointRounding.AwayFromZero)
            End Select
            ' Because the absolute value is rounded, type 3 cuts toward zero for negatives:
            ' -1087.56 gives -1087, while type 2 gives -1088.
            Return Math.Sign(decValue) * decAbs / decScale
        End Function
    End Class

    Public Class mClsＪＡＮ管理
        Public mlngInJAN As Long                '１２桁
        Public mlngOutJAN As Long               'チェックデジット付き１３桁

        'ＪＡＮ１３のチェックデジットを付ける
        Public Function fncＪＡＮ_Chk_Add() As Boolean
            ' Negative or 13-digit input returns False and leaves mlngOutJAN unchanged.
            If mlngInJAN < 0 OrElse mlngInJAN > 999999999999L Then
                Return False
            End If
            ' Zero padding lines short codes up from the left, so 123 is read as 000000000123.
            Dim strJAN As String = mlngInJAN.ToString("000000000000")
            Dim intSum As Integer = 0
            For i As Integer = 0 To 11
                intSum += CInt(strJAN.Substring(i, 1)) * If(i Mod 2 = 0, 1, 3)
            Next
            ' Even positions weigh 1 and odd positions weigh 3; (10 - sum mod 10) mod 10 turns a
            ' sum of 126 into 4 and a sum of 120 into 0.
            mlngOutJAN = mlngInJAN * 10 + (10 - intSum Mod 10) Mod 10
            Return True
        End Function
    End Class

End Namespace
