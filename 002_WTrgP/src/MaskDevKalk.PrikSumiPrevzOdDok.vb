' Drives part of a calculation form: switching between its tabs, editing the customs and tariff
' fields of the item grid, and working out row and document amounts. It also handles printing, the
' function-key shortcuts, quantity and package conversions, and importing the items of another
' document. Row values live in the lstStavki grid. IznosRed reads one row, and PrikSumi and
' PrikSumaStav build the displayed amounts from it. The D-prefixed detail fields write their
' values back into the grid with Stavi. PrevzOdDok loads a source document, copies it into
' MojDevKalk and then refreshes the form through MojDevKalk_DodeliOdObj. The flag bGridAktiven is
' shared between tab switching and the key handler and decides what each function key does.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Math
Imports WTrgP.rtnZelez

Partial Public Class MaskDevKalk
    Inherits MaskOpstSoTab

    ' *** PRATI VO ICAC
    ' *** PRATI VO ICAC

    ' *** DODADEN KON 010102
    ' *** DODADEN KON 010102

    ' *** KONTROLI KOI SE DODAVAAT NA ATR MASKATA

#Region "Kontroli"

#End Region

    ''' <summary>
    ''' Opens one tab for each entry of MojDevKalk.SiteFinDok that is not flagged Izbrisan, with the
    ''' state set to OdBaza, and fills each tab with six empty strings. When the array is Nothing,
    ''' no tab is opened. SiteFin and MojDevKalk.SiteFinDok are the same array, so one index i
    ''' serves both.
    ''' </summary>
    Protected Overrides Sub OtvoriAktivniTab()
        Dim i As Integer
        Dim MojTabFinD As MaskTabFinDok
        Dim SiteFin() As BazaFinDok = MojDevKalk.SiteFinDok
        If SiteFin Is Nothing Then Exit Sub
        For i = 0 To UBound(SiteFin)
            If Not SiteFin(i).Izbrisan Then
                MojTabFinD = CistoOtvoriNovTab(SiteFin(i), MojDevKalk.SiteFinDok(i).TipDevKalk, BazaOpstObj.FiksiraniSostojbi.OdBaza)
                MojTabFinD.MojTabFinDok_DodeliOdObj("", "", "", "", "", "")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pages 0 to 2 belong to the form itself, and any later index is a document tab. That tab
    ''' becomes TekovenFindok, the key is disabled and its first field gets focus.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        ' Mono raises SelectedIndexChanged already when the first page is added, before its fields are on the form.
        If Not Contains(txtSifOE) Then Exit Sub
        ' Every tab switch resets this flag, so the function keys take their non-grid meaning
        ' until the grid is entered again.
        bGridAktiven = False
        TekovenTab = MojTabCel.SelectedIndex
        TekovenFindok = Nothing
        If TekovenTab > 2 Then
            TekovenFindok = MojTabCel.SelectedTab
            DozvoliKluc(False)
            TekovenFindok.AktivirajPrvoPole()
        Else

            If TekovenTab = 0 Then
                PostaviPrvaKontrolaAktivna()

                ' On a return to the first page, with MarzaRedDali set to "D" and a defined
                ' object, the totals and margins are rebuilt so that edits made on other pages
                ' show up.
                If MarzaRedDali = "D" Then

                    If MojDevKalk.SostObj <> SostDataObj.Nedefiniran Then

                        ' The edited row is stored into its cells first, so that ProveriStavki,
                        ' PostaviSumaDev and ReKalkMarzi see the latest values.
                        lstStavki.SmestiVoKeliiTekovenRed()
                        ProveriStavki(True)
                        PostaviSumaDev()
                        ReKalkMarzi()
                    End If
                End If

            End If
        End If

    End Sub

#Region "PodNastani"

    Private Sub txtBrKalk_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKalk.Enter
        ' A number is proposed only when the current one reads below 1 and an organisational unit
        ' is filled in. A number already typed by the user is kept.
        If Konv.TxtVoInt(txtBrKalk.Text) < 1 And txtSifOE.Text <> "" Then
            txtBrKalk.Text = MojDevKalk.SledenBroj(cn)
        End If

    End Sub

#Region "CarKontroliNaTarife"

    ''' <summary>
    ''' Each D-prefixed field follows the same pattern: its value goes into the matching grid column
    ''' and is copied into the plain field of the same name.
    ''' </summary>
    Private Sub txtDCarBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDCarBroj.Validated
        lstStavki.Stavi("carbr", txtDCarBroj.Text)
        txtCarBroj.Text = txtDCarBroj.Text
    End Sub

    ''' <summary>
    ''' Runs the stored procedure sp_PodigniTarifa with the typed code and shows the returned
    ''' procosn value. Both the code and that percentage are then written to the grid columns ptar
    ''' and posn. IznosRed later reads posn for its calculations.
    ''' </summary>
    Private Sub txtDSifTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDSifTar.Validated
        Dim KomPod As SqlClient.SqlCommand
        Dim RedPod As SqlClient.SqlDataReader = Nothing

        ' The label is cleared first, so a code that is not found, or a failed query, leaves the
        ' percentage empty instead of keeping the one from the previous code.
        lblDPOsn.Text = ""
        Try
            KomPod = New SqlClient.SqlCommand
            With KomPod
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniTarifa"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", txtDSifTar.Text))
                RedPod = .ExecuteReader
            End With

            With RedPod
                ' With several rows the last percentage wins. With none, the label stays empty,
                ' and that empty value is written to the row below.
                While .Read
                    lblDPOsn.Text = Convert.ToString(.Item("procosn"))
                End While
                .Close()
            End With

        Catch ex As Exception
            ' RedPod is still Nothing if ExecuteReader itself failed. The inner Try swallows the
            ' failure of Close in that case, and execution continues to the writes below.
            Try
                MessageBox.Show(ex.Message)
                RedPod.Close()
            Catch
            End Try
        End Try
        ' These writes run on success and after an error alike, so the grid always receives the
        ' typed code.
        lstStavki.Stavi("ptar", txtDSifTar.Text)
        lstStavki.Stavi("posn", lblDPOsn.Text)
        txtSifTar.Text = txtDSifTar.Text
        txtPOsn.Text = lblDPOsn.Text

    End Sub

    Private Sub txtDTrPoCar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDTrPoCar.Validated
        lstStavki.Stavi("trpo", txtDTrPoCar.Text)
        txtTrPoCar.Text = txtDTrPoCar.Text
    End Sub

    Private Sub txtDTrPredCar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDTrPredCar.Validated
        lstStavki.Stavi("trpred", txtDTrPredCar.Text)
        txtTrPredCar.Text = txtDTrPredCar.Text
    End Sub

#End Region

    ''' <summary>
    ''' Always returns True, so leaving the field is never blocked. Unlike the ImamPrivrVrednost
    ''' handler below, it also fills the discount.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        NajdiRabat()
        PrikDodPolinja()
        Return True
    End Function

    ''' <summary>
    ''' A blank article clears the discount. For a filled article, a discount that reads as zero
    ''' takes the general value from txtGenUces, and a nonzero discount is kept.
    ''' </summary>
    Private Sub NajdiRabat()
        If txtSifArt.Text.Trim = "" Then

            txtUces.Text = ""
        Else
            If Konv.TxtVoDec(txtUces.Text.Trim) = 0 Then
                txtUces.Text = txtGenUces.Text
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the extra fields only and leaves the discount alone.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()

    End Sub

    ''' <summary>
    ''' On entering a grid row, that row's article drives the extra fields, with no change flagged.
    ''' The package count and the totals are then recomputed, and the sum is coloured when
    ''' MarzaRedDali is "D".
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica

        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()

        PresmPakuv()
        PrikSumi()
        If MarzaRedDali = "D" Then
            BojaMojaSuma()
        End If
    End Sub


    Private Sub lstNaimSt_VoNovaRedica(ByVal kojaredica As Integer) Handles lstNaimSt.VoNovaRedica

    End Sub

    ''' <summary>
    ''' Does nothing until CarNaimSt exists; otherwise the row's carbr becomes the current number
    ''' for DodeliNaimSt.
    ''' </summary>
    Private Sub lstNaim_VoNovaRedica(ByVal kojaredica As Integer) Handles lstNaim.VoNovaRedica
        If CarNaimSt Is Nothing Then
            Exit Sub
        End If
        TekCarBr = lstNaim.Pole("carbr")
        DodeliNaimSt(False)
    End Sub

#End Region

    ''' <summary>
    ''' Grid rows are numbered from 1 here. Each row's amount from IznosRed is already rounded to
    ''' bZaokrStavkaDok, and the sum is rounded again to bZaokrSumaDok. For example, rows of 10.004
    ''' and 10.004 with a row precision of 3 and a sum precision of 2 give 20.008, shown as 20.01.
    ''' With no rows the label shows a formatted zero.
    ''' </summary>
    Private Sub PrikSumi()
        Dim PodBr As Integer
        Dim i As Integer
        Dim TRedIzn, TRedDanok1, TRedDanok2, TRedDanok3, TRedDanok4, TRedDanok1Pop, TRedDanok2Pop As Decimal
        Dim RedIzn, RedDanok1, RedDanok2, RedDanok3, RedDanok4, RedDanok1Pop, RedDanok2Pop As Decimal
        PodBr = lstStavki.BrojNaRedici
        TRedIzn = 0
        TRedDanok2 = 0
        TRedDanok3 = 0
        TRedDanok1 = 0
        TRedDanok4 = 0
        TRedDanok1Pop = 0
        TRedDanok2Pop = 0
        For i = 1 To PodBr
            IznosRed(RedIzn, RedDanok2, RedDanok3, i, RedDanok1, RedDanok4, RedDanok1Pop, RedDanok2Pop)
            TRedIzn = TRedIzn + RedIzn
            TRedDanok2 = TRedDanok2 + RedDanok2
            TRedDanok3 = TRedDanok3 + RedDanok3
            TRedDanok1 = TRedDanok1 + RedDanok1
            TRedDanok4 = TRedDanok4 + RedDanok4
            TRedDanok1Pop = TRedDanok1Pop + RedDanok1Pop
            TRedDanok2Pop = TRedDanok2Pop + RedDanok2Pop
        Next
        TRedIzn = Round(TRedIzn, bZaokrSumaDok)
        TRedDanok2 = Round(TRedDanok2, bZaokrSumaDokInterna)

        TRedDanok1 = Round(TRedDanok1, 2)
        TRedDanok4 = Round(TRedDanok4, 2)
        TRedDanok1Pop = Round(TRedDanok1Pop, 2)
        TRedDanok2Pop = Round(TRedDanok2Pop, 2)

        lblNabVr.Text = TRedIzn.ToString(bSumaFormat)
    End Sub

    ''' <summary>
    ''' Uses the same formula as PrikSumi, but only for the row the cursor is on, and shows the
    ''' result in its own label.
    ''' </summary>
    Private Sub PrikSumaStav()
        Dim PodBr As Integer
        Dim RedIzn, RedDanok1, RedDanok2, RedDanok3, RedDanok4, RedDanok1Pop, RedDanok2Pop As Decimal
        Dim TStavkaIzn As Decimal = 0
        PodBr = lstStavki.TekovnaRedica
        IznosRed(RedIzn, RedDanok2, RedDanok3, PodBr, RedDanok1, RedDanok4, RedDanok1Pop, RedDanok2Pop)
        TStavkaIzn = Round(RedIzn, bZaokrSumaDok)
        lblNabVrStav.Text = TStavkaIzn.ToString(bSumaFormat)

    End Sub
    ''' <summary>
    ''' Computes one row's amounts from its columns uces, posn, kolic, devcena and prodcena. Blank
    ''' cells count as 0. Non-blank cells go through Convert.ToDecimal with the current culture, so
    ''' text that is not a number raises a FormatException.
    ''' </summary>
    Private Sub IznosRed(ByRef NabIznos As Decimal, ByRef MagIznos As Decimal, ByRef MagIznosDan As Decimal, ByVal KojRed As Integer, ByRef Danok1 As Decimal, ByRef Danok2 As Decimal, ByRef PDanok1 As Decimal, ByRef PDanok2 As Decimal)
        Dim Podatoci As String
        Dim OsnProc, Popust1, Popust2, Popust3, Popust4, RedVAmortPend, RedVDanZDodPend As Decimal
        Dim ValutNIznos, OsnDanProc, OsnPD As Decimal

        ' uces
        Podatoci = lstStavki.Pole("uces", KojRed)
        If Podatoci.Trim = "" Then
            Popust1 = 0
        Else
            Popust1 = Convert.ToDecimal(Podatoci)
        End If

        ' posn
        Podatoci = lstStavki.Pole("posn", KojRed)
        If Podatoci.Trim = "" Then
            OsnDanProc = 0
        Else
            OsnDanProc = Convert.ToDecimal(Podatoci)
        End If

        OsnPD = 1 + (OsnDanProc / 100)
        ' With OsnProc fixed at 1, the divisions by it in the formulas below leave the amount
        ' unchanged.
        OsnProc = 1
        ' The checkbox says whether prodcena already includes the percentage. Example with p=18,
        ' kolic 2: checked with prodcena 118 gives MagIznos 236/1.18=200 and MagIznosDan 236.
        ' Unchecked with prodcena 100 gives MagIznos 200 and MagIznosDan 200*1.18=236.
        If chkMagSoDanok.CheckState = CheckState.Checked Then
            Popust4 = 1 + (OsnDanProc / 100)
            Popust2 = 1
        Else
            Popust4 = 1
            Popust2 = 1 + (OsnDanProc / 100)
        End If
        Podatoci = lstStavki.Pole("kolic", KojRed)
        If Podatoci.Trim = "" Then
            ValutNIznos = 0
        Else
            ValutNIznos = Convert.ToDecimal(Podatoci)
        End If

        ' cena
        Podatoci = lstStavki.Pole("devcena", KojRed)
        If Podatoci.Trim = "" Then
            RedVAmortPend = 0
        Else
            RedVAmortPend = Convert.ToDecimal(Podatoci)
        End If

        ' prodcena
        Podatoci = lstStavki.Pole("prodcena", KojRed)
        If Podatoci.Trim = "" Then
            RedVDanZDodPend = 0
        Else
            RedVDanZDodPend = Convert.ToDecimal(Podatoci)
        End If
        ' This second discount comes from a form field, not the grid, so the same percentage
        ' applies to every row.
        Popust3 = Konv.TxtVoDec(txtKasa.Text)

        ' A percentage above bGranDanok fills Danok1 and PDanok1, and one equal to or below it
        ' fills Danok2 and PDanok2. The other pair is set to zero, so each row adds to only one
        ' pair. Example: kolic 10, devcena 5, uces 10, kasa 0, p 18 gives 10*5*0.9=45 and
        ' 45*18/100=8.1.
        If OsnDanProc > bGranDanok Then
            Danok2 = 0
            PDanok2 = 0

            Danok1 = (((ValutNIznos * RedVAmortPend * (1 - (Popust1 / 100)) * (1 - (Popust3 / 100))) / OsnProc) * OsnDanProc) / 100
            PDanok1 = (((ValutNIznos * RedVDanZDodPend) / Popust4) * OsnDanProc) / 100
        Else
            Danok1 = 0
            PDanok1 = 0

            Danok2 = (((ValutNIznos * RedVAmortPend * (1 - (Popust1 / 100)) * (1 - (Popust3 / 100))) / OsnProc) * OsnDanProc) / 100
            PDanok2 = (((ValutNIznos * RedVDanZDodPend) / Popust4) * OsnDanProc) / 100
        End If
        ' Only these three amounts are rounded per row; the four tax values are returned
        ' unrounded.
        NabIznos = Round((ValutNIznos * RedVAmortPend * (1 - (Popust1 / 100)) * (1 - (Popust3 / 100))), bZaokrStavkaDok)
        MagIznos = Round((ValutNIznos * RedVDanZDodPend) / Popust4, bZaokrStavkaDok)
        MagIznosDan = Round((ValutNIznos * RedVDanZDodPend) * Popust2, bZaokrStavkaDok)
    End Sub
    ''' <summary>
    ''' PecCeni is a comma list: "M" selects MalCena for KojaCPec, "D" selects DogCena for
    ''' KojaCenaPec, and any other entry is ignored. Both default to Osnovna.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim KojaCenaPec As KojaCena = KojaCena.Osnovna
        Dim ImaPakNaCeni, DaliSoDDV As DaNe
        Dim KojaCPec As KojaCena = KojaCena.Osnovna
        Dim i, brkalk As Integer

        Dim arrCeni() As String = Split(PecCeni, ",")
        For i = 0 To UBound(arrCeni)
            If arrCeni(i) = "M" Then
                KojaCPec = KojaCena.MalCena
            ElseIf arrCeni(i) = "D" Then
                KojaCenaPec = KojaCena.DogCena
            End If
        Next
        DaliSoDDV = DaNe.Ne
        ' The printed calculation includes DDV when DevKalkDetal is "D" or when the firm setting
        ' matches a fixed value.
        If (DevKalkDetal = "D") OrElse (TekParam.KojaFirma.Trim = "CALNOREL") Then
            DaliSoDDV = DaNe.Da

        End If
        ImaPakNaCeni = DaNe.Ne
        If bFakt_Stil = "D" Then
            ImaPakNaCeni = UnvMater.PrasajDaliPoStilovi()
        End If

        brkalk = 1
        ' brkalk starts at 1 and is handed to the options dialog. The calculation is printed as
        ' many times as brkalk then holds. Nothing is printed if the dialog returns False.
        If Izbor.Opcii("pec-dokumenti", "kolku-kalkulacii", brkalk) Then
            For i = 1 To brkalk
                IzvMater.DeviznaKalkulacija("P", txtSifOE.Text, txtSifDok.Text, MojDevKalk.Broj_kalk, KojaCenaPec, KojaCPec, DaliSoDDV, ImaPakNaCeni)
            Next
        End If
        If TekParam.RokKontr <> "R" AndAlso TekParam.RokKontr <> "2" AndAlso TekParam.RokKontr = "K" Then
        End If
    End Sub

    ''' <summary>
    ''' These document-level values are written straight into MojDevKalk when the field validates,
    ''' without recomputing anything.
    ''' </summary>
    Private Sub txtNeFaktTr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeFaktTr.Validated
        MojDevKalk.NeFaktTros = Konv.TxtVoDec(txtNeFaktTr.Text)
    End Sub
    Private Sub txtNeFaktD1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeFaktD1.Validated
        MojDevKalk.NeFaktDanok1 = Konv.TxtVoDec(txtNeFaktD1.Text)
    End Sub
    Private Sub txtNeFaktD2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNeFaktD2.Validated
        MojDevKalk.NeFaktDanok2 = Konv.TxtVoDec(txtNeFaktD2.Text)
    End Sub
    ''' <summary>
    ''' Only the two optional tax fields trigger a new margin calculation after their value is
    ''' stored.
    ''' </summary>
    Private Sub txtDodDanok1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDodDanok1.Validated
        MojDevKalk.Danok1Opc = Konv.TxtVoDec(txtDodDanok1.Text)
        ReKalkMarzi()
    End Sub
    Private Sub txtDodDanok2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDodDanok2.Validated
        MojDevKalk.Danok2Opc = Konv.TxtVoDec(txtDodDanok2.Text)
        ReKalkMarzi()
    End Sub

    ''' <summary>
    ''' Handles the form's own KeyDown. Several keys change meaning with bGridAktiven. F4 opens the
    ''' article card in the grid and otherwise imports with "N". F7 shows stock across all units in
    ''' the grid and otherwise imports with "D". F5 imports with "P" outside the grid and otherwise
    ''' jumps to an item.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then
                PrikKartica(sender, Nothing)
            Else
                PrevzOdDok("N")
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 And Not e.Alt Then
            If bGridAktiven Then
                PrikSiteOeZaliha(sender, Nothing)
            Else
                PrevzOdDok("D")
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F5 And Not e.Alt Then
            If Not bGridAktiven Then
                PrevzOdDok("P")
            Else
                OdiNaStavka(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F10 Then
            KaziKolkuDaDopolni(MatStavki)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F9 And Not e.Alt Then
            FiksniCeniResi()
            e.Handled = True
        ElseIf e.KeyCode = Keys.F6 And Not e.Alt Then
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.I And e.Alt Then
            If bGridAktiven Then
                VmetniRed()
                e.Handled = True
            End If
        ElseIf e.KeyCode = Keys.F11 AndAlso Not e.Alt AndAlso bGridAktiven Then
            PresmKalkCena()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Inserts a blank row at the cursor, redraws the grid from its list and puts focus on the
    ''' article code, ready for a new entry.
    ''' </summary>
    Private Sub VmetniRed()
        lstStavki.InsertRedica(lstStavki.TekovnaRedica)
        lstStavki.OsveziOdLista()
        ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' The dialog starts from the current unit. A blank answer falls back to that unit again.
    ''' EkranDef "D" selects format "G", and any other value selects "E".
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PatDom As String

        PatDom = txtSifOE.Text.Trim
        If Izbor.Opcii("KartArt", "OrgEd", PatDom, "OrgEd", 3) Then
            If PatDom.Trim = "" Then
                PatDom = txtSifOE.Text.Trim
            End If
            Dim FormatP As String
            If TekParam.EkranDef = "D" Then
                FormatP = "G"
            Else
                FormatP = "E"
            End If
            IzvMater.KarticaArt(FormatP, PatDom, txtSifArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
        End If

    End Sub

    ''' <summary>
    ''' A blank article only beeps; otherwise stock for the article across all units is shown in a
    ''' modal dialog.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim f As PrikZalSiteOe
        Dim Sif, Ime As String
        Sif = txtSifArt.Text.Trim
        If Sif = "" Then
            Beep()
            Exit Sub
        End If
        Ime = txtImeArt.Text.Trim
        f = New PrikZalSiteOe(Sif, Ime)
        f.ShowDialog()
    End Sub
    ''' <summary>
    ''' Always returns True, and accepts a blank article at once. The package count is recomputed
    ''' from the new quantity before any other step.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim Kol, ResKgr As Decimal
        Dim KontrSerBr As String
        Dim PatDom As String = txtSifArt.Text.Trim
        Dim KakviKon As BazaDokr.KakviKontrolniBroevi

        If PatDom = "" Then
            Return True
        End If
        PresmPakuv()

        ' When the article needs control numbers, the text in txtPloviKontrSer is handed over and
        ' written back after the call.
        KakviKon = UnvRokKontr.TrebaKontrSer(PatDom, bTekRokKontrDali, MojDevKalk.DaliRokKontr)
        If KakviKon = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
            KontrSerBr = txtPloviKontrSer.Text  '110614
            UnvRokKontr.ResiKontrolenBroj(PatDom, MojDevKalk.Sifra_oe, "V", KontrSerBr, 1, MojDevKalk.SostObj)
            txtPloviKontrSer.Text = KontrSerBr  '110614
        End If

        ' Mode "D" proposes a new alternate quantity, and recomputes the price, when that quantity
        ' reads zero or the quantity differs from bBeseKolic. Mode "P" proposes one only on a
        ' changed quantity with a nonzero factor, formatted to at most three decimals.
        If TekParam.Kgr_AltKolic = "D" Then
            ResKgr = Konv.TxtVoDec(txtAltKolic.Text)
            Kol = Konv.TxtVoDec(txtKolic.Text)
            If ResKgr = 0 OrElse Kol <> bBeseKolic Then
                txtAltKolic.Text = Predlozi_Kgr(txtSifArt.Text, Kol, bTekZelPellelor).ToString '110114
                CenaKgrPresm(Konv.TxtVoDec(txtDevCena.Text), Konv.TxtVoDec(lstStavki.Pole("posn")), False)
            End If
        ElseIf TekParam.Kgr_AltKolic = "P" Then
            Dim AltKolic As Decimal
            AltKolic = Konv.TxtVoDec(txtAltKolic.Text)
            Kol = Konv.TxtVoDec(txtKolic.Text)
            If Kol <> bBeseKolic AndAlso Not bTekKoefArt.FaktorEgzakten = 0 Then
                txtAltKolic.Text = Predlozi_AltKolic(txtSifArt.Text, Kol, bTekKoefArt).ToString("0.###") '110114
            End If
        End If
        ' Margins are recalculated only when the quantity differs from its value on entering the
        ' field.
        If bBeseKolic <> Konv.TxtVoDec(txtKolic.Text) Then
            ReKalkMarzi()
        End If

        Return True
    End Function

    Private Sub PresmPakuv()
        ' The factor must be positive, which also rules out division by zero. Example: quantity 24
        ' with factor 6 shows 4 packages.
        If PakuvMaska = "D" AndAlso bTekFaktor > 0 Then
            Dim Kol As Decimal = Konv.TxtVoDec(txtKolic.Text)
            txtPakuv.Text = (Kol / bTekFaktor).ToString(bPakuvFormat) '110114
        End If
    End Sub

    ''' <summary>
    ''' Converts packages back to quantity. Example: factor 6 and 2.5 packages give 15. Because 2.5
    ''' is fractional, the package field is cleared unless PakuvDec is "D", in which case the
    ''' quantity becomes 15. A count of zero or below leaves the quantity unchanged.
    ''' </summary>
    Private Function txtPakuv_Izlez() As Boolean
        Dim Pak As Decimal
        Dim PakKol As Decimal
        If txtSifArt.Text.Trim = "" Then Return True
        If bTekFaktor <= 0 Then Return True

        Pak = Konv.TxtVoDec(txtPakuv.Text)
        If Pak > 0 Then
            PakKol = Pak * bTekFaktor

            ' Either a fractional package count or a fractional resulting quantity counts as
            ' inexact; factor 0.5 with 3 packages gives 1.5.
            If Pak <> Math.Truncate(Pak) OrElse Math.Truncate(PakKol) <> PakKol Then
                ' cela vrednost

                If PakuvDec <> "D" Then
                    txtPakuv.Text = ""
                Else
                    txtKolic.Text = PakKol.ToString(bKolicFormat)
                End If
            Else
                txtKolic.Text = PakKol.ToString(bKolicFormat) '110114
            End If
        End If
        ' Recalculates margins only when the package count differs from bBesePakuv, the value it
        ' had on entering the field.
        If bBesePakuv <> Konv.TxtVoDec(txtPakuv.Text) Then
            ReKalkMarzi()
        End If
        Return True
    End Function

    ''' <summary>
    ''' The three buttons use the same codes as F4, F7 and F5 outside the grid.
    ''' </summary>
    Private Sub cmdPrevz_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevz.Click
        PrevzOdDok("N")
    End Sub

    Private Sub cmdPrevzKons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzKons.Click
        PrevzOdDok("D")
    End Sub

    Private Sub cmdPrevzProfra_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzProfra.Click
        PrevzOdDok("P")
    End Sub

    Private Sub cmdProvCar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdProvCar.Click
        KaziKolkuDaDopolni(MatStavki)
    End Sub

    ''' <summary>
    ''' OdKons "N" copies from a calculation or a general document, and "P" copies from an order.
    ''' Any other code, including "D", copies from a consignment document.
    ''' </summary>
    Public Sub PrevzOdDok(ByVal OdKons As String)
        Dim MojDok As String
        Dim MojaG As Greski
        Dim DevKalkOd As BazaDevKalk
        Dim DokrOd As BazaDokr
        Dim KonsOd As BazaKonsDok
        Dim MojNar As BazaNaracki
        Dim OeOd, TipDokOd, BrDokOd As String
        Dim i As Integer
        Dim TipDok As Integer
        Dim DaliGoPrevzeda As Boolean

        ' A document loaded from the database is refused once any row has an article; an undefined
        ' document is refused outright. A new document may always import.
        If MojDevKalk.SostObj = SostDataObj.DefiniranOdBaza Then
            ' ja skrateno provera ako ima stavki

            Dim imaNesto As Boolean = False
            If lstStavki.BrojNaRedici > 0 Then
                For i = 1 To lstStavki.BrojNaRedici
                    If lstStavki.Pole("sifart", i).Trim <> "" Then
                        imaNesto = True
                        Exit For
                    End If
                Next
            End If
            If imaNesto Then
                Msg.Por("neprevznovdok")
                Exit Sub
            End If
        ElseIf MojDevKalk.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        KonsOd = New BazaKonsDok
        DevKalkOd = New BazaDevKalk
        DokrOd = New BazaDokr
        MojNar = New BazaNaracki
        ' Default unit and type for the dialog come from parameters. The first comma-separated
        ' entry of devkalk_prevz_profra overrides the type.
        TipDok = TekParam.ZemiInt("fra_brz_oe")
        If TipDok > 0 Then
            OeOd = TipDok.ToString
        End If
        TipDok = TekParam.ZemiInt("fra_brz_dok")
        If TipDok > 0 Then
            TipDokOd = TipDok.ToString
        End If

        Dim DevKalkPrevz As String = TekParam.ZemiStr("devkalk_prevz_profra").Trim
        If DevKalkPrevz <> "" Then
            TipDokOd = UnvPole.DajPrvElem(DevKalkPrevz, ","c)
        End If

        ' "P" lists types under TipNarac, while the other codes list types under TipDok.
        If OdKons = "P" Then
            DaliGoPrevzeda = Izbor.Opcii("prevz-dok", "OrgEd", OeOd, "OrgEd", 3, "tipdok", TipDokOd, "TipNarac", 3, "prevz-dok-broj", BrDokOd, 8)
        Else
            DaliGoPrevzeda = Izbor.Opcii("prevz-dok", "OrgEd", OeOd, "OrgEd", 3, "tipdok", TipDokOd, "TipDok", 3, "prevz-dok-broj", BrDokOd, 8)
        End If
        ' A cancelled dialog, or any number that reads zero or below, stops before anything is
        ' loaded.
        If Not DaliGoPrevzeda Then
            Msg.Por("neizbra")
            Exit Sub
        ElseIf Konv.TxtVoInt(BrDokOd) <= 0 OrElse Konv.TxtVoInt(OeOd) <= 0 OrElse Konv.TxtVoInt(TipDokOd) <= 0 Then
            Msg.Por("neispdokbr")
            Exit Sub
        End If

        Dim DokBR As String
        DokBR = BrDokOd.Trim

        If OdKons = "N" Then
            Dim ImaFin As Integer = 1
            ' The source is loaded as a calculation when ProvTipDokDevKalk accepts the type and
            ' Zemi_Od_Dokr_132 is not "D"; otherwise it is loaded as a general document.
            If BazaDevKalk.ProvTipDokDevKalk(TipDokOd, ImaFin) AndAlso Zemi_Od_Dokr_132 <> "D" Then
                If Not DevKalkOd.Podigni(OeOd, DokBR, TipDokOd, PodigniOpcii.Postoecki, MojaG) Then
                    Msg.Por("doknepost", UnvFormat.OeDokBroj(OeOd, TipDokOd, DokBR))
                    Exit Sub
                End If
                MojDevKalk.KopirajOdDrugaKalk(DevKalkOd, True)
            Else
                If Not DokrOd.Podigni(OeOd, TipDokOd, DokBR, "", "", PodigniOpcii.Postoecki, MojaG) Then
                    Msg.Por("doknepost", UnvFormat.OeDokBroj(OeOd, TipDokOd, DokBR))
                    Exit Sub
                End If
                MojDevKalk.KopirajOdNekojDokr(DokrOd, True, chkMagSoDanok.Checked)
            End If
        ElseIf OdKons = "P" Then  'P=Profaktura
            If Not MojNar.Podigni(OeOd, TipDokOd, DokBR, PodigniOpcii.Postoecki, MojaG) Then
                Msg.Por("doknepost", UnvFormat.OeDokBroj(OeOd, TipDokOd, DokBR))
                Exit Sub
            End If
            ' An order flagged as realised is refused.
            If MojNar.Realiziran = "D" Then
                Msg.Por("profaktnarreal")
                Exit Sub
            End If

            ' With SifAvtoDel "D", a missing location blocks the import unless AutoRelax is set. A
            ' missing selling price is reported but blocks the import only when AutoSysCeni is not
            ' "D".
            If TekParam.SifAvtoDel = "D" Then
                If Not TekParam.AutoRelax AndAlso Not ProvSiteImaatLok(MojNar, MojDok) Then
                    Msg.Por("artlokac")
                    Exit Sub
                End If
                If Not ProvSiteImaatProdC(MojNar, MojDok) Then
                    Msg.Por("neprodcena", MojDok)
                    If AutoSysCeni <> "D" Then
                        Exit Sub
                    End If
                End If
            End If
            ' Marks the import as coming from an order and keeps the order object in bPrevzNar.
            bPrevzOdNar = True

            bPrevzNar = MojNar
            Dim DaliSoBrisiSe As Boolean = True
            ' When the first row already has an article and the user agrees, the order is appended
            ' after ProveriStavki(False) instead of replacing the items.
            If lstStavki.Pole("sifart", 1).Trim <> "" AndAlso Msg.Norrelor("da-se-dodade-dok", DaNe.Da, False) Then
                DaliSoBrisiSe = False
                ProveriStavki(False)
            End If

            If DaliSoBrisiSe Then
                MojDevKalk.KopirajOdDrugaNar(MojNar, True, chkMagSoDanok.Checked, DevKalkPoslNab)
            Else
                MojDevKalk.DodajOdDrugaNar(MojNar, True, chkMagSoDanok.Checked, DevKalkPoslNab)
            End If

            ' After copying from an order, the foreign prices are scaled, and DM5 prices are set
            ' when that parameter is "D".
            SkalDevCeni()
            If TekParam.DM5 = "D" Then
                PostaviDogCeniDM5()
            End If
        Else
            If Not KonsOd.Podigni(OeOd, TipDokOd, DokBR, PodigniOpcii.Postoecki, MojaG) Then
                Msg.Por("doknepost", UnvFormat.OeDokBroj(OeOd, TipDokOd, DokBR))
                Exit Sub
            End If
            MojDevKalk.KopirajOdKons(KonsOd, True, chkMagSoDanok.Checked)
        End If
        ' Every kind of import that gets this far can fill DogCena into the selling price. The
        ' form is then refreshed from MojDevKalk and focus moves to the document date.
        If NapolniDogVoDevProd = "D" Then
            PostaviDogCeniVoProdCena()

        End If
        MojDevKalk_DodeliOdObj()
        ActiveControl = txtDatDok

    End Sub

End Class
