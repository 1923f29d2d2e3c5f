' Opens an editor for the items of an existing document: each row shows the stored code, name,
' unit, tax rate, price, discount and quantity next to editable "(k)" copies of the quantity,
' price and discount, plus hidden tax and flag columns. The constructor stores the document, its
' items and the settings; NacrtajEkran builds the grid, fills it through NapolniStavki and lays
' out the totals, stock label and buttons. While editing, the field-exit callbacks and the
' row-change callback recompute the totals and check price changes against the original price
' (bBeseCena) and the catalog purchase price. DajRazliki then reads the grid back and returns only
' the rows whose values differ.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' Besides the form, the class holds the price-check rules that decide whether a changed "(k)"
''' price is accepted, only warned about, or refused and reset to the original price.
''' </summary>
Public Class NorrelorSMDokArt
	
	''' <summary>
	''' Bound to this form in NacrtajEkran through ContainerControl.
	''' </summary>
	Private GreskaProv As New ErrorProvider
	''' <summary>
	''' True while one of the three "(k)" fields has focus. MozePreviewNavig and the F4/F5 keys in
	''' LstEdFrm_KeyDown read it.
	''' </summary>
	Private bGridAktiven As Boolean = False
	''' <summary>
	''' Partner code compared with the document's Sifra_Kup; for this partner the lowered-price
	''' warnings and the purchase-price refusal in ProvFixNabcRedica are not raised.
	''' </summary>
	Dim KomintPrenSmetka As String = "660663"

       Dim resMat As ResN = ResNasi.ResMatDaj
	''' <summary>
	''' Original price of the current row, reloaded from txtCena by both NCena_Izlez and
	''' ProvFixNabcRedica. It is both the base for the difference checks and the value written back
	''' when a change is refused.
	''' </summary>
	Dim bBeseCena As Decimal = 0D
	Private bSifraOe As String
       Private bMojDokr As BazaDokr
       Private bNabCKatArtBezDDV As String
       Private bacStavr() As Stavr
	
	Private bCenaFormat As String
	Private bVkCenaFormat As String
       ''' <summary>
       ''' "D" flags. bPreduprDobPriPriem enables the supplier warning in ProvDobav; bTesnaMaska
       ''' selects the narrow layout, which hides the LAN column and puts the "(k)" quantity before
       ''' the "(k)" price.
       ''' </summary>
       Private bPreduprDobPriPriem, bTesnaMaska As String
	
	'Dozvoli promena na nabavncata cena vo sekoj dokument:
       Dim acTxGrOrgPredlNabc() As String 'Dozvoley grupa od orgmesta
       Dim acTxTipdPredlNabcGrupa() As String 'dozvoley podgrupa od tipdok

       ''' <summary>
       ''' Positive PredvidenaCena is one of the conditions in NCena_Izlez that turns on the
       ''' fixed-price confirmation.
       ''' </summary>
       Private PredvidenaCena, PredvidenaCenaM As Integer


       ''' <summary>
       ''' One changed row as returned by DajRazliki: the original values (DokCena, Uces, Kolic)
       ''' next to the edited ones (nDokCena, nUces, nKolic), plus the stored price and tax fields
       ''' and the NovE flag, which is "D" for rows added through CistoNov.
       ''' </summary>
       Public Structure SMDokArt
           Public Sifra_Art As String
           Public MagCena, POsnPren, POsn As Decimal
           Public PTar As String
           Public DokCena, Uces, Kolic As Decimal
           Public nDokCena, nUces, nKolic As Decimal
           Public NovE As String
           Public STLAN As String
       End Structure

       ''' <summary>
       ''' Only stores its arguments; the grid and its rows are built later in NacrtajEkran, which
       ''' reads these fields.
       ''' </summary>
       Sub New(ByVal AktMoznost As String _
               , ByVal wSifraOe As String _
               , ByVal wacStavki() As Stavr _
               , ByVal wMojDokr As BazaDokr _
               , ByVal NabCKatArtBezDDV As String _
               , ByVal wPreduprDobPriPriem As String _
               , ByVal wTesnaMaska As String _
               , ByVal GrOrgPredlNabC() As String _
               , ByVal TxTipdPredlNabcGrupa As String _
               , ByVal wPredvCena As Integer)
           MyBase.New("", AktMoznost)

           Me.bSifraOe = wSifraOe
           Me.bacStavr = wacStavki
           Me.bMojDokr = wMojDokr
           Me.bNabCKatArtBezDDV = NabCKatArtBezDDV
           Me.bPreduprDobPriPriem = wPreduprDobPriPriem
           Me.bTesnaMaska = wTesnaMaska
           Me.acTxGrOrgPredlNabc = GrOrgPredlNabC
           ' The group setting is a comma-separated list of document types. TrebaPredlNab looks up
           ' the document's type in the resulting array with an exact match, so the entries must
           ' not contain spaces around the commas.
           Me.acTxTipdPredlNabcGrupa = TxTipdPredlNabcGrupa.Split(","c)
           PredvidenaCena = wPredvCena

           ' Sets the decimal places and upper limits of the total and price fields; the format
           ' strings in bVkCenaFormat and bCenaFormat are then used for every total and price this
           ' form writes.
           Me.txtC.PostaviFormat(2, 2, 999999999, bVkCenaFormat)
           Me.txtCena.PostaviFormat(2, 4, 999999999, bCenaFormat)
  
           InitializeComponent()

           'Add any initialization after the InitializeComponent() call
       End Sub

       Protected Overrides Function ImeIzvestaj() As String
           Return ""
       End Function

       ''' <summary>
       ''' Builds the whole screen in one pass: header, grid columns, the rows from bacStavr, the
       ''' totals line, the stock label and the three buttons, then attaches the key handler.
       ''' </summary>
       Protected Overrides Sub NacrtajEkran()

           GreskaProv.ContainerControl = Me
           OpstiPodatociForma("", 280, TekProm.fontTekNum, 9, 900)
 
           SetirajParamForma(TekProm.TipoviMaski.Gusta)

           KonfPrvGoreY = 2
           Me.NovContainer(Me.pnlLev)
           NovBezGroup()

           Me.DodPoleMe("m-interen", 13, Me.lblInterenBroj, Me.lbltxtInterenBroj)

           Dim wCsk As String

           ' The header label tells the user whether the document's prices include tax; the same
           ' DanDokCena flag later decides whether the totals strip tax out of the "(k)" price.
           If bMojDokr.DanDokCena = "D" Then
               wCsk = resTek.GetStrRob("fakt-ceni-se-so-danok")
           Else
               wCsk = resTek.GetStrRob("fakt-ceni-se-bez-danok")
           End If
           Me.DodLabelaMeDesno(1, 15, Me.lbltxtCenSoDanok, wCsk, 20)

           Me.lbltxtInterenBroj.Font = New Font(Me.lbltxtInterenBroj.Font.Name, Me.lbltxtInterenBroj.Font.Size + 3, FontStyle.Regular)

           ZavrsiNovBezGroup()

           Dim fTxt As New Font(TekProm.fontTekNum, 10)
           Dim fTekst As New Font(TekProm.fontTek, 10)
           Me.txtArt.Font = fTxt
           Me.txtLAN.Font = fTxt
           Me.txtEdMera.Font = fTekst
           Me.txtImeArt.Font = fTekst
           If TekParam.P_KirLatImeArt = "L" Then
               Me.txtImeArt.Font = fTxt
           End If
           Me.txtCena.Font = fTxt
           Me.txtUces.Font = fTxt
           Me.txtKolic.Font = fTxt
           Me.txtMagCena.Font = fTxt
           Me.txtnCena.Font = fTxt
           Me.txtnUces.Font = fTxt
           Me.txtnKolic.Font = fTxt

           NovBezGroup()

           'Napravi listbox:
           Me.lstStavki = New NasLstEd("dokart" _
                                     , 2 _
                                     , Me.lbltxtInterenBroj.Top + Me.lbltxtInterenBroj.Height + 2 _
                                     , 980 _
                                     , 400 _
                                     , Nothing _
                                     , True _
                                     , fTxt _
                                     , fTekst)

           Me.lstStavki.MozeBrisenjeRed = False

           'Napravi tabela za unos:
           Dim WidthL, LeftL, Visina, Sirina, Sirina1 As Integer
           Dim SoKol As String = " (k)"


           ' NapolniStavki fills each row from a 17-element array by position, so the order of
           ' these DodajKolona calls fixes the index of every column: art 0, lankod 1, imeart 2,
           ' edmera 3, ddv 4, cena 5, cenasoddv 6, uces 7, kolic 8, magcena 9, three "(k)" columns
           ' 10–12, posn 13, posnpren 14, nove 15, ptar 16.
           With lstStavki
               .PocniCrtanje()
               .SpecFontKoloni = True
               Me.txtArt.MozePageUpDown = False
               .DodajKolona("art", resTek.GetStrRob("p-art"), Me.txtArt, 60)
               ' A width of 0 keeps the column in the row data but hides it, so LAN codes are
               ' still stored in the narrow layout.
               If bTesnaMaska = "D" Then
                   .DodajKolona("lankod", "LAN", Me.txtLAN, 0)
               Else
                   .DodajKolona("lankod", "LAN", Me.txtLAN, 100)
               End If
               .DodajKolona("imeart", resTek.GetStrRob("Ime"), Me.txtImeArt, 260)
               .DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), Me.txtEdMera, 50)
               .DodajKolona("ddv", "%", Me.txtProcDDV, 28)
               .DodajKolona("cena", resTek.GetStrRob("m-cena"), Me.txtCena, 80)
               ' The price-with-tax column is hidden when the prices shown are already the
               ' relevant with-tax or catalog figures; DrugoLoad widens the form by the matching
               ' amount for each case.
               If TekParam.DM5 = "D" OrElse TekParam.UpMal OrElse bNabCKatArtBezDDV = "D" OrElse bMojDokr.DanDokCena = "D" Then
                   .DodajKolona("cenasoddv", resTek.GetStrRob("soddv"), Me.txtCenaSoDDV, 0, True)
               Else
                   .DodajKolona("cenasoddv", resTek.GetStrRob("soddv"), Me.txtCenaSoDDV, 80)
               End If
               .DodajKolona("uces", resTek.GetStrRob("mp-Uces"), Me.txtUces, 60)
               .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), Me.txtKolic, 80)
               .DodajKolona("magcena", resTek.GetStrRob("p-prod_cena"), txtMagCena, 80)
               If bTesnaMaska = "D" Then
                   ' Narrow layout order is quantity, price, discount. The other branch uses
                   ' price, discount, quantity, and NapolniStavki swaps its indexes 10–12 to
                   ' match. Only the quantity column gets an entry callback, which refreshes the
                   ' stock label.
                   .DodajKolona("nkolic", resTek.GetStrRob("p-kolicina") + SoKol, Me.txtnKolic, 80, False, New NasLstEd.IzlezOdPole(AddressOf NKolic_Izlez), New NasLstEd.VlezVoPole(AddressOf NKolic_Vlez))
                   .DodajKolona("ncena", resTek.GetStrRob("m-cena") + SoKol, Me.txtnCena, 80, False, New NasLstEd.IzlezOdPole(AddressOf NCena_Izlez))
                   .DodajKolona("nuces", "Rab" + SoKol, Me.txtnUces, 60, False, New NasLstEd.IzlezOdPole(AddressOf NRabat_Izlez))
                   Me.txtnUces.PostaviFormat(0, 2, 100)
               Else
                   .DodajKolona("ncena", resTek.GetStrRob("m-cena") + SoKol, Me.txtnCena, 80, False, New NasLstEd.IzlezOdPole(AddressOf NCena_Izlez))
                   .DodajKolona("nuces", "Rab" + SoKol, Me.txtnUces, 60, False, New NasLstEd.IzlezOdPole(AddressOf NRabat_Izlez))
                   Me.txtnUces.PostaviFormat(0, 2, 100)
                   .DodajKolona("nkolic", resTek.GetStrRob("p-kolicina") + SoKol, Me.txtnKolic, 80, False, New NasLstEd.IzlezOdPole(AddressOf NKolic_Izlez), New NasLstEd.VlezVoPole(AddressOf NKolic_Vlez))
               End If

               ' Hidden working columns: tax rate used by the totals, tax rate applied to the
               ' stored price, the added-row flag and the tariff. DajRazliki reads all four back.
               .DodajKolona("posn", "", Me.txtPOsn, 0, True)
               .DodajKolona("posnpren", "", Me.txtPOsnPren, 0, True)
               .DodajKolona("nove", "", Me.txtNovE, 0, True)
               .DodajKolona("ptar", "", Me.txtPTar, 0, True)

               .DodajRedica()

               .ZavrsiCrtanje()

               ' OdiVoNovRed runs before the grid leaves a row. If it returns False, the
               ' purchase-price check in ProvFixNabcRedica has rejected the row.
               .PostaviCallBackRutini(AddressOf OdiVoNovRed)

               ' Must follow ZavrsiCrtanje, because the handlers attach to the "(k)" text boxes
               ' that the columns use as editors.
               Me.DodajHandleri()

               .PocniBezFokus()
           End With

           Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtArt, Me.txtLAN, Me.txtImeArt, Me.txtEdMera, Me.txtProcDDV, Me.txtCena, Me.txtCenaSoDDV, Me.txtUces, Me.txtKolic, Me.txtMagCena, Me.txtnCena, Me.txtnUces, Me.txtnKolic, Me.txtPOsn, Me.txtPOsnPren, Me.txtNovE, Me.txtPTar})

           ' Rows are filled only after the editor controls are on the form, and OsveziOdLista
           ' then redraws the grid from the filled list.
           NapolniStavki(Me.bacStavr)
           Me.lstStavki.OsveziOdLista()

           'Dodadi gi glavnite label-i na najdolu:
           Visina = 20 : Sirina = 120 : Sirina1 = 80
           ' With Sirina 120 and Sirina1 80 the four label pairs need 4×120+4×80 = 800 pixels. The
           ' start therefore sits 980−800+90 = 270 pixels right of the grid's left edge, taking
           ' 980 as the grid width given to NasLstEd above.
           LeftL = Me.lstStavki.Left + Me.lstStavki.Width - (4 * Sirina + 4 * Sirina1) + 90
           WidthL = 0
           Sirina += 10

           With lblImeOsn
               .Size = New Size(Sirina - WidthL, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
           End With
           Me.Controls.Add(lblImeOsn)
           lblImeOsn.Text = resTek.GetStrRob("p-nab-vred-bez-ddv")

           LeftL += Sirina - WidthL

           With lblOsn
               .Size = New Size(Sirina1, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
           End With
           Me.Controls.Add(lblOsn)

           LeftL += Sirina1

           WidthL = 30
           With lblImeVlDDV
               .Size = New Size(Sirina - WidthL, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
               .Text = resTek.GetStrRob("p-preth-ddv")
           End With
           Me.Controls.Add(lblImeVlDDV)

           LeftL += Sirina - WidthL

           With lblVlDDV
               .Size = New Size(Sirina1, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
           End With
           Me.Controls.Add(lblVlDDV)

           LeftL += Sirina1

           WidthL = 40
           With lblImeVkupno
               .Size = New Size(Sirina - WidthL, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
               Me.Controls.Add(lblImeVkupno)
               .Text = resTek.GetStrRob("m-vkupno")
           End With

           LeftL += Sirina - WidthL

           With lblVkupno
               .Size = New Size(Sirina1, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
           End With
           Me.Controls.Add(lblVkupno)

           LeftL += Sirina1

           WidthL = 40
           With lblImeVkupnoSite
               .Size = New Size(Sirina - WidthL, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
               Me.Controls.Add(lblImeVkupnoSite)
               .Text = resTek.GetStrRob("m-vkupno-site")
           End With

           LeftL += Sirina - WidthL

           With lblVkupnoSite
               .Size = New Size(Sirina1, Visina)
               .Location = New Point(LeftL, Me.lstStavki.Top + Me.lstStavki.Height + 5)
           End With
           Me.Controls.Add(lblVkupnoSite)

           'Labela za zaliha:
           With lblOpisZaliha
               .Size = New Size(Sirina - WidthL, Visina)
               .Location = New Point(Me.lstStavki.Left + 20, Me.lstStavki.Top + Me.lstStavki.Height + 5)
               .ForeColor = Color.Black
               .Font = fTxt
               .Text = resTek.GetStrRob("p-zaliha")
               .TextAlign = ContentAlignment.MiddleRight
           End With

           Me.Controls.Add(lblOpisZaliha)
           lblOpisZaliha.BringToFront()

           With lblZaliha
               .Size = New Size(Sirina - WidthL, Visina)
               .Location = New Point(lblOpisZaliha.Location.X + lblOpisZaliha.Size.Width + 5, Me.lstStavki.Top + Me.lstStavki.Height + 5)
               .BackColor = Color.LightGreen
               .ForeColor = Color.Black
               .BorderStyle = BorderStyle.FixedSingle
               .Font = fTxt
               .TextAlign = ContentAlignment.MiddleRight
           End With

           Me.Controls.Add(lblZaliha)
           lblZaliha.BringToFront()

           'Kopce za vnatre:
           With cmdPopustDok
               .Size = New Size(100, 40)
               ' Konv.ObjVoInt turns the division result into an integer; subtracting half of the
               ' 100-pixel width centres the button under the grid.
               .Location = New Point(Konv.ObjVoInt(Me.lstStavki.Width / 2) - 50, Me.lstStavki.Top + Me.lstStavki.Height + 30)
               .BackColor = Color.WhiteSmoke
               .Text = resTek.GetStrRob("m-rabat") & "[%] " & " (F6)"
               .TabStop = False
           End With

           Me.Controls.Add(cmdPopustDok)

           With Me.cmdNovArt
               .Size = New Size(100, 40)
               .Location = New Point(Me.lstStavki.Left + Me.lstStavki.Width - cmdNovArt.Width * 2, Me.lstStavki.Top + Me.lstStavki.Height + 30)
               .BackColor = Color.LightPink
               .Text = resTek.GetStrRob("nov-art")
               .TabStop = False
           End With

           Me.Controls.Add(cmdNovArt)

           With cmdPrebar
               .Size = New Size(100, 40)
               .Location = New Point(Me.lstStavki.Left + Me.lstStavki.Width - cmdPrebar.Width * 4, Me.lstStavki.Top + Me.lstStavki.Height + 30)
               .BackColor = Color.LightBlue
               .Text = resTek.GetStrRob("p-baraj") + " (F10)"
               .TabStop = False
           End With

           Me.Controls.Add(cmdPrebar)

           ' Adds a second KeyDown handler for F4 and F5, next to Me_KeyDown, which handles F10
           ' and F6.
           AddHandler Me.KeyDown, AddressOf LstEdFrm_KeyDown

       End Sub

       ''' <summary>
       ''' Sets the form width after loading. Starting from 1040, it adds 40 when the with-tax
       ''' column is hidden, 10 in the narrow layout, and 80 otherwise.
       ''' </summary>
       Protected Overrides Sub DrugoLoad()

           ForsirajNajlevo()

           Dim WzForm As Integer

           WzForm = 1040
           If TekParam.DM5 = "D" OrElse TekParam.UpMal OrElse bNabCKatArtBezDDV = "D" OrElse bMojDokr.DanDokCena = "D" Then
               WzForm += 40
           Else
               If bTesnaMaska = "D" Then
                   WzForm += 10
               Else
                   WzForm += 80
               End If
           End If
           Me.Width = WzForm

           Me.Parkiraj()
       End Sub

       ''' <summary>
       ''' Enter events set bGridAktiven and Leave events clear it, so the flag is true only while a
       ''' "(k)" field has focus.
       ''' </summary>
       Private Sub DodajHandleri()
           AddHandler Me.txtnCena.Enter, AddressOf Pole_Enter1
           AddHandler Me.txtnUces.Enter, AddressOf Pole_Enter1
           AddHandler Me.txtnKolic.Enter, AddressOf Pole_Enter1
           AddHandler Me.txtnCena.Leave, AddressOf Pole_Enter
           AddHandler Me.txtnUces.Leave, AddressOf Pole_Enter
           AddHandler Me.txtnKolic.Leave, AddressOf Pole_Enter
       End Sub

       ''' <summary>
       ''' Base navigation is turned off while a "(k)" field is being edited.
       ''' </summary>
       Protected Overrides Function MozePreviewNavig() As Boolean

           If bGridAktiven Then
               Return False
           Else
               Return True
           End If

       End Function
       ''' <summary>
       ''' Attached to the Leave events of the "(k)" fields, despite its name.
       ''' </summary>
       Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
           bGridAktiven = False
       End Sub
       ''' <summary>
       ''' Attached to the Enter events of the "(k)" fields.
       ''' </summary>
       Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
           bGridAktiven = True
       End Sub

       ''' <summary>
       ''' Row-change callback of the grid; a False result from the purchase-price check stops the
       ''' move.
       ''' </summary>
       Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
           If Not ProvFixNabcRedica() Then Return False
           Return True
       End Function

       ''' <summary>
       ''' Returns True and sets KadeDupla to the first row other than NaKojaRedica whose code
       ''' matches exactly, without trimming. An empty code never matches. CistoNov passes −1 so
       ''' that every row counts.
       ''' </summary>
       Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
           Dim i As Integer
           Dim SifArt As String
           If wSifArt = "" Then Return False
           With Me.lstStavki

               For i = 1 To .BrojNaRedici
                   SifArt = .Pole("art", i)
                   If SifArt = wSifArt Then
                       If i <> NaKojaRedica Then
                           KadeDupla = i
                           Return True
                       End If
                   End If
               Next

           End With
           Return False
       End Function

       ''' <summary>
       ''' Returns the index of the last row with a non-blank code, or 0 when every row is blank.
       ''' Blank rows between filled ones are passed over.
       ''' </summary>
       Private Function NajdiPoslednaPolnaRedica() As Integer
           Dim i As Integer
           Dim SifArt As String

           NajdiPoslednaPolnaRedica = 0
           With Me.lstStavki
               For i = 1 To .BrojNaRedici
                   SifArt = .Pole("art", i).Trim
                   If SifArt <> "" Then
                       NajdiPoslednaPolnaRedica = i
                   End If
               Next
           End With

       End Function

       ''' <summary>
       ''' Rebuilds the grid from the stored items and always ends with one empty row for input;
       ''' with Nothing only that empty row is added.
       ''' </summary>
       Private Sub NapolniStavki(ByVal acStavr() As Stavr)
           Dim acS() As String
           Dim wCena As Decimal
           Dim i, j, ih2 As Integer

           Me.lstStavki.PocniCrtanje()
           Me.lstStavki.BrisiLista()

           If acStavr Is Nothing Then
               Me.lstStavki.DodajRedica()
               Me.lstStavki.ZavrsiCrtanjeBezFokus()
               Me.lstStavki.PocniBezFokus()
               Return
           End If

           j = UBound(acStavr)
           For i = 0 To j
               ih2 = i
               ' The with-tax display price. For example, when the document prices exclude tax,
               ' STDokCena 100 and STPOsnPren 18 give Round(100×1.18, 3) = 118.000, shown as
               ' "118". When they include tax, the stored price is shown unchanged.
               If bMojDokr.DanDokCena = "D" Then
                   wCena = acStavr(ih2).STDokCena
               Else
                   wCena = Math.Round(acStavr(ih2).STDokCena * (1 + (acStavr(ih2).STPOsnPren / 100)), 3)
               End If
               ' The two branches differ only in the order of indexes 10–12, which follows the
               ' "(k)" column order chosen in NacrtajEkran. Each "(k)" value starts as a copy of
               ' the stored value, so unchanged rows compare equal in DajRazliki.
               If bTesnaMaska = "D" Then
                   ' Index 4 fills the visible "%" column with STPOsn. Index 15 marks the row as
                   ' loaded ("N") rather than added.
                   ReDim acS(16)

                   acS(0) = acStavr(ih2).STSifra_Art
                   acS(1) = Konv.ObjVoStr(acStavr(ih2).STAlt_Sifra)

                   acS(2) = acStavr(ih2).STImeArt

                   acS(3) = acStavr(ih2).STEdMera

                   acS(4) = acStavr(ih2).STPOsn.ToString
                   acS(5) = acStavr(ih2).STDokCena.ToString("0.00##")
                   acS(6) = wCena.ToString("0.##")
                   acS(7) = acStavr(ih2).STUces.ToString("0.##")
                   acS(8) = acStavr(ih2).STKolic.ToString("0.###")
                   acS(9) = acStavr(ih2).STMagCena.ToString("0.00##")
                   acS(10) = acStavr(ih2).STKolic.ToString("0.###")
                   acS(11) = acStavr(ih2).STDokCena.ToString("0.00##")
                   acS(12) = acStavr(ih2).STUces.ToString("0.##")
                   acS(13) = acStavr(ih2).STPOsn.ToString
                   acS(14) = acStavr(ih2).STPOsnPren.ToString
                   acS(15) = "N"
                   acS(16) = ""
               Else
                   ReDim acS(16)

                   acS(0) = acStavr(ih2).STSifra_Art
                   acS(1) = Konv.ObjVoStr(acStavr(ih2).STAlt_Sifra)

                   acS(2) = acStavr(ih2).STImeArt
                   acS(3) = acStavr(ih2).STEdMera
                   acS(4) = acStavr(ih2).STPOsn.ToString

                   acS(5) = acStavr(ih2).STDokCena.ToString("0.00##")
                   acS(6) = wCena.ToString("0.##")
                   acS(7) = acStavr(ih2).STUces.ToString("0.##")
                   acS(8) = acStavr(ih2).STKolic.ToString("0.###")
                   acS(9) = acStavr(ih2).STMagCena.ToString("0.00##")
                   acS(10) = acStavr(ih2).STDokCena.ToString("0.00##")
                   acS(11) = acStavr(ih2).STUces.ToString("0.##")
                   acS(12) = acStavr(ih2).STKolic.ToString("0.###")
                   acS(13) = acStavr(ih2).STPOsn.ToString
                   acS(14) = acStavr(ih2).STPOsnPren.ToString
                   acS(15) = "N"
                   acS(16) = ""
               End If

               Me.lstStavki.DodajRedica(acS)
           Next

           ' The trailing empty row lets the user keep typing after the last item.
           Me.lstStavki.DodajRedica()
           Me.lstStavki.ZavrsiCrtanjeBezFokus()
           Me.lstStavki.PocniBezFokus()

       End Sub

       ''' <summary>
       ''' Walks every row with a non-blank code and collects those whose edited quantity, discount
       ''' or price differs from the stored one. Rows with a sign conflict only produce a message
       ''' and are left out.
       ''' </summary>
       Public Function DajRazliki() As SMDokArt()
           Dim dRazliki() As SMDokArt
           Dim i, brRazl, brraz, maxRazl As Integer

           Dim MagCena, POsnPren, POsn, Kolic, Uces, DokCena, nUces, nKolic, nDokCena As Decimal
           Dim NovE, PTar, SifArt As String
           Dim Proveri As Boolean

           ' The result array grows in blocks of 1000 and is cut down to the used length at the
           ' end.
           maxRazl = 1000
           ReDim dRazliki(maxRazl)
           brRazl = -1
           brraz = Me.lstStavki.BrojNaRedici
           Proveri = True
           For i = 1 To brraz
               SifArt = Me.lstStavki.Pole("art", i).Trim
               If SifArt <> "" Then
                   MagCena = Konv.ObjVoDec(Me.lstStavki.Pole("magcena", i))
                   POsn = Konv.ObjVoDec(Me.lstStavki.Pole("posn", i))
                   POsnPren = Konv.ObjVoDec(Me.lstStavki.Pole("posnpren", i))
                   Kolic = Konv.ObjVoDec(Me.lstStavki.Pole("kolic", i))
                   Uces = Konv.ObjVoDec(Me.lstStavki.Pole("uces", i))
                   DokCena = Konv.ObjVoDec(Me.lstStavki.Pole("cena", i))

                   nKolic = Konv.ObjVoDec(Me.lstStavki.Pole("nkolic", i))
                   nUces = Konv.ObjVoDec(Me.lstStavki.Pole("nuces", i))
                   nDokCena = Konv.ObjVoDec(Me.lstStavki.Pole("ncena", i))

                   NovE = Konv.ObjVoStr(Me.lstStavki.Pole("nove", i))
                   PTar = Konv.ObjVoStr(Me.lstStavki.Pole("ptar", i))

                   ' AndAlso binds tighter than OrElse, so this is true only when the original and
                   ' edited quantities have opposite signs. For example, Kolic 5 and nKolic −2 is
                   ' caught, while a zero on either side is not.
                   If Kolic < 0 AndAlso nKolic > 0 OrElse Kolic > 0 AndAlso nKolic < 0 Then
                       Msg.Por("obrlikv-art-drznak-kolic", SifArt)
                   Else
                       ' The edited quantity's sign must agree with the document's Znak: a
                       ' positive document rejects negative quantities and a negative one rejects
                       ' positive quantities. Zero passes both checks.
                       If nKolic < 0 AndAlso bMojDokr.Znak > 0 OrElse nKolic > 0 AndAlso bMojDokr.Znak < 0 Then
                           Msg.Por("obrlikv-art-drznak", SifArt)
                       Else
                           ' An added row starts with quantity and discount copied into both sets
                           ' of columns, so it is returned only after one of its "(k)" values is
                           ' changed.
                           If Kolic = nKolic AndAlso Uces = nUces AndAlso DokCena = nDokCena Then
                           Else
                               brRazl += 1
                               If brRazl > maxRazl Then
                                   maxRazl += 1000
                                   ReDim Preserve dRazliki(maxRazl)
                               End If
                               With dRazliki(brRazl)
                                   .Sifra_Art = SifArt
                                   .MagCena = MagCena
                                   .POsn = POsn
                                   .POsnPren = POsnPren
                                   .Kolic = Kolic
                                   .Uces = Uces
                                   .DokCena = DokCena

                                   .nKolic = nKolic
                                   .nUces = nUces
                                   .nDokCena = nDokCena

                                   .NovE = NovE
                                   .PTar = PTar
                               End With
                           End If
                       End If
                   End If
               End If
           Next
           ' When nothing changed, brRazl is still −1 and the array becomes empty (length 0), not
           ' Nothing.
           ReDim Preserve dRazliki(brRazl)
           DajRazliki = dRazliki
       End Function

       ''' <summary>
       ''' Adds an article chosen from the catalog as a new row and then puts focus back on the
       ''' "(k)" quantity field.
       ''' </summary>
       Private Sub cmdNovArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNovArt.Click
           CistoNov()
           Parkiraj()
       End Sub
       Private Sub cmdPopustDok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPopustDok.Click
           LosoNoNemamKakoPopust()

       End Sub
       Private Sub cmdPrebar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrebar.Click
           CistoPrebaraj()
           Parkiraj()
       End Sub
       ''' <summary>
       ''' Handles F10 (search) and F6 (whole-document discount) for the form; F4 and F5 are handled
       ''' in LstEdFrm_KeyDown.
       ''' </summary>
       Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
           If e.KeyCode = Keys.F10 Then 'F10
               CistoPrebaraj()
               e.Handled = True
           ElseIf e.KeyCode = Keys.F6 Then 'F6
               LosoNoNemamKakoPopust()
               e.Handled = True
           End If

       End Sub
       ''' <summary>
       ''' Looks up a catalog article and jumps to the first row with exactly that code, reporting
       ''' the row number. It shows a message when no row holds the code, and does nothing if the
       ''' dialog is cancelled.
       ''' </summary>
       Private Sub CistoPrebaraj()
           Dim i As Integer
           Dim wSifArt As String
           Dim sifra_ddv_vo As String

           With Me.lstStavki

               ' The dialog writes the chosen article code into sifra_ddv_vo.
               If Izbor.Opcii("prebaraj", "artikl", sifra_ddv_vo, "KatArt", 10, -70, 200) Then

                   For i = 1 To Me.lstStavki.BrojNaRedici

                       wSifArt = .Pole("art", i)

                       If wSifArt = sifra_ddv_vo Then
                           Msg.Por("red", i.ToString)
                           lstStavki.OdiNaRedicaKolona(i, "nkolic")
                           Return
                       End If
                   Next
                   Msg.Por("artnedok")

               End If

           End With

       End Sub
       ''' <summary>
       ''' Puts focus on the "(k)" quantity editor, the field the other actions also end on.
       ''' </summary>
       Private Sub Parkiraj()
           Me.ActiveControl = Me.txtnKolic
       End Sub

       ''' <summary>
       ''' Adds a chosen article as a new row after the last filled one, after checking that no row
       ''' already holds it and that it has a nonzero stored price.
       ''' </summary>
       Private Sub CistoNov()

           Dim bSF As New NorrelorKojArt("a-izberi-art")
           Dim bMV, bNab, bProd, bNaMP, bMagC As Decimal
           Dim bSifArt, wOpis As String
           Dim wTD As Decimal
           Dim bP As Boolean
           Dim wGreski As Greski

           bSF.ShowDialog()
           If Not bSF.Izbra Then Return

           bSifArt = bSF.txtArt.Text.Trim
           If bSifArt = "" Then Return

           Dim WSt As Integer
           ' Passing −1 as the row makes any existing row count as a duplicate. The message names
           ' the row that already holds the article.
           If ProvIstiArt(bSifArt, -1, WSt) Then
               Msg.Kazi("art-poveke-stv", " " + bSifArt + ": Linija " + WSt.ToString)
               Return
           End If

           Dim wLJ, wEM, wPTar As String
           Dim wNabC, wProdC, wPP, wMP As Decimal

           Dim bNabCTros As Decimal
           Dim bNabCPred As Decimal
           wLJ = "" : wEM = ""
           ' Fills the name, unit, tariff, tax rate (wPP), prices and discount for the article in
           ' this org unit. A failed lookup or a zero bMV, which becomes the stored price column,
           ' blocks the add.
           bP = UnvMater.NajdiCeniITar(bSifraOe, bSifArt, bMV, wPTar, wPP, wLJ, wEM, bNab, wProdC, 0D, 0D, wTD, 0D, "N", 0D, Nothing, Nothing, bNabCTros, "", "", 0D, 0D, 0D, 0D, "", bNabCPred)
           If Not bP OrElse bMV = 0D Then
               Msg.Kazi("nema-prod-cena-soa")
               Return
           End If

           ' wNabC becomes the hidden tax rate for the stored price. Documents with Kod_Danok "C"
           ' store 0 there, and when Sifra_Za is also "1" the visible tax rate becomes 0 too,
           ' which removes tax from the with-tax price below.
           wNabC = wPP
           If bMojDokr.Kod_Danok = "C" Then
               wNabC = 0D
               If bMojDokr.Sifra_Za = "1" Then
                   wPP = 0D
               End If
           End If


           ' Picks the row price so that it matches the document's basis. For example, with a
           ' catalog price of 118 that includes tax, wPP 18 and a document without tax, the price
           ' is 118/1.18 = 100. With a catalog price without tax and a document with tax, 100
           ' becomes 118.
           If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
               wMP = wTD
               bProd = bNabCPred
           Else
               wMP = 0D
               If bNabCKatArtBezDDV = "D" AndAlso bMojDokr.DanDokCena = "N" Then
                   bProd = wProdC
               ElseIf bNabCKatArtBezDDV = "D" AndAlso bMojDokr.DanDokCena = "D" Then
                   bProd = wProdC * (1 + (wPP / 100))
               Else
                   If bMojDokr.DanDokCena = "N" Then
                       bProd = wProdC / (1 + (wPP / 100))
                   ElseIf bMojDokr.DanDokCena = "D" Then
                       bProd = wProdC
                   End If

               End If
           End If

           bNaMP = 0D
           bMagC = bMV
           Dim wArt As New BazaArtikl
           wOpis = ""
           If wArt.Podigni(bSifArt, PodigniOpcii.Postoecki, wGreski) Then
               wOpis = Konv.ObjVoStr(wArt.AltSifra)
           End If

           Dim WzNovaR As Integer
           ' The new row goes right after the last filled row, in front of any trailing blank
           ' rows.
           WzNovaR = NajdiPoslednaPolnaRedica()
           Dim DodajNaRed As Integer = WzNovaR + 1

           Me.lstStavki.InsertRedica(DodajNaRed)

           With Me.lstStavki

               .Stavi("art", DodajNaRed, bSifArt)
               .Stavi("lankod", DodajNaRed, wOpis)
               .Stavi("imeart", DodajNaRed, wLJ)
               .Stavi("edmera", DodajNaRed, wEM)
               ' Both the original and the "(k)" quantity start at 0, so the row counts as changed
               ' in DajRazliki only once the user enters a quantity or changes its price or
               ' discount.
               .Stavi("kolic", DodajNaRed, bNaMP.ToString("0.###"))
               .Stavi("ddv", DodajNaRed, wPP.ToString("0.##"))
               .Stavi("uces", DodajNaRed, wMP.ToString("0.##"))
               .Stavi("cena", DodajNaRed, bProd.ToString("0.00##"))

               ' When document prices already include tax, the with-tax column repeats the price.
               ' Otherwise tax is added and rounded to 3 places, for example 100 at 18% becomes
               ' 118.000.
               If bMojDokr.DanDokCena = "D" Then
                   .Stavi("cenasoddv", DodajNaRed, bProd.ToString("0.00##"))
               Else
                   .Stavi("cenasoddv", DodajNaRed, Math.Round((bProd * (1 + (wPP / 100))), 3).ToString("0.00##"))
               End If

               .Stavi("magcena", DodajNaRed, bMagC.ToString("0.00##"))

               .Stavi("nkolic", DodajNaRed, bNaMP.ToString("0.###"))
               .Stavi("nuces", DodajNaRed, wMP.ToString("0.##"))
               .Stavi("ncena", DodajNaRed, bProd.ToString("0.00##"))
               .Stavi("posn", DodajNaRed, wPP.ToString)
               .Stavi("posnpren", DodajNaRed, wNabC.ToString)
               ' "D" marks the row as added; it is passed on to the caller through SMDokArt.NovE.
               .Stavi("nove", DodajNaRed, "D")
               .Stavi("ptar", DodajNaRed, wPTar)

           End With

           lstStavki.Stavi("art", DodajNaRed, bSifArt)

           lstStavki.OdiNaRedicaKolona(DodajNaRed, "nkolic")
           lstStavki.OsveziOdLista()

       End Sub

       ''' <summary>
       ''' Moves the cursor to the last row before the discount dialog and back to row 1's "(k)"
       ''' quantity afterwards, so the cursor ends there wherever it started.
       ''' </summary>
       Private Sub LosoNoNemamKakoPopust()
           lstStavki.OdiNaRedicaKolona(lstStavki.BrojNaRedici, "nkolic")
           PopustDok()
           lstStavki.OdiNaRedicaKolona(1, "nkolic")
       End Sub

       ''' <summary>
       ''' Applies one discount percentage to the "(k)" discount of every row with a code and then
       ''' recomputes the grand total. Cancelling the dialog changes nothing.
       ''' </summary>
       Private Sub PopustDok()
           Dim wiz As Boolean = True
           Dim PopustDokument As New NorrelorPopustDok("")
           Dim wPop As Decimal = 0D
           Dim i, j As Integer

           With PopustDokument
               .ShowDialog()
               If .Izbra = wiz Then
                   wPop = .Popust
                   j = Me.lstStavki.BrojNaRedici
                   For i = 1 To j
                       ' The code is compared untrimmed, so a row whose code is only spaces also
                       ' gets the discount.
                       If Me.lstStavki.Pole("art", i) <> "" Then
                           Me.lstStavki.Stavi("nuces", i, wPop.ToString("0.##"))
                       End If
                   Next
                   Me.NapraviPresmetkiSite()
               End If
           End With

       End Sub

       ''' <summary>
       ''' On a row change this refreshes the row totals and the grand total, then runs the supplier
       ''' check for the article in the editor.
       ''' </summary>
       Private Sub VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
           Me.NapraviPresmetki(Me.lstStavki.TekRed + 1)
           Me.NapraviPresmetkiSite()
           Me.ProvDobav()
       End Sub
       ''' <summary>
       ''' When enabled, loads the article in the editor and warns if its Kto differs from the
       ''' document's partner. It stays silent when the code is blank or the article is not found.
       ''' </summary>
       Private Sub ProvDobav()
           If Me.bPreduprDobPriPriem = "D" Then
               Dim wSif As String = Me.txtArt.Text
               Dim wArt As New BazaArtikl
               If wSif <> "" Then
                   If wArt.Podigni(wSif, PodigniOpcii.Postoecki, New Greski) Then
                       If Me.bMojDokr.Sifra_Kup <> wArt.Kto Then
                           Msg.Por("razl-dob")
                       End If
                   End If

               End If
           End If
       End Sub

       ''' <summary>
       ''' Computes the net value, tax and total for one grid row and shows them in the row totals
       ''' labels.
       ''' </summary>
       Private Sub NapraviPresmetki(ByVal i As Integer)
           Dim wNabC, wOsnRab As Decimal
           Dim wNC, wVlDDV As Decimal
           Dim wKol As Decimal
           Dim wPPP As Decimal
           wNabC = Konv.ObjVoDec(Me.lstStavki.Pole("ncena", i))
           wOsnRab = Konv.ObjVoDec(Me.lstStavki.Pole("nuces", i))
           wKol = Konv.ObjVoDec(Me.lstStavki.Pole("nkolic", i))
           wPPP = Konv.ObjVoDec(Me.lstStavki.Pole("posn", i))

           ' Prices that include tax are first reduced to the base, for example 118 at 18% becomes
           ' 100.
           If Me.bMojDokr.DanDokCena = "D" Then
               wNabC = wNabC / (1 + (wPPP / 100))
           End If

           ' Continuing the example: discount 10 and quantity 2 give 100×0.9×2 = 180 net, 180×0.18
           ' = 32.4 tax, and 212.4 in total.
           wNC = (wNabC * (1 - (wOsnRab / 100))) * wKol
           wVlDDV = wNC * (wPPP / 100)
           ' Documents with Kod_Danok "C" carry no tax, so the total equals the net value.
           If Me.bMojDokr.Kod_Danok = "C" Then
               wVlDDV = 0
           End If
           Me.lblOsn.Text = wNC.ToString(bVkCenaFormat)
           Me.lblVlDDV.Text = wVlDDV.ToString(bVkCenaFormat)
           Me.lblVkupno.Text = (wNC + wVlDDV).ToString(bVkCenaFormat)

       End Sub

       ''' <summary>
       ''' Same formula as NapraviPresmetki, summed over every row; blank rows add 0 because their
       ''' quantity converts to 0.
       ''' </summary>
       Private Sub NapraviPresmetkiSite()
           Dim i As Integer
           Dim wNC, wVlDDV As Decimal
           Dim wKol As Decimal
           Dim wPPP, wOsnRab, wNabC As Decimal
           Dim wVkup As Decimal = 0
           For i = 1 To Me.lstStavki.BrojNaRedici
               wNabC = Konv.ObjVoDec(Me.lstStavki.Pole("ncena", i))

               wOsnRab = Konv.ObjVoDec(Me.lstStavki.Pole("nuces", i))
               wKol = Konv.ObjVoDec(Me.lstStavki.Pole("nkolic", i))
               wPPP = Konv.ObjVoDec(Me.lstStavki.Pole("posn", i))

               If Me.bMojDokr.DanDokCena = "D" Then
                   wNabC = wNabC / (1 + (wPPP / 100))
               End If

               wNC = (wNabC * (1 - (wOsnRab / 100))) * wKol
               wVlDDV = wNC * (wPPP / 100)
               If Me.bMojDokr.Kod_Danok = "C" Then
                   wVlDDV = 0
               End If
               wVkup += (wNC + wVlDDV)
           Next
           Me.lblVkupnoSite.Text = wVkup.ToString(bVkCenaFormat)
       End Sub
       ''' <summary>
       ''' Same formula as NapraviPresmetki, but it reads the editor text boxes, so the row totals
       ''' follow values that are still being typed. The "(k)" exit callbacks call it.
       ''' </summary>
       Private Sub NapraviPresmetkiTek()
           Dim wNabC, wOsnRab As Decimal
           Dim wNC, wVlDDV As Decimal
           Dim wKol As Decimal
           Dim wPPP As Decimal
           wNabC = Konv.TxtVoDec(Me.txtnCena.Text)
           wOsnRab = Konv.TxtVoDec(Me.txtnUces.Text)
           wKol = Konv.TxtVoDec(Me.txtnKolic.Text)
           wPPP = Konv.TxtVoDec(Me.txtPOsn.Text)

           If Me.bMojDokr.DanDokCena = "D" Then
               wNabC = wNabC / (1 + (wPPP / 100))
           End If

           wNC = (wNabC * (1 - (wOsnRab / 100))) * wKol
           wVlDDV = wNC * (wPPP / 100)
           If Me.bMojDokr.Kod_Danok = "C" Then
               wVlDDV = 0
           End If
           Me.lblOsn.Text = wNC.ToString(bVkCenaFormat)
           Me.lblVlDDV.Text = wVlDDV.ToString(bVkCenaFormat)
           Me.lblVkupno.Text = (wNC + wVlDDV).ToString(bVkCenaFormat)
       End Sub

       'FUNKCIJA ZA PROVERANA CENA
       Private Function NCena_Izlez() As Boolean

           ' Exit check for the "(k)" price. In fixed-price mode it asks the user to confirm large
           ' changes; otherwise, unless the settings allow free changes for this kind of document,
           ' it compares the new price with the original one. Returning False tells the grid the
           ' value was rejected.
           Dim bProvCena As Boolean = False
           Dim bProbSoNabC As String = Me.bMojDokr.Sifra_Za
           Dim bSMatUsl, bSifra_podg As String

           Dim Greski As Greski

           ' Confirmation mode applies only when the warning is on, a predefined or fixed price
           ' exists, and the settings allow changing both prices, or selling prices for document
           ' kinds "1" and "3".
           If TekParam.PreduprRazlFixc = "D" OrElse TekParam.PreduprRazlFixc = "1" Then
               'Ako ima predefinirana cena (materijalni) i/ili centralizirana cena
               If PredvidenaCena > 0 OrElse TekParam.CeniFixKolku > 0 Then
                   If TekParam.TxDozvPromNabC = "D" AndAlso TekParam.TxDozvPromProdC = "D" Then
                       bProvCena = True
                   ElseIf TekParam.TxDozvPromProdC = "D" Then
                       If bProbSoNabC = "1" OrElse bProbSoNabC = "3" Then
                           'Prodazba i debit
                           bProvCena = True

                       End If
                   End If
               End If
           End If

           ' The original price of the row, which every comparison below uses.
           bBeseCena = Konv.TxtVoDec(Me.txtCena.Text)

           Dim BA As New BazaArtikl

           If BA.Podigni(txtArt.Text _
                                   , PodigniOpcii.Postoecki _
                                   , Greski) Then
               bSMatUsl = BA.SMatUsl
               bSifra_podg = BA.Sifra_Podg
           End If

           ' If the article is not found, bSMatUsl stays Nothing, which VB compares as an empty
           ' string, so the check still runs for it.
           If bProvCena Then
               'Provera za fixna cena pri prodazba
               If bSMatUsl <> "U" AndAlso txtArt.Text.Trim <> "" Then
                   Dim bNovaCen As Decimal

                   bNovaCen = Konv.TxtVoDec(Me.txtnCena.Text)

                   ' A zero original price skips the confirmation.
                   If Math.Abs(bNovaCen - bBeseCena) > TekParam.TxMaxRazlFixc AndAlso bBeseCena <> 0D Then
                       Beep()
                       Dim wDanNe As DaNe = DaNe.Ne
                       If TekParam.PreduprRazlFixcDef = "D" OrElse TekParam.PreduprRazlFixcDef = "1" Then
                           wDanNe = DaNe.Da
                       End If
                       ' The default answer follows PreduprRazlFixcDef. Declining the change and
                       ' then agreeing to restore writes back the original price; either way the
                       ' exit is refused.
                       If Msg.Norrelor("smeneta-cena", wDanNe) Then
                       Else
                           If Msg.Norrelor("vrati-cena") Then
                               Me.txtnCena.Text = bBeseCena.ToString(bCenaFormat)
                           End If
                           Return False
                       End If
                   End If
               End If
           Else
               ' Each empty branch is a case where changing the price is allowed: purchase or
               ' selling prices marked "D", or the "U" setting when TrebaPredlNab or
               ' TrebaPredlSpecDok does not select this document.
               If TekParam.TxDozvPromNabC = "D" AndAlso bProbSoNabC = "2" Then
               Else
                   If TekParam.TxDozvPromProdC = "D" AndAlso (bProbSoNabC = "1" OrElse bProbSoNabC = "3") Then
                   Else
                       If bProbSoNabC = "2" AndAlso TekParam.TxDozvPromNabC = "U" AndAlso Not TrebaPredlNab(bMojDokr) Then
                       Else
                           If (bProbSoNabC = "3" OrElse bProbSoNabC = "1") AndAlso (TekParam.TxDozvPromProdC = "U" AndAlso Not MaskDokrStavki.TrebaPredlSpecDok(bMojDokr)) Then
                           Else

                               'Provera za fixna cena pri nabavka
                               If txtArt.Text.Trim <> "" AndAlso bSMatUsl <> "U" AndAlso bSifra_podg <> TekParam.TxNePgr1 AndAlso bSifra_podg <> TekParam.TxNePgr2 Then
                                   Dim bNovaCen As Decimal

                                   bNovaCen = Konv.TxtVoDec(Me.txtnCena.Text)

                                   ' Only differences beyond TxMaxRazlNabc count. On purchase
                                   ' documents ("2") a lower price only warns and a higher one
                                   ' passes here, since ProvFixNabcRedica checks it on row change.
                                   ' Any other document kind is refused and reset to the original
                                   ' price.
                                   If Math.Abs(bNovaCen - bBeseCena) > TekParam.TxMaxRazlNabc Then
                                       If bProbSoNabC = "2" AndAlso bNovaCen - bBeseCena < 0 Then
                                           'moze samo nanizu da se promeni. 
                                           If bMojDokr.Sifra_Kup <> KomintPrenSmetka Then
                                               Beep()
                                               Msg.Kazi("namalena-nab-cena")
                                           End If
                                       ElseIf bProbSoNabC <> "2" Then
                                           Beep()
                                           Msg.Kazi("nedozv-prom-cena")
                                           Me.txtnCena.Text = bBeseCena.ToString(bCenaFormat)
                                           Return False
                                       End If

                                   End If
                               End If

                           End If
                       End If

                   End If
               End If
           End If

           ' After an accepted change the row totals are recomputed from the editor values.
           NapraviPresmetkiTek()

           Return True

       End Function


       ''' <summary>
       ''' Row-change check for purchase documents only. A price change within tolerance, or a drop
       ''' below the original, is allowed (a drop only warns). A rise is refused when it moves the
       ''' net price too far from the article's catalog purchase price.
       ''' </summary>
       Private Function ProvFixNabcRedica() As Boolean

           Dim bProbSoNabC As String = Me.bMojDokr.Sifra_Za
           Dim bSMatUsl, bSifra_podg As String
           Dim bNabcKat As Decimal

           Dim Greski As Greski

           ' Every document kind other than "2" passes at once.
           If bProbSoNabC = "2" Then
           Else
               Return True
           End If

           ' Purchase-price changes are freely allowed when TxDozvPromNabC is "D".
           If TekParam.TxDozvPromNabC = "D" Then
               Return True
           End If

           Dim BA As New BazaArtikl

           ' bNabcKat is the catalog purchase price used in the final comparison.
           If BA.Podigni(txtArt.Text _
                                   , PodigniOpcii.Postoecki _
                                   , Greski) Then
               bSMatUsl = BA.SMatUsl
               bSifra_podg = BA.Sifra_Podg
               bNabcKat = BA.Nabavna
           End If

           ' With the "U" setting, documents that TrebaPredlNab does not select are exempt.
           If TekParam.TxDozvPromNabC = "U" AndAlso Not TrebaPredlNab(bMojDokr) Then
               Return True
           End If

           ' Rows without an article, services and the two excluded subgroups are not checked.
           If txtArt.Text.Trim = "" OrElse bSMatUsl = "U" OrElse bSifra_podg = TekParam.TxNePgr1 OrElse bSifra_podg = TekParam.TxNePgr2 Then
               Return True
           End If

           Dim bNovaCen, bNovaCenSKasa As Decimal

           bBeseCena = Konv.TxtVoDec(Me.txtCena.Text)
           ' Net price after the row discount and the document's Kasa percentage, for example 100
           ' × 0.9 × 0.98 = 88.2.
           bNovaCen = (Konv.TxtVoDec(Me.txtnCena.Text) * (1 - (Konv.TxtVoDec(Me.txtnUces.Text) / 100))) * (1 - (bMojDokr.Kasa / 100))

           ' Both sides of this comparison carry the document's tax basis, so no tax conversion is
           ' needed here.
           If Math.Abs(bNovaCen - bBeseCena) > TekParam.TxMaxRazlNabc Then
               bNovaCenSKasa = bNovaCen
               ' Converts the net price to the catalog's tax basis with the hidden posnpren rate,
               ' for example 118/1.18 = 100 when the catalog excludes tax but the document
               ' includes it.
               If bNabCKatArtBezDDV = "D" Then
                   If bMojDokr.DanDokCena = "D" Then
                       bNovaCenSKasa = bNovaCen / (1 + (Konv.TxtVoDec(Me.txtPOsnPren.Text) / 100))
                   End If
               Else
                   If bMojDokr.DanDokCena = "N" Then
                       bNovaCenSKasa = bNovaCen * (1 + (Konv.TxtVoDec(Me.txtPOsnPren.Text) / 100))
                   End If
               End If

               ' A lower price only warns, except for the partner in KomintPrenSmetka.
               If bNovaCen - bBeseCena < 0 Then

                   'moze samo nanizu da se promeni. 
                   If bMojDokr.Sifra_Kup <> KomintPrenSmetka Then
                       Beep()
                       Msg.Kazi("namalena-nab-cena")
                   End If

               ElseIf Math.Abs(bNovaCenSKasa - bNabcKat) > TekParam.TxMaxRazlNabc Then
                   If bMojDokr.Sifra_Kup <> KomintPrenSmetka Then
                       Beep()
                       Msg.Kazi("nedozv-prom-nabc")
                       Me.txtnCena.Text = bBeseCena.ToString(bCenaFormat)
                       Return False
                   End If
               End If

           End If

           Return True

       End Function

       ''' <summary>
       ''' Exit callback of the "(k)" quantity: refreshes the row totals and always accepts.
       ''' </summary>
       Private Function NKolic_Izlez() As Boolean
           NapraviPresmetkiTek()
           Return True
       End Function

       'Proveri dali slucajniot dokument ima pravo na promena na nabavna
       Public Function TrebaPredlNab(ByVal NekojDokr As BazaDokr) As Boolean
           ' True only for purchase documents ("2") whose type is TxTipdPredlNabC or in the
           ' constructor's type list, and whose org unit is TxOrgPredlNabc or in the org group
           ' array.
           With NekojDokr
               If .Sifra_Za = "2" Then
                   'Tipdok i grupa tipdok moze
                   If .Sifra_dok = TekParam.TxTipdPredlNabC OrElse Array.IndexOf(acTxTipdPredlNabcGrupa, .Sifra_dok) >= 0 Then
                       If .Sifra_oe = TekParam.TxOrgPredlNabc Then
                           Return True
                       End If
                       If (OrgDaliPredlNabc(.Sifra_oe)) Then
                           Return True
                       End If
                       'Proveri dali se vo nekoja od grupite
                       If (OrgDaliGrupaPredlC(.Sifra_oe, acTxGrOrgPredlNabc)) Then
                           Return True
                       End If
                   End If
               End If

           End With
           Return False

       End Function
       Private Function OrgDaliPredlNabc(ByVal wSifOe As String) As Boolean
           Return False
       End Function
       ''' <summary>
       ''' Exact match of the org unit code against the group array; Nothing yields False.
       ''' </summary>
       Private Function OrgDaliGrupaPredlC(ByVal wSifOe As String, ByVal acGrupaOrg() As String) As Boolean
           If acGrupaOrg Is Nothing Then Return False
           If Array.IndexOf(acGrupaOrg, wSifOe) >= 0 Then Return True
           Return False

       End Function


       ''' <summary>
       ''' Exit callback of the "(k)" discount: refreshes the row totals and always accepts.
       ''' </summary>
       Private Function NRabat_Izlez() As Boolean
           NapraviPresmetkiTek()
           Return True
       End Function

       ''' <summary>
       ''' F4 without Alt opens the article card and F5 opens go-to-row, but only while a "(k)"
       ''' field has focus.
       ''' </summary>
       Private Sub LstEdFrm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

           If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
               If bGridAktiven Then PrikKartica(sender, Nothing)
           ElseIf e.KeyCode = Keys.F5 Then
               If bGridAktiven Then OdiNaStavka(Nothing, Nothing)

           End If

       End Sub

       ''' <summary>
       ''' Asks for an org unit and a start date, with this form's org unit as the default and as
       ''' the fallback when left blank, then opens the card for the article in the editor.
       ''' </summary>
       Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)

           Dim SEd1 As String = Me.bSifraOe.Trim
           Dim Str As String = Zemi.PocDatKartEkr
           Dim bE As String
           If Izbor.Opcii("KartArt", "OrgEd", SEd1, "OrgEd", 3, "m-datod", Str, 8) Then
               If SEd1.Trim = "" Then SEd1 = Me.bSifraOe.Trim
               ' "G" is passed when either the global or the card-specific setting asks for it,
               ' otherwise "E".
               If TekParam.EkranDef = "D" OrElse Zemi.DefKartEkrMaska = "E" Then
                   bE = "G"
               Else
                   bE = "E"
               End If
               IzvMater.KarticaArt(bE, SEd1, Me.txtArt.Text.Trim, "", Str, "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Da)
           End If

       End Sub

       ''' <summary>
       ''' Asks for a row number, offering 1 up to the last filled row, and can insert a blank row
       ''' there before moving the cursor to it.
       ''' </summary>
       Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As System.EventArgs)
           Dim wStavkaOd, ImaStvNaRed, ii As Integer

           ImaStvNaRed = Me.lstStavki.BrojNaRedici
           ' Exit For leaves ii on the last filled row; with no filled rows the loop ends with ii
           ' at 0.
           For ii = ImaStvNaRed To 1 Step -1
               If Me.lstStavki.Pole("art", ii).Trim <> "" Then Exit For
           Next
           ImaStvNaRed = ii

           Dim wVnatre As String = "N"

           If Izbor.Opcii("prebaraj", "odi-na-stavka", wStavkaOd, "(1 - " + ImaStvNaRed.ToString + ")", "cmd-vmetni-red", wVnatre) Then
               ' The range check uses the full row count, so trailing blank rows are also accepted
               ' even though the prompt shows only the filled range.
               If wStavkaOd >= 1 AndAlso wStavkaOd <= Me.lstStavki.BrojNaRedici Then
                   If wVnatre.ToUpper = "D" Then
                       Me.lstStavki.InsertRedica(wStavkaOd)
                       Me.lstStavki.OsveziOdLista()
                   End If
                   Me.lstStavki.OdiNaRedicaKolona(wStavkaOd, "cenasoddv")
               Else
                   Msg.Por("nerbr")
               End If
           End If

       End Sub

       ''' <summary>
       ''' On entering the "(k)" quantity of a row that holds an article, the stock label is
       ''' refreshed for that article.
       ''' </summary>
       Private Function NKolic_Vlez() As Boolean
           If Me.lstStavki.Pole("art", Me.lstStavki.TekovnaRedica) <> "" Then
               Dim bSif As String
               bSif = Me.lstStavki.Pole("art", Me.lstStavki.TekovnaRedica)
               KompaktLanvenex(bSif)
           End If
           Return True

       End Function

       ''' <summary>
       ''' Calls the stored procedure for the article and the document's org unit and shows Vlez
       ''' minus Izlez as the stock. For example, outputs 120 and 45 show 75 in the price format.
       ''' </summary>
       Private Sub KompaktLanvenex(ByVal wSifra_Art As String)
           Dim wCmd As SqlCommand
           Dim wCenaIzl, wCenaVl As Decimal

           Try

               wCmd = New SqlCommand
               With wCmd
                   ' Uses the shared connection cn; any failure, including a closed connection,
                   ' lands in the Catch.
                   .Connection = cn
                   .CommandType = CommandType.StoredProcedure
                   .CommandText = "sp_lanvenex_kompakt"
                   .Parameters.Clear()
                   .Parameters.Add(New SqlParameter("@Sifra_art", wSifra_Art))
                   .Parameters.Add(New SqlParameter("@Sifra_OE", Me.bMojDokr.Sifra_oe))
                   .Parameters.Add(New SqlParameter("@Vlez", SqlDbType.Decimal))
                   .Parameters("@Vlez").Direction = ParameterDirection.Output
                   .Parameters("@Vlez").Scale = 2
                   .Parameters("@Vlez").Value = 0
                   .Parameters.Add(New SqlParameter("@Izlez", SqlDbType.Decimal))
                   .Parameters("@Izlez").Direction = ParameterDirection.Output
                   .Parameters("@Izlez").Scale = 2
                   .Parameters("@Izlez").Value = 0
                   .Parameters.Add(New SqlParameter("@Cena", SqlDbType.Decimal))
                   .Parameters("@Cena").Direction = ParameterDirection.Output
                   .Parameters("@Cena").Scale = 2
                   .Parameters("@Cena").Value = 0

                   .ExecuteNonQuery()
                   wCenaIzl = Konv.ObjVoDec(.Parameters("@Izlez").Value)
                   wCenaVl = Konv.ObjVoDec(.Parameters("@Vlez").Value)
                   ' Konv.ObjVoDec converts the output values before the subtraction.
                   Me.lblZaliha.Text = (wCenaVl - wCenaIzl).ToString(Me.bCenaFormat)
               End With

           Catch e As Exception
               ' On any error the label is cleared rather than left showing the previous article's
               ' stock.
               Me.lblZaliha.Text = ""
           End Try

       End Sub

   End Class
