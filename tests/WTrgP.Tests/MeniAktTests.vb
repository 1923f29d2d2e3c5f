Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Every action code of the menus MeniDef builds, run through MeniAktSite.MeniAkt in the main
''' window after the program's own login: each opens its screen, except the codes README.md lists
''' under "Menu codes without a screen". MENIAKT_KODOVI (codes separated by blanks, quotes allowed)
''' limits the walk to those codes.
''' </summary>
<Collection("WTrgP")>
Public Class MeniAktTests
    Private ReadOnly Sql As SqlStandIn

    ' README.md, "Menu codes without a screen", less a-password, a-tekopc, a-about and a-prod, whose
    ' modal dialogs (a-prod: the operator's login) count as their screens. a-kraj and a-logoff-on
    ' close the main window, so they are not run here.
    Private Shared ReadOnly BezEkran() As String = {"a-kraj", "a-logoff-on", "a-akt-levo", "a-pomos",
        "a-preg_katlisti", "a-rand_plan_GR", "a-marza_devkalk", "a-magzapprerab",
        "a-dozvorgart"} ' refused while Konfig's Tip_DozvOrgArt is empty

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>The items (not the headers) of MeniDef's menu, tile and toolbar arrays, once each.</summary>
    Private Shared Function KodoviOdMeniDef() As List(Of String)
        Dim Kodovi As New List(Of String)
        For Each p As FieldInfo In GetType(WTrgP.MeniDef).GetFields(BindingFlags.Static Or BindingFlags.NonPublic)
            Dim Niza = TryCast(p.GetValue(Nothing), String())
            If Niza Is Nothing OrElse p.Name.Contains("Sliki") Then Continue For
            Kodovi.AddRange(Niza.Skip(If(p.Name.StartsWith("Tool"), 0, 1)).Where(Function(k) k IsNot Nothing AndAlso k.StartsWith("a-") AndAlso Not k.EndsWith("+")))
        Next
        Dim Izbrani As String = Environment.GetEnvironmentVariable("MENIAKT_KODOVI")
        If Izbrani IsNot Nothing Then Kodovi = Kodovi.Intersect(Izbrani.Replace("""", " ").Split({" "c, vbLf(0), vbTab(0), ","c}, StringSplitOptions.RemoveEmptyEntries)).ToList()
        Return Kodovi.Distinct().Where(Function(k) k <> "a-kraj" AndAlso k <> "a-logoff-on").ToList()
    End Function

    ''' <summary>A message of the program (MsgOpst, MsgKraj, …) or of MessageBox, with its text.</summary>
    Private Shared Function Poraka(ByVal f As Form) As String
        If f.GetType().Name = "MessageBoxForm" Then Return SqlStandIn.TekstNaPoraka(f)
        If Not f.GetType().Name.StartsWith("Msg") Then Return Nothing
        Dim Tekstovi As New List(Of String)
        Dim Sobiraj As Action(Of Control) = Sub(c)
                                                 If c.Text <> "" Then Tekstovi.Add(c.Text)
                                                 For Each d As Control In c.Controls : Sobiraj(d) : Next
                                             End Sub
        Sobiraj(f)
        Return String.Join(" | ", Tekstovi)
    End Function

    <Fact>
    Public Sub SekojKodOdMeniDefOtvoraEkran()
        Dim Greski As New List(Of String), Otvoreni As Integer, Kodovi As List(Of String) = Nothing
        Dim Dijalozi As New List(Of String), Poraki As New List(Of String), Pred As New List(Of Form), Zatvoram As Boolean
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                Kodovi = KodoviOdMeniDef()
                Dim Greska As Exception = Nothing
                Dim Fati As Threading.ThreadExceptionEventHandler = Sub(s, e) Greska = e.Exception
                AddHandler Application.ThreadException, Fati
                ' Closes each window a code opens outside the main window (a dialog or a message),
                ' also while it is modal; while its screen closes, a question is answered yes.
                Dim Tajmer As New Timer With {.Interval = 300}
                AddHandler Tajmer.Tick, Sub()
                                            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible AndAlso Not o.IsMdiChild AndAlso Not Pred.Contains(o)).ToList()
                                                Dim Tekst As String = Poraka(f)
                                                If Zatvoram AndAlso Tekst IsNot Nothing Then f.DialogResult = DialogResult.Yes : Continue For
                                                If Tekst Is Nothing Then Dijalozi.Add(f.GetType().Name) Else Poraki.Add(Tekst)
                                                f.Close()
                                            Next
                                        End Sub
                Tajmer.Start()
                For Each Kod As String In Kodovi
                    Pred = Application.OpenForms.Cast(Of Form)().ToList()
                    Greska = Nothing : Dijalozi.Clear() : Poraki.Clear()
                    Dim Vraten As Form = Nothing
                    Try
                        Vraten = WTrgP.MeniAktSite.MeniAkt(Kod)
                        Application.DoEvents()
                    Catch ex As Exception
                        Greska = ex
                    End Try
                    Dim Novi As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) Not Pred.Contains(f) AndAlso Poraka(f) Is Nothing).ToList()
                    Dim Otvori As Boolean = Vraten IsNot Nothing OrElse Novi.Count > 0 OrElse Dijalozi.Count > 0
                    If Otvori Then Otvoreni += 1
                    If Otvori = BezEkran.Contains(Kod) OrElse Greska IsNot Nothing Then
                        Greski.Add(Kod & If(Otvori, " opened " & String.Join(",", Novi.Select(Function(f) f.GetType().Name).Concat(Dijalozi)), " opened nothing") &
                                   If(Greska Is Nothing, "", ": " & Greska.GetType().Name & " " & Greska.Message.Replace(vbLf, " ") & " " & Greska.ToString().Split({vbLf(0)}).FirstOrDefault(Function(r) r.Contains(" WTrgP.")).Trim()) &
                                   If(Poraki.Count = 0, "", " [" & String.Join("; ", Poraki) & "]"))
                    End If
                    Zatvoram = True
                    For Each o As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not Pred.Contains(f)).ToList()
                        o.Close()
                        o.Dispose()
                    Next
                    Application.DoEvents()
                    Zatvoram = False
                Next
                Tajmer.Dispose()
                RemoveHandler Application.ThreadException, Fati
            End Sub, 3600)

        Assert.True(Glaven)
        Assert.True(Greski.Count = 0, Otvoreni & " of " & Kodovi.Count & " codes opened a screen; failing:" & vbLf & String.Join(vbLf, Greski))
    End Sub
End Class
