''' <summary>
''' Stavka od nalogot za glavna kniga (GStavUI) kako objekt, za da moze nizata stavki da se
''' podredi po reden broj vo nalogot (PodrPoRbr1).
''' </summary>
Public Class clGStavUI
    Public Stavki As GStavUI

    Public Shared ReadOnly PodrPoRbr1 As IComparer = New PodrPoRbr
End Class
