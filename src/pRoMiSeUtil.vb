Namespace pRoMiSeUtil
    Public Class pRoMiSeUtil
        'The amount as Thai baht text, e.g. 21.25 -> ยี่สิบเอ็ดบาทยี่สิบห้าสตางค์, 21 -> ยี่สิบเอ็ดบาทถ้วน
        Public Shared Function ConvertMoneyToAlphabet(ByVal amount As Decimal) As String
            ' Rounding first keeps satang whole; Math.Round on a Decimal rounds half to even, so
            ' 21.245 gives 21.24 and 21.255 gives 21.26.
            amount = Math.Round(amount, 2)
            ' For 21.25 this gives 0.25 x 100 = 25.
            Dim satang As Long = CLng((amount - Math.Truncate(amount)) * 100)
            Return ThaiNumber(CLng(Math.Truncate(amount))) & "บาท" & If(satang = 0, "ถ้วน", ThaiNumber(satang) & "สตางค์")
        End Function

        Private Shared Function ThaiNumber(ByVal number As Long) As String
            If number = 0 Then Return "ศูนย์"
            Dim digitNames() As String = {"", "หนึ่ง", "สอง", "สาม", "สี่", "ห้า", "หก", "เจ็ด", "แปด", "เก้า"}
            Dim placeNames() As String = {"", "สิบ", "ร้อย", "พัน", "หมื่น", "แสน"}
            Dim digits As String = number.ToString()
            Dim text As String = ""
            For i As Integer = 0 To digits.Length - 1
                Dim digit As Integer = AscW(digits(i)) - AscW("0"c)
                ' Places repeat every six digits, and each group's units place is followed by
                ' ล้าน, so 21000021 reads ยี่สิบเอ็ดล้านยี่สิบเอ็ด.
                Dim place As Integer = (digits.Length - 1 - i) Mod 6
                ' A tens digit of 1 reads just สิบ, and a 2 reads ยี่สิบ.
                If digit = 1 And place = 1 Then
                    text &= "สิบ"
                ElseIf digit = 2 And place = 1 Then
                    text &= "ยี่สิบ"
                ElseIf digit = 1 And place = 0 And i > 0 Then
                    text &= "เอ็ด"
                ElseIf digit > 0 Then
                    text &= digitNames(digit) & placeNames(place)
                End If
                If place = 0 And i < digits.Length - 1 Then text &= "ล้าน"
            Next
            Return text
        End Function
    End Class
End Namespace
