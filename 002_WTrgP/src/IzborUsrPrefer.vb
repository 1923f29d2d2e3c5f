''' <summary>
''' Meni za korisnickite postavki na podgotovkata (UsrPrefer): zacuvaj gi tekovnite vrednosti na
''' poleto, vcitaj gi zacuvanite ili vrati gi na pocetni. Se otvora pod kopceto na formata.
''' </summary>
Public Class IzborUsrPrefer

    Private bVoForma As Form
    Private bKojaPodg As String

    Public Sub ZemiIzborUserPref(ByVal Kopce As Control, ByVal Pozicija As Point, ByVal VoForma As Form, ByVal KojaPodg As String)
        bVoForma = VoForma
        bKojaPodg = KojaPodg

        Dim Meni As New ContextMenuStrip
        Meni.Items.Add(resTek.GetStrRob("zacuvaj-pref"), Nothing, AddressOf Zacuvaj_Click)
        Meni.Items.Add(resTek.GetStrRob("vcitaj-pref"), Nothing, AddressOf Vcitaj_Click)
        If TypeOf VoForma Is PodgOpst Then
            Meni.Items.Add(resTek.GetStrRob("pocetni-pref"), Nothing, AddressOf Pocetni_Click)
        End If
        Meni.Show(Kopce, Pozicija)
    End Sub

    Private Sub Zacuvaj_Click(ByVal sender As Object, ByVal e As EventArgs)
        UsrPrefer.WriteUserPref(bVoForma, bKojaPodg)
    End Sub

    Private Sub Vcitaj_Click(ByVal sender As Object, ByVal e As EventArgs)
        UsrPrefer.GetUserPref(bVoForma, bKojaPodg)
    End Sub

    Private Sub Pocetni_Click(ByVal sender As Object, ByVal e As EventArgs)
        UsrPrefer.DefPostavi(CType(bVoForma, PodgOpst), bKojaPodg)
    End Sub

End Class
