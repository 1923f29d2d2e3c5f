''' <summary>
''' Kombo so sifrovnik (OpstTugaComboBox) pod imeto sto go koristat formite na Bridano.
''' </summary>
Public Class OpstBridanoComboBox
    Inherits OpstTugaComboBox

    Public Sub New(ByVal KojSifrovnik As String, ByVal DaliSortiran As Boolean, ByVal NasTip As OpstSifrovnik.KakovSifrovnikString, ByVal wPagackiPriVlez As Boolean)
        MyBase.New(KojSifrovnik, DaliSortiran, NasTip, wPagackiPriVlez)
    End Sub

End Class
