' Edit form for one division record that binds input boxes to a BazaDivizii object. When the
' object raises DodeliOdObj, every box is filled from it; each box's Validated handler writes its
' text back to the matching property. NacrtajEkran lays out the boxes, and the Div_Prik_GrDiv
' parameter, TekParam.Zemjod and the option string passed to the constructor decide which extra
' boxes appear. The key box txtSifra is built only after MoiDivizii is set, because Kluc is handed
' that object together with the four navigation buttons.
Imports WTrgP.Baza
Imports WTrgP.BP


Public Class MaskDivizii
	Inherits MaskOpst

       ''' <summary>
       ''' Read once per form instance; only the value "D" adds the display code, store, group and
       ''' bank account boxes in NacrtajEkran.
       ''' </summary>
       Private bPrikGrDiv As String = TekParam.ZemiStr("Div_Prik_GrDiv")

       ''' <summary>
       ''' Font shared by four boxes in DrugoLoad and released in MaskDivizii_Disposed.
       ''' </summary>
       Private ff As New Font(TekProm.fontTekNum, 10)
       ''' <summary>
       ''' Only consulted when TekParam.Zemjod is "D": "S" shows the article, next division, Pol and
       ''' day count boxes, and any other value, including this empty default, shows the process box
       ''' instead.
       ''' </summary>
       Private Opcija As String = ""

#Region " Constructors "

	'Ovoj Konstruktor og zema Logickiot del (cela BAZA) (i akt. Moznost)
	Public Sub New(ByVal LokObj As BazaDivizii, ByVal AktMoznost As String)
		MyBase.New(LokObj, AktMoznost)
		InitializeComponent()
		MoiDivizii = LokObj
		' Key box of width 4 bound to MoiDivizii; the navigation buttons move through records via
		' this control.
		txtSifra = New Kluc("Divizii", 4, MoiDivizii, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
	End Sub


       'Ovoj Konstruktor og zema Logickiot del (cela BAZA) (i akt. Moznost)
       Public Sub New(ByVal LokObj As BazaDivizii, ByVal AktMoznost As String, ByVal wOpcija As String)
           MyBase.New(LokObj, AktMoznost)
           InitializeComponent()
           Opcija = wOpcija
           MoiDivizii = LokObj
           txtSifra = New Kluc("Divizii", 4, MoiDivizii, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
       End Sub

#End Region

	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)
		SetirajParamForma(TekProm.TipoviMaski.Mala)


		NovGroup(grboxOsn)
		DodPole("Sifra", 4, lblSifra, txtSifra)
		DodPole("Ime", 30, lblIme, txtIme)

		' The four boxes below are added only here, but they are filled and read back in every
		' case, so their values still round-trip through MoiDivizii when hidden.
		If bPrikGrDiv = "D" Then
			NadoluTekMe(1)

               DodPole(AltIm.NajdiOpcImeMaska("p-sif-prik"), 8, lblSifPrik, txtSifPrik)
               DodPole(AltIm.NajdiOpcImeMaska("p-str-ime"), 30, lblImeStr, txtImeStr)

               DodPole(AltIm.NajdiOpcImeMaska("p-gr_divizii"), 8, lblGrDiv, txtGrDiv)
               DodPole(AltIm.NajdiOpcImeMaska("p-ime-gr_div"), 30, lblImeGrDiv, txtImeGrDiv)

               ' Lookup box of width 2 with a 20-wide description label that shows the name found
               ' for the code.
               DodPoleOpis("m-koja_smetka", 2, lblKojaSmetka, txtKojaSmetka, lblImeKojaSmetka, 20)
           End If

           If TekParam.Zemjod = "D" Then


               If Opcija = "S" Then
                   DodPoleOpis("m-skrart", 6, lblArtikal, txtArtikal, lblImeArtikal, 10)
                   DodPoleOpis(AltIm.NajdiOpcImeMaska("sledna-divizija"), 6, lblDivizija, txtDivizija, lblImeDivizija, 10)
                   DodPole("m-pol", 2, lblPol, txtPol, lblDodPol, "dod-mz")
                   DodPole("p-brojdenprenos", 4, lblDenovi, txtDenovi)
               Else

                   DodPoleOpis("p-proces", 6, lblSifra_PProces, txtSifra_PProces, lblImePProces, 10)

               End If
               ' Added in both Opcija branches; it edits the same GrDiv property as txtGrDiv.
               DodPoleOpis(AltIm.NajdiOpcImeMaska("a-maskgrdiviz"), 6, lblGrDivizii, txtGrDivizii, lblImeGrDivizii, 20)
               NadoluTekMe(0.2)
           End If

           ' Closes the group started by NovGroup(grboxOsn).
           ZavrsiGroup(624)

       End Sub

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtSifra
           ' Fonts are set even when bPrikGrDiv is not "D", which is harmless because the boxes
           ' always exist as fields.
           txtSifPrik.Font = ff
           txtImeStr.Font = ff
           txtGrDiv.Font = ff
           txtImeGrDiv.Font = ff
	End Sub

	Private Sub MaskDivizii_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		' The font is owned by this form, so it is disposed together with it.
		ff.Dispose()
	End Sub

#Region " Brojki "
	'*******************  OSNOVNI  *****************************
	Private GreskaProv As New ErrorProvider

	Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)

	Private WithEvents txtSifra As Kluc

	Private WithEvents MoiDivizii As BazaDivizii

	Dim lblSifra As New Label
	Dim lblIme As New Label

	Dim grboxOsn As New GroupBox


	Private sPoraka As String = ""

	Dim lblSifPrik As New Label
	Private WithEvents txtSifPrik As New OpstTextBox
	Dim lblImeStr As New Label
	Private WithEvents txtImeStr As New OpstTextBox


	Dim lblGrDiv As New Label
	Private WithEvents txtGrDiv As New OpstTextBox
	Dim lblImeGrDiv As New Label
	Private WithEvents txtImeGrDiv As New OpstTextBox

	Dim lblKojaSmetka As New Label
	Dim lblImeKojaSmetka As New Label
	''' <summary>
	''' Lookup against BankSmetki with the name written to lblImeKojaSmetka and no error provider,
	''' so a bad code gives no error icon.
	''' </summary>
	Private WithEvents txtKojaSmetka As New TugaSifra("BankSmetki", 1, lblImeKojaSmetka, Nothing, True)



	Dim lblGrDivizii As New Label
	Dim lblImeGrDivizii As New Label
	Private WithEvents txtGrDivizii As New TugaSifra("GrDiviz", 6, lblImeGrDivizii, GreskaProv)

       Dim lblImePProces As New Label
       Dim lblSifra_PProces As New Label
       Private WithEvents txtSifra_PProces As New TugaSifra("ProizProces", 6, lblImePProces, Nothing)

       Dim lblArtikal As New Label
       Dim lblImeArtikal As New Label
       Private WithEvents txtArtikal As New TugaSifra("KatArt", 6, lblImeArtikal, GreskaProv, True)

       Dim lblDivizija As New Label
       Dim lblImeDivizija As New Label
       Private WithEvents txtDivizija As New TugaSifra("Divizii", 6, lblImeDivizija, GreskaProv, True)

       Dim lblPol As New Label
       Dim lblDodPol As New Label
       Private WithEvents txtPol As New StrTextBox(1, "21 ", True, GreskaProv)

       Dim lblDenovi As New Label
       Private WithEvents txtDenovi As New OpstTextBox


#End Region

#Region " Metodi "
	Private Sub MoiDivizii_DodeliOdObj() Handles MoiDivizii.DodeliOdObj
		With MoiDivizii
               ' Sifra is converted to a string and passed to SrediSifra with width 4, matching
               ' the width of the key box.
               txtSifra.Text = TekProm.SrediSifra(Convert.ToString(.Sifra), 4)
               txtIme.Text = .Ime
               txtSifPrik.Text = .SifPrik
               txtImeStr.Text = .ImeStr
               txtGrDiv.Text = .GrDiv
               txtImeGrDiv.Text = .ImeGrDiv

               txtKojaSmetka.Text = .KojaSmetka


               ' This box and txtGrDiv both show and write the same GrDiv property; each one's
               ' Validated handler copies the value into the other, so neither writes back a stale
               ' value.
               txtGrDivizii.Text = .GrDiv

               txtSifra_PProces.Text = .Proces

               txtArtikal.Text = .Sifra_Art
               txtDivizija.Text = .Sledna_Div

               txtPol.Text = .Pol
               txtDenovi.Text = .Denovi

		End With
	End Sub

	''' <summary>
	''' Resets the object, then refills the boxes directly, and moves focus to the key only when it
	''' can take focus, because focusing a hidden or disabled control is not possible.
	''' </summary>
	Protected Overrides Sub OdPocetok()
		MoiDivizii.Odnovo()
		MoiDivizii_DodeliOdObj()
		If txtSifra.Visible And txtSifra.Enabled Then
			Me.ActiveControl = txtSifra
		End If
	End Sub

       Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
           ' Stored as typed, without the Trim the other handlers apply.
           MoiDivizii.Ime = txtIme.Text
       End Sub

	''' <summary>
	''' An empty array gives the form no left-menu options.
	''' </summary>
	Protected Overloads Overrides Function DefMeniLevo() As String()
		Dim sMoznosti(-1) As String
		Return sMoznosti
	End Function

#Region " Novo "

       Private Sub txtSifPrik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPrik.Validated

           ' Values are trimmed before storing, so trailing spaces never reach the object.
           MoiDivizii.SifPrik = txtSifPrik.Text.Trim
       End Sub

       Private Sub txtImeStr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeStr.Validated
           MoiDivizii.ImeStr = txtImeStr.Text.Trim
       End Sub

       Private Sub txtGrDiv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrDiv.Validated
           MoiDivizii.GrDiv = txtGrDiv.Text.Trim
           ' Mirrors the new value into txtGrDivizii so a later validation of that box writes the
           ' same GrDiv.
           txtGrDivizii.Text = MoiDivizii.GrDiv
       End Sub

       Private Sub txtImeGrDiv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeGrDiv.Validated
           MoiDivizii.ImeGrDiv = txtImeGrDiv.Text.Trim
       End Sub

       Private Sub txtKojaSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
           MoiDivizii.KojaSmetka = txtKojaSmetka.Text.Trim
       End Sub

#End Region

#Region " Zem "

       Private Sub txtGrDivizii_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrDivizii.Validated
           MoiDivizii.GrDiv = txtGrDivizii.Text.Trim
           ' Counterpart of txtGrDiv_Validated: keeps both GrDiv boxes showing one value.
           txtGrDiv.Text = MoiDivizii.GrDiv
       End Sub
       Private Sub txtSifra_PProces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_PProces.Validated
           MoiDivizii.Proces = txtSifra_PProces.Text.Trim
       End Sub

       Private Sub txtArtikal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtikal.Validated
           MoiDivizii.Sifra_Art = txtArtikal.Text.Trim
       End Sub

       Private Sub txtDivizija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDivizija.Validated
           MoiDivizii.Sledna_Div = txtDivizija.Text.Trim
       End Sub

       Private Sub txtPol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPol.Validated
           MoiDivizii.Pol = txtPol.Text.Trim
       End Sub
#End Region

       Private Sub txtDenovi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDenovi.Validated

           ' The day count is stored as trimmed text; this handler does no numeric check.
           MoiDivizii.Denovi = txtDenovi.Text.Trim
       End Sub
#End Region

   End Class
