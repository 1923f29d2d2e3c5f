' Maps menu option keys to display names and gates entry to menu actions by the current user's
' permission. MeniMapIme passes "-" and "" through unchanged, prefers the name from AltIm when it
' differs from the key, and otherwise reads the name from the menu resource. The shorter MeniAkt
' overloads fill missing arguments with Nothing and forward to the six-argument overload. Each
' Odnadvor routine fixes its option key, checks entry permission, then opens its screen with True
' as the second argument.
Partial Public Class MeniAktSite
    Public Shared Event Kraj As KrajEventHandler
    Private Shared PoslForm As Form
    Private Shared PecEtikPoNovo As String = ""
    Public Shared Function MeniMapIme(ByVal AktMoznost As String) As String
        If AktMoznost = "-" Then Return "-"
        If AktMoznost = "" Then Return ""
        Dim Sir As String = AltIm.NajdiOpcImeMeni(AktMoznost, True)
        ' An unchanged result means AltIm had no other name, so the lookup falls through to the
        ' resource.
        If Sir <> AktMoznost Then Return Sir
        Dim InitRes As ResN = ResNasi.ResMeniDaj()
        Return InitRes.GetStrRob(AktMoznost)
    End Function
    Public Shared Function MeniAkt(ByVal AktMoznost As String) As Form
        Return MeniAkt(AktMoznost, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Function
    Public Shared Function MeniAkt(ByVal AktMoznost As String, ByVal NekojParam As String) As Form
        Return MeniAkt(AktMoznost, NekojParam, Nothing, Nothing, Nothing, Nothing)
    End Function
    Public Shared Function MeniAkt(ByVal AktMoznost As String, ByVal NekojParam As String, ByVal NekojParam2 As String, ByVal NekojParam3 As String, ByVal NekojForm As Form) As Form
        Return MeniAkt(AktMoznost, NekojParam, NekojParam2, NekojParam3, NekojForm, Nothing)
    End Function
    Public Shared Sub MaskArtOdnadvor()
        Dim AktMoznost = "a-katart"
        If Not ProveriDozvVlez(AktMoznost) Then Return
        Artikl(AktMoznost, True)
    End Sub
    Public Shared Sub MaskKomOdnadvor()
        Dim AktMoznost = "a-komint"
        If Not ProveriDozvVlez(AktMoznost) Then Return
        Komint(AktMoznost, True)
    End Sub
    Public Shared Sub MaskVozOdnadvor()
        Dim AktMoznost = "a-vozila"
        If Not ProveriDozvVlez(AktMoznost) Then Return
        Vozila(AktMoznost, True)
    End Sub
    Private Shared Function ProveriDozvVlez(ByVal AktMoznost As String) As Boolean
        If Not modPrv.TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Vleguvanje) Then
            Korisnik.JaviNeMoze()
            Return False
        End If
        ' These two options are refused whenever Zemi.OgraniciFinDok is "D", even if the user has
        ' the entry permission.
        If AktMoznost = "a-findok" OrElse AktMoznost = "a-gknal" Then
            If Zemi.OgraniciFinDok = "D" Then
                Korisnik.JaviNeMoze()
                Return False
            End If
        End If
        Return True
    End Function

End Class
