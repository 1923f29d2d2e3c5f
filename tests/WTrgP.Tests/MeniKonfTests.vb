Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The submenus that MeniDef.vb defines outside its built-in menus, put under the
''' built-in top menus by the KonfMeni rows of seed/98zl-konfmeni.sql, which the program applies at
''' login (MeniParam.ZemiOdKonfig).
''' </summary>
<Collection("WTrgP")>
Public Class MeniKonfTests
    Private ReadOnly Sql As SqlStandIn

    ''' <summary>The header codes of the 76 submenus that no built-in menu, tile box or toolbar holds.</summary>
    Private Shared ReadOnly Dodatni() As String = ("a-plan a-proiz a-prodmestgrp a-ambalaza a-korisnici a-fittab a-nar_pvoisp " &
        "a-mcengrorg a-prodceni a-kamati a-razlprod a-dnevnik a-tros_naplata a-pregledi_amb a-sled_narac a-cekovi " &
        "a-izvestai_pp a-kafana a-nalozi_stranstvo a-uprav-ispor a-vidvozila a-cen_artper a-cen_komper a-izv_kons " &
        "a-fin_odb a-cen_dobkomper a-manag_rep a-ev_kontrbr a-rabceniplan a-zb-fakt a-uprav-komerc-usl a-izv-Nestle " &
        "a-uprav-ispor-ispor a-fabr-gradsko a-mesobr a-evid_poboigol a-servis a-uprav-narac a-malopr a-evserbr a-whm " &
        "a-mlek a-zv_izvrealiz a-whmmagdef a-kreditiev a-uslpokomint a-kartkor_jalvarex a-cenpokomintdog a-trosok " &
        "a-kartkor_sos a-ruti a-uslkom_grp_art a-evvoz a-pec_labeli2 a-komlimit a-sledproekti a-spec-mat-amb " &
        "a-raspr-komintpat a-merchandise a-period_cenovnici a-sm-artpom a-sm-kompom a-sm-orgpom a-gr_anal_konta " &
        "a-nabcena_plan a-sm-upmal a-evid-proiz a-odob_zadol a-proizf a-plan-gener a-pog-knig a-elek-labeli " &
        "a-pog-knig-mat a-mpresm-nabcen a-servis-zemjod a-stocarstvo").Split(" "c)

    Public Sub New(ByVal Fixture As SqlStandIn)
        Sql = Fixture
    End Sub

    ''' <summary>The menu items under Meni, at every depth.</summary>
    Private Shared Function SiteStavki(ByVal Meni As Menu) As List(Of WTrgP.MeniMdiOpcija)
        Dim Stavki As New List(Of WTrgP.MeniMdiOpcija)
        For Each m As MenuItem In Meni.MenuItems
            If TypeOf m Is WTrgP.MeniMdiOpcija Then Stavki.Add(CType(m, WTrgP.MeniMdiOpcija))
            Stavki.AddRange(SiteStavki(m))
        Next
        Return Stavki
    End Function

    <Fact>
    Public Sub GlavnotoMeniGiDrziDodatniteMenijaISekojaStavkaOtvoraEkran()
        Dim Podmenija As New List(Of String), Ekrani As New List(Of String), Poraki As New List(Of String)
        Dim Glaven As Boolean = Sql.Zapocni("", "", Sub(f) SqlStandIn.VnesiNajava(f, "operator", "lozinka"),
            Sub(g)
                ' Each submenu stands in the menus as its "header+" item holding its entries.
                Podmenija.AddRange(SiteStavki(g.Menu).Where(Function(m) m.KodOpcija.EndsWith("+") AndAlso m.MenuItems.Count > 0 AndAlso m.Text.Trim() <> "").
                                   Select(Function(m) m.KodOpcija.TrimEnd("+"c)))
                ' Production: the monthly article plan, chosen in the planning submenu under its top
                ' menu as a user clicks it.
                Dim Plan As MenuItem = SiteStavki(g.Menu).FirstOrDefault(Function(m) m.KodOpcija = "a-plan+")
                If Plan Is Nothing Then Return
                Dim Stavka As MenuItem = SiteStavki(Plan).First(Function(m) m.KodOpcija = "a-plan-az")
                Using Tajmer As New Timer With {.Interval = 200}
                    AddHandler Tajmer.Tick, Sub()
                                                For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible AndAlso Not o.IsMdiChild AndAlso o IsNot g).ToList()
                                                    Poraki.Add(SqlStandIn.TekstNaPoraka(f))
                                                    f.Close()
                                                Next
                                            End Sub
                    Tajmer.Start()
                    Stavka.PerformClick()
                    Application.DoEvents()
                End Using
                Ekrani.AddRange(g.MdiChildren.Select(Function(f) f.GetType().Name))
            End Sub)

        Assert.True(Glaven)
        Assert.Empty(Dodatni.Except(Podmenija))
        Assert.Contains("MaskPlanAz", Ekrani)
        Assert.Empty(Poraki)
    End Sub
End Class
