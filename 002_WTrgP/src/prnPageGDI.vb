''' <summary>
''' Strana za direktno pecatenje preku GDI kaj etiketite GS1 (PecEtikGS1): poleto pg e samo
''' deklarirano i nikade ne se polni, pa klasata nema clenovi.
''' </summary>
Public Class prnPageGDI
End Class
