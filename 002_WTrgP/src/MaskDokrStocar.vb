''' <summary>
''' Edit screen for one document: a header bound to a BazaDokrStocar object and a grid of items,
''' each keyed by a tag number. Header controls push their text into the object on Validated. The
''' object's DodeliOdObj event pulls its data back into the controls and rebuilds the grid. On
''' accept, DrugoProveriAkc runs ProveriStavki, which checks the header and the type against the
''' document kind. It then copies the grid rows into StavkiStocar and, when the division carries an
''' article, builds one summary Stavr row from the totals. The type letter (R, V, K or I) decides
''' which grid columns are shown, which tag checks run, and whether the transfer proposal (button or
''' F7) and the tag picker (F12) are available.
''' </summary>
Public Class MaskDokrStocar : Inherits WTrgP.MaskOpst
    Private WithEvents lst As NasLstEd
    ''' <summary>
    ''' WithEvents is needed so that DodeliOdObj and SmenetBroj are handled; the constructor
    ''' replaces this initial instance with the object passed in, and the reassignment moves the
    ''' handlers to it.
    ''' </summary>
    Private WithEvents MojDokrStocar As New BazaDokrStocar
    ''' <summary>
    ''' Set by Pole_Enter (header fields) and Pole_Enter1 (grid editors), and read only by
    ''' MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblBrDok As New Label, lblDatumDok As New Label, lblOrgEd As New Label, lblTrosMesto As New Label, lblDivizija As New Label, lblTip As New Label
    Private lblImeOrgEd As New Label, lblImeTrosMesto As New Label, lblImeDivizija As New Label, lblSifraDok As New Label, lblImeSifraDok As New Label, lblOpisTip As New Label
    ''' <summary>
    ''' Each TugaSifra gets the label that shows the looked-up name, plus the shared error provider.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 4, lblImeOrgEd, GreskaProv)
    Private WithEvents txtSifraDok As New TugaSifra("TipDok", 6, lblImeSifraDok, GreskaProv)
    Private WithEvents txtBrDok As New OpstTextBox
    Private WithEvents txtDatumDok As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtTrosMesto As New TugaSifra("TrosokMesto", 6, lblImeTrosMesto, GreskaProv, False)
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 6, lblImeDivizija, GreskaProv, False)
    Private WithEvents txtTip As New StrTextBox(1, "RVKI", False, GreskaProv)
    Private WithEvents txtBrMarkica As New OpstTextBox
    Private WithEvents txtBrGrla As New NumTextBox
    Private txtTezina As New NumTextBox
    Private WithEvents txtCena As New NumTextBox
    Private txtBrMarkicaTatko As New OpstTextBox, txtBrMarkicaMajka As New OpstTextBox, txtDatumRag As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.StandardnoBezIdni)
    ''' <summary>
    ''' txtRasa is given txtImeRasa as its name target, so the breed-name cell follows the breed
    ''' code entered.
    ''' </summary>
    Private txtImeRasa As New OpstTextBox, txtRasa As New TugaSifra("Rasa", 6, txtImeRasa, GreskaProv)
    Private PlanRabPoOperSt() As BazaPlanRabPoOper.PlanRabPoOperStav
    Private grboxOsn As New GroupBox
    Private lblDelovGod As New Label
    Private WithEvents txtDelovGod As NumTextBox = New NumTextBox(4)
    Private sPoraka As String = ""
    Private WithEvents cmdPredloziPrenos As New Button
    ''' <summary>
    ''' Working copy of the items. ProveriStavki rebuilds it from the grid, DodeliOdObj copies it
    ''' from the object, and PredloziZaPrenos resizes it.
    ''' </summary>
    Private Stavki() As BazaDokrStocar.DokStocar

#Region "Ekran"
    ''' <summary>
    ''' The base receives the object first; the field is reassigned after InitializeComponent so the
    ''' event handlers bind to the object being edited.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaDokrStocar, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojDokrStocar = LokObj
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Prints using the same three values that NacrtajEkran marks as key fields: org unit, document
    ''' code and document number.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        IzvMater.IzvDokStocar("P", txtOrgEd.Text.Trim, txtSifraDok.Text.Trim, txtBrDok.Text.Trim)
    End Sub

    ''' <summary>
    ''' Preview navigation is allowed only while focus was last in a header field; entering any grid
    ''' editor turns it off until a header field is entered again.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds the header group, then the hidden transfer button to its right, then the item grid.
    ''' Fields are placed in a left and a right column, so TabIndex is set explicitly. The order
    ''' runs down the left column (code 1, number 2, date 3) and then the right (cost place 4,
    ''' division 5, type 6).
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim FontNum As New Font(TekProm.fontTekNum, 10)
        Dim FontStr As New Font(TekProm.fontTek, 10)

        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("m-zastoi", 550, TekProm.fontTekNum, 9, 1100)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'zonata vo koja se unesuva zaglavjeto
        NovGroup(Me.grboxOsn)
        DodPoleOpis("p-OE", 4, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 8)
        DodPoleDesnoOpis("m-imetrosm", 4, Me.lblTrosMesto, Me.txtTrosMesto, Me.lblImeTrosMesto, 10)
        txtTrosMesto.TabIndex = 4
        DodPoleOpis("m-SifDok", 3, Me.lblSifraDok, Me.txtSifraDok, Me.lblImeSifraDok, 10)
        txtSifraDok.TabIndex = 1
        DodPoleDesnoOpis("m-sif_nos_tros", 6, Me.lblDivizija, Me.txtDivizija, Me.lblImeDivizija, 10)
        txtDivizija.TabIndex = 5
        DodPole("m-brdok", 5, Me.lblBrDok, Me.txtBrDok)
        txtBrDok.TabIndex = 2
        DodPoleDesnoOpis("m-tip", 2, Me.lblTip, Me.txtTip, Me.lblOpisTip, 10)
        txtTip.TabIndex = 6
        DodPole("m-datdok", 8, Me.lblDatumDok, Me.txtDatumDok)
        txtDatumDok.TabIndex = 3

        Me.NadoluTek(0.2)
        Me.ZavrsiGroup(800)

        ' The button stays hidden until txtTip_Validated sees type K, and OdPocetok hides it
        ' again.
        With Me.cmdPredloziPrenos
            .Location = New Point(Me.grboxOsn.Right + 120, Me.grboxOsn.Top + 20)
            .Size = New Size(90, 45)
            .Text = resTek.GetStrRob("p-predzaprenos")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            .Visible = False
        End With
        Me.Controls.Add(Me.cmdPredloziPrenos)

        'zone vo koja se unesuvaat stavkite
        Me.lst = New NasLstEd("lst", 12, Me.grboxOsn.Top + Me.grboxOsn.Height + 20, 950, 300, Nothing, True, FontNum, FontStr)

        ' The grid sits 20 pixels below the header group, so it moves if the group's height
        ' changes.
        With Me.lst
            'sheme sme pocnaa so crtanje na lista
            .PocniCrtanje()

            ' DaliPostoiBrMarkica is the tag column's check; it can clear the entered tag and show
            ' a message.
            .DodajKolona("br-markica", resTek.GetStrRob("br-markica"), Me.txtBrMarkica, 150, False, AddressOf DaliPostoiBrMarkica)
            .DodajKolona("br-grla", resTek.GetStrRob("br-grla"), Me.txtBrGrla, 70, False, Nothing)
            .DodajKolona("tezina", resTek.GetStrRob("tezina"), Me.txtTezina, 70, False, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), Me.txtCena, 80, False, Nothing)

            .DodajKolona("br-markica-t", resTek.GetStrRob("br-markica-t"), Me.txtBrMarkicaTatko, 100, False, Nothing)
            .DodajKolona("br-markica-m", resTek.GetStrRob("br-markica-m"), Me.txtBrMarkicaMajka, 100, False, Nothing)

            .DodajKolona("datum-rag", resTek.GetStrRob("datum-rag"), Me.txtDatumRag, 90, False, Nothing)

            .DodajKolona("sif-rasa", resTek.GetStrRob("m-sif_rasa"), Me.txtRasa, 70, False, Nothing)
            .DodajKolona("ime-rasa", resTek.GetStrRob("m-ime_rasa"), Me.txtImeRasa, 90, True, Nothing)

            'zavrseno definiranje na lista
            .DodajRedica()
            ' Columns must all be added before ZavrsiCrtanje. The cell order defined here is the
            ' order that DodeliOdObj and PredloziZaPrenos use when they build row arrays.
            .ZavrsiCrtanje()

            ' OdiVoNovRed always returns True, so moving between rows is never blocked.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .Pocni()

            .MozeBrisenjeRed = True
        End With

        ' The editors passed to DodajKolona are also placed on the form itself, including the
        ' separate date box of txtDatumRag.
        Me.Controls.AddRange(New Control() {Me.lst, Me.txtBrMarkica, Me.txtBrGrla, Me.txtTezina, Me.txtCena, _
                                            Me.txtBrMarkicaTatko, Me.txtBrMarkicaMajka, _
                                            Me.txtDatumRag, Me.txtDatumRag.DatumBox, _
                                            Me.txtRasa, Me.txtImeRasa})
        ' These three fields form the document key.
        Me.txtOrgEd.DelOdKluc = True
        Me.txtSifraDok.DelOdKluc = True
        Me.txtBrDok.DelOdKluc = True
    End Sub
    ''' <summary>
    ''' A new header control should be added to the first group and a new grid editor to the second;
    ''' otherwise bGridAktiven, and with it preview navigation, is wrong while that control has
    ''' focus.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler Me.txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler Me.txtSifraDok.Enter, AddressOf Pole_Enter
        AddHandler Me.txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler Me.txtDatumDok.Enter, AddressOf Pole_Enter
        AddHandler Me.txtTrosMesto.Enter, AddressOf Pole_Enter
        AddHandler Me.txtDivizija.Enter, AddressOf Pole_Enter
        AddHandler Me.txtTip.Enter, AddressOf Pole_Enter

        AddHandler Me.txtBrMarkica.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtBrGrla.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtTezina.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtCena.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtBrMarkicaTatko.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtBrMarkicaMajka.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtDatumRag.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtRasa.Enter, AddressOf Pole_Enter1
        AddHandler Me.txtImeRasa.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Puts focus on the org unit and widens the header group to 900. It fixes the document-code
    ''' name label at 130 pixels and shifts every right-column label, field and name label right by
    ''' the same 130, so the right column keeps its alignment.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If Me.txtOrgEd.Visible AndAlso Me.txtOrgEd.Enabled Then
            Me.ActiveControl = Me.txtOrgEd
        End If

        Me.grboxOsn.Width = 900

        Me.lblImeSifraDok.AutoSize = False
        Me.lblImeSifraDok.Width = 130
        Me.lblTrosMesto.Left = Me.lblTrosMesto.Left + 130
        Me.lblDivizija.Left = Me.lblDivizija.Left + 130
        Me.lblTip.Left = Me.lblTip.Left + 130
        Me.txtTrosMesto.Left = Me.txtTrosMesto.Left + 130
        Me.txtDivizija.Left = Me.txtDivizija.Left + 130
        Me.txtTip.Left = Me.txtTip.Left + 130
        Me.lblImeTrosMesto.Left = Me.lblImeTrosMesto.Left + 130
        Me.lblImeDivizija.Left = Me.lblImeDivizija.Left + 130
        Me.lblOpisTip.Left = Me.lblOpisTip.Left + 130
        Me.lblOpisTip.AutoSize = False
        Me.lblOpisTip.Width = 220
        ' Width and height are fixed so the longer type description text can wrap in the label.
        Me.lblOpisTip.Height = 50

        ' The grid starts in the narrow layout, with the pedigree columns hidden.
        Me.PostaviKoloni(True)

        Me.lblOpisTip.Text = resTek.GetStrRob("stocar-tip-opis")
    End Sub

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Rez As Boolean
        Rez = ProveriStavki()
        Return Rez
    End Function
    ''' <summary>
    ''' Returns False and stops at the first failed check: incomplete header, wrong type for the
    ''' document kind, or too many heads for a tag in stock. Otherwise it fills Stavki and the
    ''' object's StavkiStocar and, when possible, one summary Stavr row.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iBrStavki, iUpd As Integer
        iBrStavki = Me.lst.BrojNaRedici
        ' Clears the grid error and the status panel text left over from a previous attempt.
        Me.GreskaProv.SetError(Me.lst, "")
        oForm.staPrv.Panels(0).Text = ""

        Dim d_Kol As Decimal, d_Vk As Decimal
        Dim iRed As Integer
        Dim iBroj_Grla_MagOE As Integer
        Dim Greska As Greski

        With MojDokrStocar
            ' The type, division and cost place must all be set on the object; they come from the
            ' Validated handlers, not straight from the text boxes.
            If .Tip = "" OrElse .Sifra_Div = "" OrElse .Sifra_TrosM = "" Then
                Msg.Por("mora-zagl-se")
                Return False
            End If
        End With

        If Not ProveriTipSoSifDok() Then
            Return False
        End If

        d_Kol = 0
        iUpd = 0
        d_Vk = 0
        ' Starts from an empty array. When the grid has no rows at all, nothing below runs, and
        ' the object's StavkiStocar and Stavki keep what they held before.
        ReDim Stavki(-1)
        If iBrStavki > 0 Then
            ' Allocates one slot more than the grid rows; ReDim Preserve trims it afterwards.
            ' Example: 5 rows where rows 2 and 4 have no tag gives iRed 2, three items with Rbr 1,
            ' 3 and 5.
            ReDim Stavki(iBrStavki)
            iRed = -1
            For wi As Integer = 0 To iBrStavki - 1
                ' A row is kept only when both the tag and the head count are filled in; other
                ' rows are skipped without a message.
                If Me.lst.Pole("br-markica", wi + 1).Trim <> "" AndAlso Me.lst.Pole("br-grla", wi + 1).Trim <> "" Then
                    iRed = iRed + 1
                    ' Rbr keeps the 1-based grid row number, so skipped rows leave gaps.
                    Stavki(iRed).Rbr = wi + 1
                    Stavki(iRed).BrMarkica = Konv.ObjVoStr(Me.lst.Pole("br-markica", wi + 1).Trim)
                    Stavki(iRed).Broj = Konv.ObjVoInt(Me.lst.Pole("br-grla", wi + 1).Trim)
                    Stavki(iRed).Tezina = Konv.ObjVoDec(Me.lst.Pole("tezina", wi + 1).Trim)
                    Stavki(iRed).Cena = Konv.ObjVoDec(Me.lst.Pole("cena", wi + 1).Trim)
                    Stavki(iRed).Sif_Rasa = Konv.ObjVoStr(Me.lst.Pole("sif-rasa", wi + 1).Trim)
                    Stavki(iRed).ImeRasa = Konv.ObjVoStr(Me.lst.Pole("ime-rasa", wi + 1).Trim)
                    Stavki(iRed).BrMarkicaTatko = Konv.ObjVoStr(Me.lst.Pole("br-markica-t", wi + 1).Trim)
                    Stavki(iRed).BrMarkicaMajka = Konv.ObjVoStr(Me.lst.Pole("br-markica-m", wi + 1).Trim)
                    ' Only type R stores the birth date from the grid; every other type stores
                    ' Konv.DefDatum.
                    If Me.txtTip.Text = "R" Then
                        Stavki(iRed).Datum = Konv.ObjVoDate(Me.lst.Pole("datum-rag", wi + 1))
                    Else
                        Stavki(iRed).Datum = Konv.DefDatum
                    End If
                    ' Running totals: d_Kol sums weights, iUpd sums head counts and d_Vk sums
                    ' weight times price. Example: rows (100 kg, 2) and (50 kg, 4) give d_Kol 150
                    ' and d_Vk 400.
                    d_Kol = d_Kol + Stavki(iRed).Tezina
                    iUpd = iUpd + Stavki(iRed).Broj
                    d_Vk = d_Vk + Stavki(iRed).Tezina * Stavki(iRed).Cena
                    If Me.txtTip.Text = "I" OrElse Me.txtTip.Text = "K" Then
                        iBroj_Grla_MagOE = UnvZemjStoc.DajBrGrla(Me.txtOrgEd.Text.Trim, Me.txtDivizija.Text.Trim, Stavki(iRed).BrMarkica.Trim)
                        If Stavki(iRed).Broj > iBroj_Grla_MagOE Then
                            Msg.Por("a-nedovzalmarkica", Stavki(iRed).BrMarkica & vbCrLf & resTek.GetStrRob("vk-kolic") & ": " & Konv.ObjVoStr(iBroj_Grla_MagOE))
                            Return False
                        End If
                    End If
                End If
            Next
            ' If no row qualified, iRed is still -1 and this leaves an empty array.
            ReDim Preserve Stavki(iRed)

            'pisuva vo bazata
            MojDokrStocar.StavkiStocar = Stavki
            MojDokrStocar.DanDokCena = "N"
            MojDokrStocar.DanMagCena = "N"

            ' The summary row is built only when the division set Sifra_Art and the total weight
            ' is not zero; the zero check also protects the divisions by d_Kol below.
            If (MojDokrStocar.Sifra_Art <> "") And (d_Kol <> 0) Then

                Dim wArt As New BazaArtikl
                Dim sWSifra_Tar As String
                Dim dWTar_POsn As Decimal

                If wArt.Podigni(MojDokrStocar.Sifra_Art, PodigniOpcii.Postoecki, Greska) Then
                    sWSifra_Tar = wArt.Sifra_Tar
                End If
                ' dWTar_POsn is passed in here and then used for both STPOsn and STPOsnPren.
                UnvMater.NajdiPOsnZaArt(MojDokrStocar.Sifra_Art, dWTar_POsn)

                Dim StWStavr(0) As Stavr, iWInd As Integer = 0

                StWStavr(iWInd).STRBr = 1
                StWStavr(iWInd).STSifra_Art = MojDokrStocar.Sifra_Art
                StWStavr(iWInd).STKolic = d_Kol
                ' Document, stock and purchase prices are all the weight-weighted average price;
                ' in the earlier example 400 / 150 ≈ 2.6667.
                StWStavr(iWInd).STDokCena = d_Vk / d_Kol
                StWStavr(iWInd).STMagCena = d_Vk / d_Kol
                StWStavr(iWInd).STNabCena = d_Vk / d_Kol
                StWStavr(iWInd).STPOsn = dWTar_POsn
                StWStavr(iWInd).STPOsnPren = dWTar_POsn

                StWStavr(iWInd).STPTar = sWSifra_Tar
                StWStavr(iWInd).STVlIzl = MojDokrStocar.VlIzl

                StWStavr(iWInd).STUces = 0
                StWStavr(iWInd).STDanDokCena = "N"
                StWStavr(iWInd).STDanMagCena = "N"

                StWStavr(iWInd).STCenaIznos = ""
                StWStavr(iWInd).STKod_Danok = ""
                StWStavr(iWInd).STTros = ""
                StWStavr(iWInd).STKontrSer = ""
                StWStavr(iWInd).STImeMat = ""
                StWStavr(iWInd).STEdMera = ""
                StWStavr(iWInd).STDobav = ""
                StWStavr(iWInd).STKaloProc = 0
                StWStavr(iWInd).STCrr = ""
                StWStavr(iWInd).STUcesOsn = 0
                StWStavr(iWInd).STUcesKol = 0
                StWStavr(iWInd).STUcesDod = 0
                StWStavr(iWInd).STProc_Rand = 0

                ' The alternative quantity carries the total head count, while STKolic carries the
                ' total weight.
                StWStavr(iWInd).STAlt_Kolic = iUpd

                StWStavr(iWInd).STTrsCena = 0

                StWStavr(iWInd).STNabCenaZadad = ""

                StWStavr(iWInd).STBrAmbal = 0
                StWStavr(iWInd).STNarVrska = ""
                StWStavr(iWInd).STTokenKontr = ""

                StWStavr(iWInd).STSifra_Art_Paket = ""
                StWStavr(iWInd).STKolku_Akcii = 0

                ' Replaces the object's Stavki with this one summary row.
                MojDokrStocar.Stavki = StWStavr

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Clears the object, returns the grid to the narrow layout, and refills every control from the
    ''' cleared object through the same routine the DodeliOdObj event uses.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        Me.MojDokrStocar.Odnovo()

        Me.PostaviKoloni(True)

        Me.MojDokrStocar_DodeliOdObj()
        If Me.txtOrgEd.Visible And Me.txtOrgEd.Enabled Then
            Me.ActiveControl = Me.txtOrgEd
        End If
        Me.cmdPredloziPrenos.Visible = False
    End Sub

    ''' <summary>
    ''' On moving to a row whose tag is still empty, the birth date is pre-filled with the document
    ''' date.
    ''' </summary>
    Private Sub lst_VoNovaRedica(ByVal KojaRedica As Integer) Handles lst.VoNovaRedica
        If (Me.txtBrMarkica.Text = "") Then
            Me.txtDatumRag.DatumBox.Value = Me.txtDatumDok.Value
        End If
    End Sub

    ''' <summary>
    ''' Copies the header into the controls, then chooses the column layout: the wide one only for
    ''' type R. It copies StavkiStocar into Stavki and redraws the grid from it with a trailing
    ''' blank row. If Broj_nal is non-zero it shows a message and calls Ponisti_Akc(True).
    ''' </summary>
    Private Sub MojDokrStocar_DodeliOdObj() Handles MojDokrStocar.DodeliOdObj
        With MojDokrStocar

            Me.txtOrgEd.Text = .Sifra_oe
            Me.txtSifraDok.Text = .Sifra_dok
            Me.txtBrDok.Text = .Broj_dok
            Me.txtDatumDok.Value = .Datum_dok
            Me.txtTrosMesto.Text = .Sifra_TrosM
            Me.txtDivizija.Text = .Sifra_Div
            Me.txtTip.Text = .Tip
            If Me.txtTip.Text = "R" Then
                Me.PostaviKoloni(False)
            Else
                Me.PostaviKoloni(True)
            End If

            ' For an empty StavkiStocar UBound is -1, so Stavki becomes empty, nothing is copied
            ' and the loop below does not run.
            Dim WUB1 As Integer = UBound(.StavkiStocar)
            ReDim Stavki(WUB1)
            Array.Copy(.StavkiStocar, Stavki, WUB1 + 1)

            Me.lst.PocniCrtanje()
            Me.lst.BrisiLista()

            For i As Integer = 0 To WUB1     'dodeli ama prikazi
                Dim ri As Integer = i
                ' The nine cells must follow the column order from NacrtajEkran: tag, count,
                ' weight, price, father tag, mother tag, birth date, breed code, breed name.
                Dim Arr() As String = {Stavki(ri).BrMarkica, _
                                       Konv.ObjVoStr(Stavki(ri).Broj), _
                                       Konv.ObjVoStr(Stavki(ri).Tezina), _
                                       Konv.ObjVoStr(Stavki(ri).Cena), _
                                       Stavki(ri).BrMarkicaTatko, _
                                       Stavki(ri).BrMarkicaMajka, _
                                       Stavki(ri).Datum.ToString, _
                                       Stavki(ri).Sif_Rasa, _
                                       Stavki(ri).ImeRasa}
                Me.lst.DodajRedica(Arr)
            Next

            ' The trailing blank row is where a new item is typed.
            Me.lst.DodajRedica()

            Me.lst.ZavrsiCrtanjeBezFokus()
            Me.lst.PocniBezFokus()

            If MojDokrStocar.Broj_nal <> 0 Then
                Msg.Por("proknizan")
                Me.Ponisti_Akc(True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The object's header always holds the text of each control as of its last Validated event.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        MojDokrStocar.Sifra_oe = txtOrgEd.Text
    End Sub
    Private Sub txtSifraDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraDok.Validated
        MojDokrStocar.Sifra_dok = Me.txtSifraDok.Text
    End Sub
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDokrStocar.Broj_dok = Me.txtBrDok.Text
        ' After the number is validated, focus jumps to the date field.
        Me.ActiveControl = Me.txtDatumDok
    End Sub
    Private Sub txtDatumDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDok.Validated
        MojDokrStocar.Datum_dok = Me.txtDatumDok.Value
    End Sub
    Private Sub txtTrosMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrosMesto.Validated
        MojDokrStocar.Sifra_TrosM = Me.txtTrosMesto.Text
    End Sub
    ''' <summary>
    ''' Also loads the division. On success it stores the next division and the division's article,
    ''' which ProveriStavki later uses for the summary row; if the load fails, the earlier values
    ''' remain.
    ''' </summary>
    Private Sub txtDivizija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDivizija.Validated
        MojDokrStocar.Sifra_Div = txtDivizija.Text

        Dim Greska As Greski

        Dim wDiv As New BazaDivizii
        With MojDokrStocar
            If wDiv.Podigni(.Sifra_Div, PodigniOpcii.Postoecki, Greska) Then
                .Sifra_Div_Sled = wDiv.Sledna_Div
                .Sifra_Art = wDiv.Sifra_Art
            End If
        End With
    End Sub
    ''' <summary>
    ''' The check's result is ignored here, so a mismatch only shows its message. The layout is wide
    ''' only for R, and the transfer button is visible only for K.
    ''' </summary>
    Private Sub txtTip_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip.Validated
        MojDokrStocar.Tip = txtTip.Text
        ProveriTipSoSifDok()

        If Me.txtTip.Text = "R" Then
            Me.PostaviKoloni(False)
        Else
            Me.PostaviKoloni(True)
        End If

        If Me.txtTip.Text = "K" Then
            Me.cmdPredloziPrenos.Visible = True
        Else
            Me.cmdPredloziPrenos.Visible = False
        End If

    End Sub

    Private Function ProveriTipSoSifDok() As Boolean
        With MojDokrStocar
            If Not (.Sifra_dok = "") Then
                If .Tip = "R" OrElse .Tip = "V" Then
                    If Not (.VlIzl = "V") Then
                        Msg.Por("VnVlezTipDok")
                        Return False
                    End If
                End If

                If .Tip = "K" AndAlso .Sifra_Za <> "3" Then
                    Msg.Por("dokpren")
                    Return False
                End If

                If .Tip = "I" Then
                    If Not .VlIzl = "I" Then
                        Msg.Por("neddok")
                        Return False
                    End If
                End If

                If .Tip = "K" Then
                    .Sifra_prim = Me.txtOrgEd.Text
                End If

            End If
        End With
        Return True
    End Function


    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' An empty array, so no left-menu entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Pom() As String

        ReDim Pom(-1)
        Return Pom
    End Function

#End Region

    ''' <summary>
    ''' A document number is proposed through SledenBroj only when the field is empty on entry.
    ''' </summary>
    Private Sub txtBroj_dok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If Me.txtBrDok.Text = "" Then
            Me.txtBrDok.Text = MojDokrStocar.SledenBroj()
        End If
    End Sub

    ''' <summary>
    ''' Defaults the head count to 1 and selects it so that typing replaces it.
    ''' </summary>
    Private Sub txtBrGrla_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrGrla.Enter
        If Me.txtBrGrla.Text = "" Then
            Me.txtBrGrla.Text = "1"
            Me.txtBrGrla.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' When the price is empty or zero, it is looked up by org unit, division and the current row's
    ''' tag.
    ''' </summary>
    Private Sub txtCena_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Enter
        'definiraj cena
        If Konv.ObjVoDec(txtCena.Text) = 0 Then
            Me.txtCena.Text = Konv.ObjVoStr(UnvZemjStoc.DajSostStocarCena(Me.txtOrgEd.Text.Trim, Me.txtDivizija.Text.Trim, Me.txtBrMarkica.Text.Trim))
        End If
    End Sub


    Private Sub cmdPredloziPrenos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredloziPrenos.Click
        PredloziZaPrenos()
    End Sub

    ''' <summary>
    ''' F7 does the same as the button, but only while the button is visible, that is, for type K.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If (e.KeyCode = Keys.F7) AndAlso (Me.cmdPredloziPrenos.Visible = True) Then
            PredloziZaPrenos()
        End If
    End Sub
    ''' <summary>
    ''' Raised by the object when it changes the document number; the text box is updated to match.
    ''' </summary>
    Private Sub MojDokr_SmenetBroj() Handles MojDokrStocar.SmenetBroj
        Me.txtBrDok.Text = Me.MojDokrStocar.Broj_dok
    End Sub
    ''' <summary>
    ''' True hides the five pedigree columns (width 0, read-only) and narrows the grid to 500,
    ''' enough for the 370 pixels of tag, count, weight and price. False restores their widths,
    ''' makes four of them editable and widens the grid to 900; the breed-name column's read-only
    ''' flag is not changed.
    ''' </summary>
    Private Sub PostaviKoloni(ByVal Skrij As Boolean)
        If Skrij Then
            Me.lst.PoleSetSirina("br-markica-t", 0)
            Me.lst.PoleSetSirina("br-markica-m", 0)
            Me.lst.PoleSetSirina("datum-rag", 0)
            Me.lst.PoleSetSirina("sif-rasa", 0)
            Me.lst.PoleSetSirina("ime-rasa", 0)
            Me.lst.PoleSetReadOnly("br-markica-t", True)
            Me.lst.PoleSetReadOnly("br-markica-m", True)
            Me.lst.PoleSetReadOnly("datum-rag", True)
            Me.lst.PoleSetReadOnly("sif-rasa", True)
            Me.lst.PoleSetReadOnly("ime-rasa", True)
            Me.lst.Width = 500
        Else
            Me.lst.PoleSetSirina("br-markica-t", 150)
            Me.lst.PoleSetSirina("br-markica-m", 150)
            Me.lst.PoleSetSirina("datum-rag", 90)
            Me.lst.PoleSetSirina("sif-rasa", 70)
            Me.lst.PoleSetSirina("ime-rasa", 90)
            Me.lst.PoleSetReadOnly("br-markica-t", False)
            Me.lst.PoleSetReadOnly("br-markica-m", False)
            Me.lst.PoleSetReadOnly("datum-rag", False)
            Me.lst.PoleSetReadOnly("sif-rasa", False)
            Me.lst.Width = 900
        End If
    End Sub

    Private Function DaliPostoiBrMarkica() As Boolean
        Dim Rez As Boolean = False
        If Me.txtTrosMesto.Text.Trim <> "" AndAlso Me.txtDivizija.Text.Trim <> "" AndAlso Me.txtBrMarkica.Text.Trim <> "" Then
            ' The type is trimmed and upper-cased here, while the other handlers compare
            ' txtTip.Text as it stands.
            Dim sTip As String = Me.txtTip.Text.Trim.ToUpper
            If sTip = "K" OrElse sTip = "I" Then
                If UnvZemjStoc.ProveriBrMarkica(Me.txtOrgEd.Text.Trim, Me.txtDivizija.Text.Trim, Me.txtBrMarkica.Text.Trim) Then
                    Rez = True
                Else
                    Msg.Por("a-mark-ne-postoi")
                    Me.txtBrMarkica.Text = ""
                    Rez = False
                End If
            ElseIf sTip = "R" OrElse sTip = "V" Then
                If Not DaliPostoiMarkica_RV() Then
                    Msg.Por("a-mark-postoi")
                    Me.txtBrMarkica.Text = ""
                    Rez = False
                Else
                    Rez = True
                End If
            Else
                Rez = True
            End If
        Else
            Rez = True
        End If
        Return Rez
    End Function

    ''' <summary>
    ''' Returns False when the tag appears in another grid row. It also returns False when the count
    ''' or price is still empty and the tag already exists in stock; the stock lookup happens only
    ''' in that case.
    ''' </summary>
    Private Function DaliPostoiMarkica_RV() As Boolean
        Dim wubi As Integer = Me.lst.BrojNaRedici

        For wi As Integer = 0 To wubi - 1

            Dim sBrMark As String = Me.lst.Pole("br-markica", wi + 1).Trim
            If sBrMark = Me.txtBrMarkica.Text.Trim AndAlso wi <> Me.lst.TekRed Then
                Return False
            End If
        Next
        If Me.txtBrGrla.Text.Trim = "" OrElse Me.txtCena.Text.Trim = "" Then
            If UnvZemjStoc.ProveriBrMarkica(Me.txtOrgEd.Text.Trim, Me.txtDivizija.Text.Trim, Me.txtBrMarkica.Text.Trim) Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Clears the grid and calls a stored procedure with cost place and division as integers, the
    ''' org unit and the document date. Each returned record becomes a row holding only tag, count
    ''' and price, and the grid is finished with a blank row on success and on failure.
    ''' </summary>
    Private Sub PredloziZaPrenos()
        Dim cmd As New SqlClient.SqlCommand, BrStav As Integer, Golemina, UBstav As Integer
        Dim Dr As SqlClient.SqlDataReader = Nothing, Arr() As String

        BrStav = -1
        Golemina = 100
        ReDim Stavki(Golemina)
        UBstav = UBound(Stavki)
        Me.lst.PocniCrtanje()
        Me.lst.BrisiLista()

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajDokrStocarZaPrenos"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", Konv.ObjVoInt(Me.txtTrosMesto.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Me.txtDivizija.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Me.txtOrgEd.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", Me.txtDatumDok.Value))
            End With

            Dr = cmd.ExecuteReader

            While Dr.Read
                ' Nine cells in column order; weight, pedigree and breed are left empty and the
                ' date is Konv.DefDatum.
                ReDim Arr(8)
                Arr(0) = Konv.ObjVoStr(Dr.Item("BrMarkica"))
                Arr(1) = Konv.ObjVoStr(Dr.Item("Broj"))
                Arr(2) = ""
                Arr(3) = Konv.ObjVoStr(Dr.Item("Cena"))
                Arr(4) = ""
                Arr(5) = ""
                Arr(6) = Konv.DefDatum.ToString
                Arr(7) = ""
                Arr(8) = ""
                Me.lst.DodajRedica(Arr)
            End While
            Dr.Close()
            Me.lst.DodajRedica()
            Me.lst.ZavrsiCrtanjeBezFokus()
            Me.lst.PocniBezFokus()

        Catch ex As Exception
            Try
                ' On failure the grid is finished and the message is shown. Closing the reader is
                ' attempted, and it may still be Nothing.
                Dr.Close()
            Catch ex2 As Exception
            End Try
            Me.lst.DodajRedica()
            Me.lst.ZavrsiCrtanjeBezFokus()
            Me.lst.PocniBezFokus()
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The command is built here but handed unexecuted to the selection dialog. A non-empty chosen
    ''' tag is written into the tag editor, and an empty one leaves it unchanged.
    ''' </summary>
    Private Sub PredloziMarkici(ByVal wSifra_OE As String, ByVal wSifra_Div As String)
        Dim cmd As New SqlClient.SqlCommand, BrMarkici As String

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PredloziBrMarkici"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(wSifra_OE)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(wSifra_Div)))
            End With

            Dim forma As New frmSelektBrMarkica(cmd, wSifra_OE, wSifra_Div)
            forma.ShowDialog()
            BrMarkici = forma.OdbranaBrMarkica
            If BrMarkici.Trim <> "" Then
                Me.txtBrMarkica.Text = BrMarkici
            End If
            forma.Close()
            forma.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The F12 picker works only for types K and I, the same types whose tags must already exist in
    ''' stock.
    ''' </summary>
    Private Sub txtBrMarkica_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrMarkica.KeyUp
        If e.KeyCode = Keys.F12 Then
            If Me.txtTip.Text = "K" OrElse Me.txtTip.Text = "I" Then
                PredloziMarkici(Me.txtOrgEd.Text.Trim, Me.txtDivizija.Text.Trim)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the type is empty and a document code exists, proposes it from the document kind:
    ''' Sifra_Za "1" gives I, "3" gives K and anything else gives R, with the matching column
    ''' layout. The button and the object's Tip wait for txtTip_Validated; if the kind cannot be
    ''' loaded, the type stays empty.
    ''' </summary>
    Private Sub txtTip_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTip.Enter
        Dim Greska As Greski
        If Me.txtTip.Text = "" AndAlso Me.txtSifraDok.Text <> "" Then
            Dim bazaTip As New BazaTipDok
            If bazaTip.Podigni(Me.txtSifraDok.Text, PodigniOpcii.Postoecki, Greska) Then
                If bazaTip.Sifra_Za = "1" Then
                    Me.txtTip.Text = "I"
                    PostaviKoloni(True)
                ElseIf bazaTip.Sifra_Za = "3" Then
                    Me.txtTip.Text = "K"
                    PostaviKoloni(True)
                Else
                    Me.txtTip.Text = "R"
                    PostaviKoloni(False)
                End If
            End If
        End If
    End Sub
End Class
