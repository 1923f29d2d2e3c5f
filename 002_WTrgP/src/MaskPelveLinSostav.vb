' Edits the component list of an article in a given color: two header code fields pick the article
' and color, and an editable grid holds one row per component with its code, name, unit, color,
' color marking and quantity. The grid is refilled from the BazaPelveLinSostav object whenever
' that object raises DodeliOdObj, and ProveriStavki writes the grid rows back into its StavkiSur
' array when the base form asks for a check. Leaving a component or color cell calls
' ProveriSekojaStavka, which rejects a component and color pair already used in another row. The
' button beside the grid copies the list of another article and color into a newly defined one.
Imports WTrgP.modPrv

Public Class MaskPelveLinSostav
    Private WithEvents lstSostav As NasLstEd
    Private WithEvents MoiPelveLinSostav As BazaPelveLinSostav

    ''' <summary>
    ''' Set by the Enter handlers: True after a grid editor took focus, False after a header field
    ''' did; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private sPoraka As String = ""

    Private lblSifBoja As New Label
    Private lblImeBoja As New Label
    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, GreskaProv)
    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private txtImeSur As New OpstTextBox
    Private txtEdM As New OpstTextBox
    Private WithEvents txtSifSur As New TugaSifra("KatArt", 6, txtImeSur, Nothing)
    Private txtKolicina As New NumTextBox
    Private txtImeSurBoja As New OpstTextBox
    Private WithEvents txtSifra_Boja_Sur As New TugaSifra("Boja", 4, txtImeSurBoja, GreskaProv)
    Private WithEvents txtOznBoja As New StrTextBox(20, "", True, Nothing)
    Private WithEvents cmdPrevzSostav As New Button

    Public Sub New(ByVal LokObj As BazaPelveLinSostav, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'Vo InitializeComponent ja dodavam koordinatata na maskata i ostanatite atributi na
        'samata maska (taka sto ja gravam ovaa komanda) tuka zatoa sto mora da se povika
        'prvata - az ja napravih taka!

        InitializeComponent()
        ' The field is declared WithEvents, so its DodeliOdObj handler is wired only from this
        ' assignment on.
        MoiPelveLinSostav = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim VelFont As Integer = 10
        Dim fNum As New Font(TekProm.fontTekNum, VelFont)
        Dim f As New Font(TekProm.fontTek, VelFont)

        ' The numeric font goes to the code and quantity editors and the text font to the name and
        ' unit editors; the same two fonts are passed to the grid below.
        txtSifSur.Font = fNum
        txtImeSur.Font = f
        txtEdM.Font = f
        txtSifra_Boja_Sur.Font = fNum
        txtImeSurBoja.Font = f
        txtKolicina.Font = fNum

        GreskaProv.ContainerControl = CType(Me, ContainerControl)

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 960)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Skokanje od prasanje do prasanje

        NovGroup(grboxOsn)
        DodPoleOpis("m-sifart", 8, lblSifArt, txtSifArt, lblImeArt, 30)
        DodPoleOpis("boja", 5, lblSifBoja, txtSifBoja, lblImeBoja, 30)

        ZavrsiGroup(624)

        NovBezGroup()

        'lstSostav. Mora prvo da se instancira, zatoa sto vo Dodajhandleri
        'imam deklarirano deka kolonaot da zede vrednost od txtsifboja
        'nasledena od pat vo pat od prethodnata kolona, a do nivo na 'row' od txtsifarticle.

        lstSostav = New NasLstEd("Sostav", 30, 120, 630, 370, Nothing, True, fNum, f)

        'Konstruiraj ja kolonata
        With lstSostav
            .PocniCrtanje()
            ' The keys given here ("sur", "boja", "kol" and so on) are the names that Pole and
            ' Stavi use to read and write cells later. The fifth argument is True only for the
            ' name and unit columns, which are filled from the code lookups and from
            ' PrikDodPolinja, and only the component, color and quantity columns get an exit
            ' callback.
            .DodajKolona("sur", resTek.GetStrRob("p-art"), txtSifSur, 100, False, AddressOf txtSifSur_Izlez)
            .DodajKolona("imesur", resTek.GetStrRob("Ime"), txtImeSur, 250, True, Nothing)
            .DodajKolona("edm", resTek.GetStrRob("m-edmskr"), txtEdM, 50, True, Nothing)
            .DodajKolona("boja", resTek.GetStrRob("boja"), txtSifra_Boja_Sur, 40, False, AddressOf txtSifBojaSur_Izlez)
            .DodajKolona("imeboja", resTek.GetStrRob("Ime"), txtImeSurBoja, 150, True, Nothing)
            .DodajKolona("oznboja", resTek.GetStrRob("oznaka-boja"), txtOznBoja, 180, False, Nothing)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 70, False, AddressOf txtKolicina_Izlez)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is called on moving to a new row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        ' The cell editors are added to the form itself, next to the grid.
        Me.Controls.AddRange(New Control() {lstSostav, txtSifSur, txtImeSur, txtEdM, txtSifra_Boja_Sur, txtImeSurBoja, txtOznBoja, txtKolicina})

        'Nova Komanda so prasanje za sostavnicata i nevraka dali sostavnicata e voopsto kreirana.

        With cmdPrevzSostav
            .Location = New Point(640, 50)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-prevz-sostav")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPrevzSostav)

        txtSifBoja.DelOdKluc = True
        txtSifArt.DelOdKluc = True

    End Sub

    'Kontrola na tab odnos
    Private Sub DodajHandleri()
        ' Header fields clear bGridAktiven, while the grid editors set it, so the flag always
        ' shows which area took focus last.
        AddHandler txtSifBoja.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler txtSifSur.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Boja_Sur.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1
        AddHandler txtOznBoja.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False

    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True

    End Sub

    ''' <summary>
    ''' Always allows the move to the new row, after calling ForsCepnat on the object.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MoiPelveLinSostav.ForsCepnat()

        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        If txtSifArt.Visible And txtSifArt.Enabled Then
            ActiveControl = txtSifArt
        End If
    End Sub

    ''' <summary>
    ''' Resets the object, clears the header texts, then calls the DodeliOdObj handler directly so
    ''' the grid is rebuilt from the reset object. Its argument is not used by the handler.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiPelveLinSostav.Odnovo()

        txtSifBoja.Text = ""
        lblImeArt.Text = ""
        lblImeBoja.Text = ""

        MoiPelveLinSostav_DodeliOdObj("")

        If txtSifArt.Visible And txtSifArt.Enabled Then
            ActiveControl = txtSifArt
        End If
    End Sub

    Private Sub MoiPelveLinSostav_DodeliOdObj(ByVal ImeArt As String) Handles MoiPelveLinSostav.DodeliOdObj
        txtSifArt.Text = MoiPelveLinSostav.Sif_Art

        Dim Gornatagraniza As Integer
        Dim StyavkiSur() As BazaPelveLinSostav.SostavPelveLin

        With MoiPelveLinSostav
            ' The object's rows are copied into a local array first; with an empty StavkiSur,
            ' UBound gives -1, Array.Copy copies nothing and the grid gets only the blank row
            ' added below.
            Gornatagraniza = UBound(.StavkiSur)
            ReDim StyavkiSur(Gornatagraniza)

            Array.Copy(.StavkiSur, StyavkiSur, Gornatagraniza + 1)
        End With

        With lstSostav
            Dim i As Integer
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To Gornatagraniza
                ' Cell values follow the column order set in NacrtajEkran: component, name, unit,
                ' color, color name, marking, quantity.
                .DodajRedica(New String() {StyavkiSur(i).Sifra_Sur, StyavkiSur(i).ImeSur, StyavkiSur(i).Edm, _
                    StyavkiSur(i).Sifra_Sur_Boja, StyavkiSur(i).ImeSurBoja, StyavkiSur(i).Oznaka_Boja, Convert.ToString(StyavkiSur(i).Kolicina)})
            Next

            ' A trailing blank row is always added so a new component can be typed in.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    'Proverka na sostavnicite
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim vrednost As Boolean
        vrednost = ProveriStavki()
        Return vrednost
    End Function

    ''' <summary>
    ''' Rebuilds StavkiSur from the grid, keeping only rows with a non-blank component code and a
    ''' quantity above zero. It returns False only when a kept row uses the header article itself as
    ''' a component; otherwise it stores the rows on the object and returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim ILe, Idx, IdxInkr As Integer
        Dim sur, ArtOsnovenSur As String
        Dim KolSur As Decimal
        ILe = lstSostav.BrojNaRedici

        GreskaProv.SetError(lstSostav, "")
        oForm.staPrv.Panels(0).Text = ""

        'Iskoristija sym ove staveki od starata verzija na sostvanicata i ostaa od napravata
        Dim StavkiSur(-1) As BazaPelveLinSostav.SostavPelveLin

        If ILe > 0 Then
            ArtOsnovenSur = txtSifArt.Text.Trim
            ' Grid rows are numbered from 1, and ReDim StavkiSur(ILe) gives ILe+1 slots, enough
            ' for every row; IdxInkr counts the slots actually used.
            ReDim StavkiSur(ILe)

            IdxInkr = -1

            For Idx = 1 To ILe
                sur = lstSostav.Pole("sur", Idx).Trim
                KolSur = ObjVoDec(lstSostav.Pole("kol", Idx))

                If sur <> "" AndAlso KolSur > 0 Then
                    If sur = ArtOsnovenSur Then
                        Kazi("ne-moze-art-ist-sur")
                        Return False
                    Else
                        IdxInkr += 1
                        With StavkiSur(IdxInkr)
                            .Sifra_Sur = sur
                            .Sifra_Sur_Boja = ObjVoStr(lstSostav.Pole("boja", Idx))
                            .Kolicina = KolSur
                            .Oznaka_Boja = ObjVoStr(lstSostav.Pole("oznboja", Idx)).Trim
                        End With
                    End If
                End If

            Next Idx

            ' Trims the array to the kept rows: with rows 1 and 3 filled and row 2 blank, IdxInkr
            ' ends at 1 and two items remain; with none kept it is -1 and the array becomes empty.
            ReDim Preserve StavkiSur(IdxInkr)

        End If

        MoiPelveLinSostav.StavkiSur = StavkiSur

        'Krajna dopolna na proverkata na sostavnicata

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Preview navigation is refused while a grid editor was the last field entered.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Header codes reach the object only after validation, so the object holds what the user last
    ''' confirmed.
    ''' </summary>
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifArt.Validated
        MoiPelveLinSostav.Sif_Art = txtSifArt.Text
    End Sub

    Private Sub txtSifBoja_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifBoja.Validated
        MoiPelveLinSostav.Sifra_Boja = txtSifBoja.Text
    End Sub

    ''' <summary>
    ''' On leaving the component cell, the unit is refreshed before the duplicate check decides
    ''' whether the row may be left.
    ''' </summary>
    Private Function txtSifSur_Izlez() As Boolean
        Dim vrnp As Boolean

        PrikDodPolinja()

        vrnp = ProveriSekojaStavka()
        Return vrnp
    End Function

    Private Function txtSifBojaSur_Izlez() As Boolean
        Dim Vrnp As Boolean

        Vrnp = ProveriSekojaStavka()
        Return Vrnp
    End Function

    Private Function txtKolicina_Izlez() As Boolean
        Return True
    End Function

    Private Sub txtSifSur_ImamVrednost() Handles txtSifSur.ImamPrivrVrednost
        PrikDodPolinja()
    End Sub

    ''' <summary>
    ''' The unit is looked up by the trimmed component code; a blank code leaves the unit cell as it
    ''' was.
    ''' </summary>
    Private Sub PrikDodPolinja()
        Dim pom As String
        pom = txtSifSur.Text.Trim

        If pom <> "" Then
            txtEdM.Text = UnvMater.EdMeraDaj(pom).Trim
        End If
    End Sub

    'proverka dali imame sto e sur-boja istovremeno: sur-boja-oznaka
    Private Function ProveriSekojaStavka() As Boolean
        Dim TekovenRed, idx, Ile As Integer
        Dim Raboten, sur, boja, s1, s2 As String

        TekovenRed = lstSostav.TekovnaRedica
        Ile = lstSostav.BrojNaRedici
        Raboten = " " + resTek.GetStrRob("m-rbr") + ": "

        Dim Izmina As Boolean = True
        s1 = ""
        s2 = ""

        sur = txtSifSur.Text
        boja = txtSifra_Boja_Sur.Text
        If sur <> "" Then
            For idx = 1 To Ile
                If TekovenRed <> idx Then
                    s1 = lstSostav.Pole("sur", idx).Trim
                    s2 = lstSostav.Pole("boja", idx).Trim
                    If (sur = s1) AndAlso (boja = s2) Then
                        Por("IstiRedovi", Raboten + idx.ToString)
                        Izmina = False
                        Exit For
                    End If
                End If
            Next
        End If

        If Not Izmina Then
            txtImeSur.Text = ""
            txtSifSur.Text = ""
            txtSifra_Boja_Sur.Text = ""
            txtImeSurBoja.Text = ""
            txtOznBoja.Text = ""

            ' The cleared editor values are written back with the two-argument Stavi, which takes
            ' no row number.
            lstSostav.Stavi("sur", txtSifSur.Text)
            lstSostav.Stavi("imesur", txtImeSur.Text)
            lstSostav.Stavi("boja", txtSifra_Boja_Sur.Text)
            lstSostav.Stavi("imeboja", txtImeSurBoja.Text)
            lstSostav.Stavi("oznboja", txtOznBoja.Text)

            Return Izmina

        End If
        'krajna dopolna

        Return Izmina
    End Function

    Protected Overrides Sub PecatiTekObjekt()
    End Sub

    ''' <summary>
    ''' Works only when both header codes are filled and the object is in the DefiniranNov state.
    ''' </summary>
    Private Sub cmdPrevzSostav_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrevzSostav.Click
        Dim Poraka As Greski
        Dim BojaStara, BojaNova As String
        Dim greengrass As NorrelorBojaVel

        If txtSifArt.Text = "" Then
            Exit Sub
        ElseIf txtSifBoja.Text = "" Then
            Exit Sub
        End If

        If MoiPelveLinSostav.SostObj = SostDataObj.DefiniranNov Then
            greengrass = New NorrelorBojaVel("a-qwe")

            greengrass.ShowDialog()

            ' A dialog closed without confirming takes nothing over.
            If Not greengrass.Izbra Then
            ElseIf Not MoiPelveLinSostav.DrugPodigni(greengrass.txtSifBoja.Text, greengrass.txtArt.Text, PodigniOpcii.Postoecki, Poraka) Then
                MsgBox("Ne postoi sostavnica za " & greengrass.txtArt.Text & " i " & greengrass.txtSifBoja.Text)
            Else
                ' After loading the other article's list, the state is set back to DefiniranNov so
                ' the copied list belongs to the new article and color.
                MoiPelveLinSostav.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)

                Dim imesurboja As String
                imesurboja = lblImeBoja.Text

                BojaStara = txtSifBoja.Text
                BojaNova = greengrass.txtSifBoja.Text

                Dim ILeR, IdxR As Integer
                Dim Saur As String
                Dim Sbojsur As String

                With lstSostav
                    ILeR = .BrojNaRedici

                    For IdxR = 1 To ILeR
                        Saur = .Pole("sur", IdxR).Trim
                        If Saur <> "" Then
                            Sbojsur = .Pole("boja", IdxR).Trim
                            ' Rows whose color equals the source color get the header color and
                            ' its name instead. Example: header color 12 and source color 07:
                            ' every component row with color 07 becomes 12, rows with other colors
                            ' stay unchanged.
                            If Sbojsur = BojaNova Then
                                .Stavi("boja", IdxR, BojaStara)
                                .Stavi("imeboja", IdxR, imesurboja)
                            End If
                        End If
                    Next
                End With
                ' The open editor of the current row is updated separately, as its text is held
                ' apart from the grid cells.
                If txtSifra_Boja_Sur.Text = BojaNova Then
                    txtSifra_Boja_Sur.Text = BojaStara
                    txtImeSurBoja.Text = imesurboja
                End If
            End If
            ' The dialog is disposed in every outcome of the DefiniranNov branch, whether or not
            ' it was confirmed.
            greengrass.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Keys of the side menu entries; the "-" entries sit between groups of keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", _
                "a-pec_rabnal", "a-pec_rnal_per", "-", "a-sostav", "a-pr_sostav", _
                "a-semi_fix", "a-smeni", "a-plan_pvosur", "-", "a-potr_repro", "a-pvopo_rabnal", _
                "a-pregl_fixtros", "a-potr_norm", "a-potr_sur", "a-proizv_votek", _
                "a-pregl_sema_fixtros", "a-kalo_razl", "a-ceni_otst", "-", _
                "a-prom_sur", "a-prom_gotpr", "a-rand"}
    End Function

End Class
