Public Class UnvFont

  'smestuvanje novi karakteristiki na fontovi nad pooveke kontroli

  ' se dodava i smenuva sizePoints na fonta 
  Public Shared Sub ZgolFont(ByVal ctrlControl As Control, _
      ByVal wZgolSizePoints As Integer)
    ' The style is reset to Regular, so bold or italic is lost. A negative step shrinks the font,
    ' and a resulting size of 0 or less throws.
    ctrlControl.Font = New Drawing.Font(ctrlControl.Font.Name, _
          ctrlControl.Font.Size + wZgolSizePoints, _
          FontStyle.Regular)
  End Sub
  'postavuva font TekLat
  Public Shared Sub FontLatSet(ByVal ctrlControl As Control)
    ' Keeps the size but resets the style to Regular.
    ctrlControl.Font = New Drawing.Font(TekProm.fontTekLat, _
          ctrlControl.Font.Size, FontStyle.Regular)
  End Sub

End Class
