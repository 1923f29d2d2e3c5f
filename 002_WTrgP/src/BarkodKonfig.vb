''' <summary>
''' Konfiguracija na barkodovite za pecatenje etiketi (PecEtik): poleto KonfBarkod e samo
''' deklarirano i nikade ne se polni, pa klasata nema clenovi.
''' </summary>
Public Class BarkodKonfig
End Class
