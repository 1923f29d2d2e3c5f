''' <summary>
''' Rounds a decimal amount according to a chosen option. The option can be whole tens, half units,
''' half tenths, or 0 to 4 decimal places, and any other option returns the amount unchanged. The
''' two Zaokr overloads pick the mode. Zaokr5 and Zaokr5_2dec do the half-step rounding and handle
''' negatives by rounding the positive value and restoring the sign.
''' </summary>
Public Class UnvZaokr
  Public Shared Function Zaokr(ByVal Iznos As Decimal, ByVal Opc123450 As Integer) As Decimal
    If Opc123450 = 5 Then Return Zaokr5(Iznos)
    ' Math.Round uses banker's rounding here, so 25 becomes Round(2.5) = 2, giving 20, while 35
    ' gives 40.
    If Opc123450 = 10 Then Return Math.Round(Iznos / 10, 0) * 10
    If Opc123450 >= 0 AndAlso Opc123450 <= 4 Then
      Return Math.Round(Iznos, Opc123450)
    End If
    Return Iznos
  End Function

  Public Shared Function Zaokr5(ByVal wNum As Decimal) As Decimal
    If wNum < 0 Then Return -Zaokr5(-wNum)
    Dim iInt As Decimal
    iInt = Int(wNum)
    ' The fraction falls into one of three bands: 3.2 gives 3, 3.26 gives 3.5, and 3.8 gives 4.
    If CType(wNum - iInt, Double) <= 0.255 Then
      Zaokr5 = iInt
    ElseIf CType(wNum - iInt, Double) > 0.755 Then
      Zaokr5 = iInt + 1
    Else
      Zaokr5 = iInt + CDec(0.5)
    End If
  End Function

  Public Shared Function Zaokr(ByVal Iznos As Decimal, ByVal Opc As String) As Decimal
    If Opc = "5" Then Return Zaokr5(Iznos)
    If Opc = "M" Then Return Zaokr5_2dec(Iznos)
    If Opc = "10" Then Return Math.Round(Iznos / 10, 0) * 10
    If Opc.Trim() = "" OrElse Opc = "0" OrElse Opc = "1" OrElse Opc = "2" OrElse Opc = "3" OrElse Opc = "4" Then
      Dim iEdenBroj As Integer = Konv.TxtVoInt(Opc)
      Return Math.Round(Iznos, iEdenBroj)
    End If
    Return Iznos
  End Function

  Public Shared Function Zaokr5_2dec(ByVal wNum As Decimal) As Decimal
    If wNum < 0 Then Return -Zaokr5_2dec(-wNum)
    Dim iInt As Decimal
    ' Scaling by 10 applies the same bands to tenths: 1.234 becomes 12.34 with fraction 0.34, so
    ' the result is 1.25.
    iInt = Int(wNum * 10)
    If CType(wNum * 10 - iInt, Double) <= 0.255 Then
      Zaokr5_2dec = iInt / 10
    ElseIf CType(wNum * 10 - iInt, Double) > 0.755 Then
      Zaokr5_2dec = CDec(iInt / 10) + CDec(0.1)
    Else
      Zaokr5_2dec = (iInt / 10) + CDec(0.05)
    End If
  End Function

End Class
