Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Issue 23's second part: service work orders, vehicles and transport, loans and cheques, the code
''' tables of divisions. Each job is typed into its screen as a user does, saved and reopened from
''' the stand-in (seed/93-servis.sql).
''' </summary>
<Collection("WTrgP")>
Public Class ServisTests
    Private ReadOnly Sql As SqlStandIn
    Private ReadOnly Poraki As New List(Of String)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>Types Tekst into a field and moves on, so that its Validated handler takes it.</summary>
    Private Shared Sub Vnesi(ByVal Ekran As Form, ByVal Ime As String, ByVal Tekst As String)
        Dim Pole As Control = SqlStandIn.Kontrola(Ekran, Ime)
        Pole.Focus()
        Pole.Text = Tekst
        Ekran.SelectNextControl(Pole, True, True, True, True)
    End Sub

    Private Shared Sub Pritisni(ByVal Ekran As Form, ByVal Ime As String)
        CType(SqlStandIn.Kontrola(Ekran, Ime), Button).PerformClick()
    End Sub

    ''' <summary>The program's message "not entered, field, X" (resTek's strings).</summary>
    Private Shared Function Nevneseno(ByVal Pole As String) As String
        Dim Res As Object = SqlStandIn.ModPrv.GetField("resTek").GetValue(Nothing)
        Return String.Concat({"nevneseno", "pole", Pole}.Select(Function(k) CStr(CallByName(Res, "GetStrRob", CallType.Method, k))))
    End Function

    <Fact>
    Public Sub VidNaPrevozSeZacuvuvaIPovtornoOtvora()
        Dim Ime As String = Nothing
        Sql.VoEkran(Of WTrgP.MaskvidVozila)(Poraki, SqlStandIn.Meni("a-vnes_vidvozila"),
            Sub(m)
                Vnesi(m, "txtSifra", "VAN")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtIme", "Kombe")
                Pritisni(m, "cmdPotv")
                Vnesi(m, "txtSifra", "VAN")
                Ime = SqlStandIn.Kontrola(m, "txtIme").Text
            End Sub)
        ' Saved without a name first: the program's own message, nothing stored.
        Assert.Equal({Nevneseno("Ime")}, Poraki.Select(Function(p) p.Trim()).ToArray())
        Assert.Equal("Kombe", Ime)
        Assert.Single(Sql.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("EXEC SP_ZacuvajVidVozila")))
    End Sub
End Class
