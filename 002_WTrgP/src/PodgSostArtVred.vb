' Shows, for one article and a date range, the stock quantity, price and value per organisational
' unit that the stored procedure sp_lanvenex_site_oe_vred returns, followed by a totals row. The
' header fields drive the query: their Validated handlers call PrikSostUslovno, which uses the
' pBese* fields to skip repeats. It then calls PrikSost, which builds the accepted unit list,
' filters the reader rows and fills lstStavki. Focus handlers keep bGridAktiven up to date so the
' base form knows whether the grid or the header has focus. F7 opens a per-unit stock dialog, and
' F4 opens the article card for the unit in the current grid row.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient


Public Class PodgSostArtVred
    Inherits PodgOpst


    ''' <summary>
    ''' True while one of the grid cell editors has focus (set by Pole_Enter1) and False when a
    ''' header field or button has it (set by Pole_Enter); MozePreviewNavig returns its negation.
    ''' </summary>
    Dim bGridAktiven As Boolean = False


    ' Promenlivi
    Dim cPrivFilt As PrivFilt
    ''' <summary>
    ''' Read once when the form is constructed; any value other than "D" makes DrugoLoad restrict or
    ''' default the unit and group fields.
    ''' </summary>
    Dim bSostArtSiteProdMoze As String = TekParam.ZemiStr("SostArtSiteProdMoze")

    ''' <summary>
    ''' Trimmed unit, group and article from the last query run by PrikSostUslovno, which skips the
    ''' query when none of the three changed; pBeseSifArt is reset when the article is cleared, so
    ''' re-entering the same article queries again.
    ''' </summary>
    Dim pBeseOrgEd As String = ""
    Dim pBeseGrOrgEd As String = ""
    Dim pBeseSifArt As String = ""


    Dim KakvaCena As String


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function ImaDirPecati() As Boolean
        ' Direct printing is offered only when the NabavniCeni privilege check does not return
        ' "N"; the same check hides the price columns in NacrtajEkran.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            Return False
        Else
            Return True
        End If
    End Function


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)



        NovContainer(Me.pnlLev)

        DodPoleOpisMe("p-OE", 3, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, Me.lblGrOrgEd, Me.txtGrOrgEd, Me.lblImeGrOrgEd, 15)
        DodPoleOpisMe("p-art", 6, Me.lblSifArt, Me.txtSifArt, Me.lblImeArt, 20)
        DodPoleMe("m-datod", 9, Me.lblDatumOd, Me.txtDatum_Od)
        DodPoleMe("p-DatumDo", 9, Me.lblDatumDo, Me.txtDatum_Do)

        Dim fNum As New Font(TekProm.fontTekNum, 10.0!)
        Dim fTek As New Font(TekProm.fontTek, 10.0!)

        ' The grid's top is taken from txtSifArt, so the header fields are laid out first.
        lstStavki = New NasLstEd("sost", 10, Me.txtSifArt.Top + 80, 250, 290, Nothing, False, fNum, fTek)
        With lstStavki
            .PocniCrtanje()


            .DodajKolona("orged", "OE", txtStOe, 33, False, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtStKolic, 69, False, Nothing)
            ' Without the NabavniCeni privilege the price, tax description and value columns are
            ' still created, but with width 0, so the eight-position row arrays built in PrikSost
            ' keep the same layout.
            If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
                .DodajKolona("cena", resTek.GetStrRob("tekcena"), txtStCena, 0, False, Nothing)
                .DodajKolona("opisc", resTek.GetStrRob("mp-So_danok"), txtStOpisCena, 0, False, Nothing)
                .DodajKolona("vred", resTek.GetStrRob("sto"), txtStVred, 0, False, Nothing)
            Else
                .DodajKolona("cena", resTek.GetStrRob("tekcena"), txtStCena, 102, False, Nothing)
                .DodajKolona("opisc", resTek.GetStrRob("mp-So_danok"), txtStOpisCena, 69, False, Nothing)
                .DodajKolona("vred", resTek.GetStrRob("sto"), txtStVred, 83, False, Nothing)
            End If
            .DodajKolona("imeoe", resTek.GetStrRob("m-ImeOE"), txtStImeOE, 190, True, Nothing)
            .DodajKolona("prodKolic", resTek.GetStrRob("p-kolicina-prod"), txtProdKolic, 89, True, Nothing)
            .DodajKolona("prodVred", resTek.GetStrRob("sto"), txtProdVred, 85, True, Nothing)


            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtStOe, Me.txtStKolic, Me.txtStCena, Me.txtStOpisCena, Me.txtStVred, Me.txtStImeOE, Me.txtProdKolic, Me.txtProdVred})
        Me.lstStavki.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right

        DodajHandleri()


        NovContainer(Me.pnlDesen)

        DefContainer()

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtGrOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler cmdPrikazi.Enter, AddressOf Pole_Enter
        AddHandler cmdKraj.Enter, AddressOf Pole_Enter
        AddHandler cmdDodatni.Enter, AddressOf Pole_Enter


        ' Only these five grid cell editors mark the grid as active; the name and sales column
        ' editors get no Enter handler and leave bGridAktiven unchanged.
        AddHandler txtStOe.Enter, AddressOf Pole_Enter1
        AddHandler txtStKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtStCena.Enter, AddressOf Pole_Enter1
        AddHandler txtStVred.Enter, AddressOf Pole_Enter1
        AddHandler txtStOpisCena.Enter, AddressOf Pole_Enter1
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.txtDatum_Od.Value = DatVre.PrvDatumMesec(Today.Date)

        Me.Width += 350
        Me.Height += 100

        ' Tab skips the grid cell editors, so keyboard movement stays among the header fields.
        Me.txtStOe.TabStop = False
        Me.txtStKolic.TabStop = False
        Me.txtStCena.TabStop = False
        Me.txtStOpisCena.TabStop = False
        Me.txtStVred.TabStop = False

        Me.ActiveControl = Me.txtOrgEd

        Me.grpKadePrikazi.Visible = False

        ' Unless all units are allowed, the fields are restricted in priority order. A configured
        ' group fills and locks the group field and also locks the unit field without changing it.
        ' Otherwise an imposed unit fills and locks both fields. Otherwise only defaults are
        ' filled, with unit "1" when neither a default unit nor a default group is set.
        If bSostArtSiteProdMoze <> "D" Then
            ' vo ovaa varijanta moze samo na dadeniot objekt
            If Zemi.ZemiKonfig("OgrSostArtGrOrg").Trim() <> "" Then
                txtOrgEd.ReadOnly = True
                txtGrOrgEd.Text = Zemi.ZemiKonfig("OgrSostArtGrOrg").Trim()
                txtGrOrgEd.ReadOnly = True
            ElseIf Zemi.OgraniciSamoNaOrgedIzv <> "" Then
                txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
                txtOrgEd.ReadOnly = True
                txtGrOrgEd.ReadOnly = True
            Else
                If TekParam.DefOrg <> "" Then
                    txtOrgEd.Text = TekParam.DefOrg
                ElseIf TekParam.DefGrOrg <> "" Then
                    txtGrOrgEd.Text = TekParam.DefGrOrg
                Else
                    txtOrgEd.Text = "1"
                End If
            End If
        End If

        PostaviPrivFilt()

        Me.txtSifArt.VoForma = Me
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifArt
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        PrikSostUslovno(False)
    End Sub
    Protected Overrides Sub IzvrsiDirPec()
        DirektnoPecati()
    End Sub

    ''' <summary>
    ''' A blank article empties the list and forgets the last article, and an unchanged unit, group
    ''' and article skips the query. When DaliJaviPoraka is True a wait message is shown, and
    ''' DoEvents lets it paint before the query blocks. Dates are not part of the comparison.
    ''' </summary>
    Private Sub PrikSostUslovno(ByVal DaliJaviPoraka As Boolean)

        If txtSifArt.Text.Trim() = "" Then
            BlanPolinja()
            pBeseSifArt = ""
            Exit Sub
        End If
        If txtOrgEd.Text.Trim() = pBeseOrgEd _
                    And txtGrOrgEd.Text.Trim() = pBeseGrOrgEd _
                    And txtSifArt.Text.Trim() = pBeseSifArt Then
            Exit Sub
        End If


        pBeseOrgEd = txtOrgEd.Text.Trim
        pBeseGrOrgEd = txtGrOrgEd.Text.Trim
        pBeseSifArt = txtSifArt.Text.Trim

        If DaliJaviPoraka Then
            PorakaCekaj.Javi()
            Application.DoEvents()
        End If

        PrikSost()

        If DaliJaviPoraka Then
            PorakaCekaj.Brisi()
        End If

    End Sub

    ''' <summary>
    ''' Builds the list of accepted unit codes and runs the stored procedure for the article and
    ''' dates. It adds one grid row per accepted reader row, then a "Vk" totals row and an empty
    ''' row.
    ''' </summary>
    Private Sub PrikSost()

        Dim bRedicaDodadena As Boolean
        Dim dVlez, dIzlez, dCena As Decimal

        Dim dVkVlez As Decimal = 0
        Dim dVkIzlez As Decimal = 0
        Dim dProdKol As Decimal = 0
        Dim dProdVred As Decimal = 0
        Dim dVkProdVred As Decimal = 0
        Dim d As Decimal
        Dim s As String
        Dim i, eUBound As Integer
        Dim cm As New SqlCommand
        Dim dt As SqlDataReader
        Dim arrVlez As String()
        Dim sCena As String
        Dim pp As String
        Dim arrIzlez As String()
        Dim arrGrOrgEd() As String = Nothing
        Dim eGreska As Greski

        ' Group members come first; if the group cannot be loaded the array stays Nothing, and
        ' only the single unit, if any, is used.
        If txtGrOrgEd.Text <> "" Then
            Dim PodatGOE As New BazaGrOrg
            With PodatGOE
                If .Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, eGreska) Then
                    arrGrOrgEd = .OrgEdinici
                End If
            End With
        End If
        ' The single unit goes after the group members: with group units {"2","5"} and unit "7",
        ' eUBound becomes 2, the array grows to three elements and "7" lands at index 2. With no
        ' group the array has a single element at index 0.
        If txtOrgEd.Text <> "" Then
            If arrGrOrgEd Is Nothing Then
                eUBound = 0
            Else
                eUBound = UBound(arrGrOrgEd) + 1
            End If
            ReDim Preserve arrGrOrgEd(eUBound)
            arrGrOrgEd(eUBound) = txtOrgEd.Text
        End If

        ' From here on eUBound holds the last valid index, which the filter loop below uses.
        If Not arrGrOrgEd Is Nothing Then
            eUBound = UBound(arrGrOrgEd)
        End If

        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lanvenex_site_oe_vred"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_art", txtSifArt.Text))
            .Parameters.Add(New SqlParameter("@Datum_Od", txtDatum_Od.Value))
            .Parameters.Add(New SqlParameter("@Datum_Do", txtDatum_Do.Value))
            dt = .ExecuteReader()
        End With


        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        While dt.Read

            bRedicaDodadena = False


            ' No unit and no group means every returned row is accepted; otherwise Sifra_oe must
            ' equal one of the codes exactly, found by linear search.
            If arrGrOrgEd Is Nothing Then
                bRedicaDodadena = True
            Else
                Dim vOEd As String = Convert.ToString(dt.Item("Sifra_oe"))

                For i = 0 To eUBound
                    If arrGrOrgEd(i) = vOEd Then
                        bRedicaDodadena = True
                        Exit For
                    End If
                Next
            End If

            If bRedicaDodadena Then

                dVlez = Convert.ToDecimal(dt.Item("vlez"))
                dIzlez = Convert.ToDecimal(dt.Item("izlez"))

                dCena = Convert.ToDecimal(dt.Item("cena"))
                dProdKol = Konv.ObjVoDec(dt.Item("prodKolic"))
                dProdVred = Konv.ObjVoDec(dt.Item("prodVred"))


                ' Stock on hand is vlez minus izlez: vlez 10, izlez 4 and cena 2.5 give quantity 6
                ' and, unless KrijNabc is "D", value 15. Totals are added before the exclusion
                ' check below, so an excluded unit still counts in the totals row.
                dVkVlez += (dVlez - dIzlez)
                dVkIzlez += dProdKol
                dVkProdVred += dProdVred


                ' When KrijNabc is "D", the price and value cells are left empty on every row.
                If TekParam.KrijNabc = "D" Then
                    sCena = "" : pp = ""
                Else
                    sCena = Convert.ToString(dCena) : pp = Convert.ToString((dVlez - dIzlez) * dCena)
                End If

                ' d is a Decimal local, so it starts at 0; it collects the row values shown in the
                ' totals row.
                d += Konv.ObjVoDec(pp)
                s = Convert.ToString(dt.Item("Sifra_oe")).Trim


                ' Rows for the unit in IsklOrgEdSostArt are not shown. The eight positions match
                ' the eight columns added in NacrtajEkran.
                If s <> TekParam.IsklOrgEdSostArt Then
                    ReDim arrIzlez(7) : arrIzlez(0) = s : arrIzlez(1) = Convert.ToString((dVlez - dIzlez)) : arrIzlez(2) = sCena : arrIzlez(3) = dt("DanCena").ToString
                    arrIzlez(4) = pp : arrIzlez(5) = Convert.ToString(dt.Item("ImeOrg")) : arrIzlez(6) = Konv.ObjVoStr(dt.Item("prodKolic")) : arrIzlez(7) = Konv.ObjVoStr(dt.Item("prodVred")) : arrVlez = arrIzlez : lstStavki.DodajRedica(arrVlez)
                End If

            End If
        End While

        ' The reader is closed before the next command can use the shared connection cn.
        dt.Close()

        ' The totals row holds total stock quantity, summed values, summed sales quantity and
        ' summed sales value, with blank price and tax cells. Its unit cell "Vk" is not numeric,
        ' so F4 ignores it.
        ReDim arrIzlez(7) : arrIzlez(0) = "Vk" : arrIzlez(1) = Convert.ToString(dVkVlez) : arrIzlez(2) = "" : arrIzlez(3) = "" : arrIzlez(4) = Konv.ObjVoStr(d) : arrIzlez(5) = "" : arrIzlez(6) = Konv.ObjVoStr(dVkIzlez) : arrIzlez(7) = Konv.ObjVoStr(dVkProdVred) : arrVlez = arrIzlez : lstStavki.DodajRedica(arrVlez)
        lstStavki.DodajRedica()

        ' Finishing without focus keeps the cursor in the header, and the article text is selected
        ' for the next entry.
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

        Me.txtSifArt.SelectAll()

    End Sub

    Private Sub BlanPolinja()
        lstStavki.BrisiListaImaPrazenRed()
    End Sub


    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        PrikSostUslovno(True)
    End Sub
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        PrikSostUslovno(True)
    End Sub
    ''' <summary>
    ''' Date changes call PrikSost directly, so they always re-query, even with a blank article, and
    ''' leave the pBese* cache unchanged.
    ''' </summary>
    Private Sub txtDatum_Od_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Od.Validated
        PrikSost()
    End Sub
    Private Sub txtDatum_Do_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Do.Validated
        PrikSost()
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-katart", "a-pregart", "a-kartart", "a-tekzal", "a-ispfakt", "a-kalk", "h-MF4"}
    End Function

    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        PrikSostUslovno(True)
    End Sub

    Private Sub PodgSostArt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim sifOe As String

        Select Case e.KeyCode
            Case Keys.F7
                PrikSiteOeZaliha(sender, Nothing)

                e.Handled = True

            Case Keys.F4
                Dim PocDatKartUcMes As String = Zemi.PocDatKartEkr
                Dim sKartEkr As String = "E"
                ' The card screen mode is "E" unless the screen default is "D" or the default card
                ' mask is "E"; either of those gives "G".
                If TekParam.EkranDef = "D" Then
                    sKartEkr = "G"
                ElseIf Zemi.DefKartEkrMaska = "E" Then
                    sKartEkr = "G"
                End If

                ' The unit comes from the grid's current unit cell. Only numeric codes open the
                ' card, so the "Vk" totals row and empty rows do nothing.
                sifOe = Me.txtStOe.Text

                If IsNumeric(sifOe) = True Then
                    With Me.txtSifArt
                        IzvMater.KarticaArt(sKartEkr, sifOe, .Text, "", PocDatKartUcMes, "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
                    End With
                End If
                e.Handled = True

        End Select
    End Sub

    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        With txtSifArt
            Dim SifArt As String = .Text.Trim
            ' With no article, F7 only beeps.
            If SifArt = "" Then
                Beep() : Exit Sub
            End If

            Dim ImeArt As String = lblImeArt.Text.Trim
            Dim frPrikSiteOeZal As New PrikZalSiteOe(SifArt, ImeArt)
            ' The dialog is modal and is disposed as soon as it closes.
            frPrikSiteOeZal.ShowDialog()
            frPrikSiteOeZal.Dispose()

        End With
    End Sub
    Private Sub DirektnoPecati()
        ' Direct printing passes only the article code, not the units or dates shown in the grid.
        IzvMater.SostArt("E", txtSifArt.Text.Trim)
    End Sub


#Region " PrivFilt "

    ''' <summary>
    ''' The filter name is set on the article field before the filter object is resolved for this
    ''' form and attached.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtSifArt.PrivFiltIme = PrivFilt.IminjaPrivil.Artikl
        cPrivFilt = New PrivFilt()
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
        txtSifArt.PrivFiltObjekt = cPrivFilt

    End Sub

#End Region

End Class
