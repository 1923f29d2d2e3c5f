''' <summary>
''' Holds one shared MarzaTipPresm setting, which MapMarzaTipPresm sets from an integer: 1 becomes
''' OdNabavna, and any other value, including 0 or negatives, becomes Orig.
''' </summary>
Public Class SmCen
    Public Enum MarzaTipPresm As Integer
        Orig = 0
        OdNabavna = 1
    End Enum

    Public Shared SmMarzaTipPresmSpec As MarzaTipPresm


    Public Shared Sub MapMarzaTipPresm(ByVal wMarzaTipPresmSpec As Integer)
        If wMarzaTipPresmSpec = 1 Then
            SmMarzaTipPresmSpec = MarzaTipPresm.OdNabavna
        Else
            SmMarzaTipPresmSpec = MarzaTipPresm.Orig
        End If
    End Sub

End Class
