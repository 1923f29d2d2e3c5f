''' <summary>
''' Zaednicko za brzoto prebaruvanje (kopce End) vo pole za sifra: ja otvora listata na
''' sifrovnikot so vneseniot tekst kako pocetok, a izbranata sifra i ime gi vpisuva vo poleto i vo
''' opisot. Bez pole (na pr. od menito) izborot samo se obrabotuva vo PoIzbor.
''' </summary>
Public MustInherit Class NasPanelPopUpBrzPrebar

    Private bVoForma As Form
    Private bPole As Control
    Private bOpisPole As Control

    Protected Sub New(ByVal VoForma As Form, ByVal Pole As Control, ByVal OpisPole As Control)
        bVoForma = VoForma
        bPole = Pole
        bOpisPole = OpisPole
    End Sub

    Protected MustOverride Function KojSifrovnik() As String

    ''' <summary>
    ''' Po izbor na sifra; izvedenite klasi dodavaat sto ke prikazat (na pr. saldo).
    ''' </summary>
    Protected Overridable Sub PoIzbor(ByVal Sifra As String, ByVal Ime As String)
    End Sub

    Public Sub Aktiviraj()
        Dim wSifra As String = ""
        Dim wIme As String = ""
        If bPole IsNot Nothing Then wSifra = bPole.Text
        If Not TugaSifra.ListajSifri(KojSifrovnik(), wSifra, wIme) Then Return
        wSifra = Konv.ObjVoStr(wSifra).Trim
        wIme = Konv.ObjVoStr(wIme).Trim
        If bPole IsNot Nothing Then
            bPole.Text = wSifra
            bPole.Focus()
        End If
        If bOpisPole IsNot Nothing Then bOpisPole.Text = wIme
        PoIzbor(wSifra, wIme)
        If bVoForma IsNot Nothing Then bVoForma.Activate()
    End Sub

End Class
