' A form that changes an article's fixed prices from an effective date. When the article code is
' validated, each price field is filled from the RazlFix row for that article, date and price
' type, or else from the article's stored price, and the old value goes into the matching label.
' Running the operation sends each old/new pair to sp_PromRazlFixArt under type codes 1, 2, 3 and
' 7. It may then update prices for an organizational unit and a group named in TekParam, and
' finally clears the fields. The setting held in CistoMeniPromFixc decides whether the date and
' current-price fields appear and whether RazlFix is looked up.
Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Public Class ObrPromFixCArt
    Inherits ObrOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' This is read once, when the form object is created. The value "D" hides the date and
    ''' current-price fields, puts first focus on the article code, and makes validation skip the
    ''' RazlFix lookup.
    ''' </summary>
    Private CistoMeniPromFixc As String = TekParam.ZemiStr("cisto_meni_prom_fixc")

    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblCena1, lblCena2, lblCena3, lblCena4 As New Label
    Private lblStCena1, lblStCena2, lblStCena3, lblStCena4 As New Label
    ''' <summary>
    ''' These are the four price inputs. The fourth is sent with price type code "7", not "4".
    ''' </summary>
    Private WithEvents txtCena1, txtCena2, txtCena3, txtCena4 As New NumTextBox
    Private lblDatVazi As New Label
    Private WithEvents txtDatVazi As New DatumTextBox

    Private lblSmeniTekCena, lblSmeniTekCenaOpis As New Label
    Private txtSmeniTekCena As New StrTextBox(1, "DN", False, GreskaProv)

    Protected Overrides Function ImeObrabotka() As String
        Return "PROMENA NA FIKSNI CENI ZA ARTIKAL"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' This is the number of fixed prices in use. A value of 1 shows only the first price row,
        ' 2 adds the second, and 3 or more adds the third. The fourth row appears only when a
        ' special-price caption is set.
        Dim BrConCeni As Integer = TekParam.CeniFixKolku

        ' The error provider given to txtSmeniTekCena needs this form as its container to place
        ' its markers.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.7)

        If CistoMeniPromFixc <> "D" Then
            DodPoleMe("m-datvaziod", 8, lblDatVazi, txtDatVazi)
        End If

        DodPoleOpisMe("p-art", 8, lblSifArt, txtSifArt, lblImeArt, 20)

        DodPoleOpisMe("prazen", 8, lblCena1, txtCena1, lblStCena1, 10)
        If BrConCeni > 1 Then DodPoleOpisMe("prazen", 8, lblCena2, txtCena2, lblStCena2, 10)
        If BrConCeni > 2 Then DodPoleOpisMe("prazen", 8, lblCena3, txtCena3, lblStCena3, 10)
        If TekParam.CenaNaslovSpe <> "" Then DodPoleOpisMe("prazen", 8, lblCena4, txtCena4, lblStCena4, 10)

        If CistoMeniPromFixc <> "D" Then
            DodPoleOpisMe("smeni-tek-cena", 2, lblSmeniTekCena, txtSmeniTekCena, lblSmeniTekCenaOpis, 15)
        End If

        ZavrsiNovBezGroup()

        'Labeli vo desniot del od maskata
        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        lblCena1.Text = TekParam.CenaNaslov1
        lblCena2.Text = TekParam.CenaNaslov2
        lblCena3.Text = TekParam.CenaNaslov3
        lblCena4.Text = TekParam.CenaNaslovSpe

        txtSmeniTekCena.Text = "D"  'Vo default slucaj, vo seto vreme da se smeni i tekovnata cena
        'Default e prazen string i ne se zema vo predvid pri bidejki ne pretstava tocno 'D' ili 'N'

        If CistoMeniPromFixc = "D" Then
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtDatVazi
        End If
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        ' Old values come from the labels filled during article validation. New values come from
        ' what the user left in the text boxes.
        Dim StCena1 As Decimal = Konv.TxtVoDec(lblStCena1.Text)
        Dim NovaCena1 As Decimal = Konv.TxtVoDec(txtCena1.Text)
        Dim StCena2 As Decimal = Konv.TxtVoDec(lblStCena2.Text)
        Dim NovaCena2 As Decimal = Konv.TxtVoDec(txtCena2.Text)
        Dim StCena3 As Decimal = Konv.TxtVoDec(lblStCena3.Text)
        Dim NovaCena3 As Decimal = Konv.TxtVoDec(txtCena3.Text)
        Dim StCena4 As Decimal = Konv.TxtVoDec(lblStCena4.Text)
        Dim NovaCena4 As Decimal = Konv.TxtVoDec(txtCena4.Text)

        TekstPoraki.Text = ""

        ' All four prices are written in this order, including rows that are not placed on the
        ' screen. An exception at any step skips the remaining steps and its message is appended,
        ' while the fields are still cleared afterwards.
        Try
            SmeniCena(StCena1, NovaCena1, "1")
            SmeniCena(StCena2, NovaCena2, "2")
            SmeniCena(StCena3, NovaCena3, "3")
            SmeniCena(StCena4, NovaCena4, "7")

            'Ja updatirame cenata vo vrska so stoka kupena od konkretniot smetkovoden organizacioneden
            If TekParam.VrziDogcOrg <> "" Then
                ' Only the first price is passed here, with its with-tax flag and the entered
                ' date. A message is added only when the call returns True.
                If UnvMater.SmeniCenaVoSoa(TekParam.VrziDogcOrg, txtSifArt.Text, NovaCena1, TekParam.Cena1SoDanok, txtDatVazi.Value) = True Then
                    TekstPoraki.Text &= "Smeneta tekovna cena vo org.ed. " & TekParam.VrziDogcOrg & ControlChars.CrLf
                End If
            End If


            'Smeneta cena vo nivnata zaedo dadena slucuvalencka grupa
            If TekParam.VrziNekojaCGrupaKojaCena > 0 Then

                Dim NovCena As Decimal
                Dim CenaSoDanok As String
                Dim ImaSlu As Boolean = True

                ' Only the price chosen by the setting counts, and only if it changed. For
                ' example, with setting 2, old price 100 and new price 120, the group gets 120
                ' with Cena2SoDanok. With an unchanged price, or a setting of 4 or more, no group
                ' call is made.
                If TekParam.VrziNekojaCGrupaKojaCena = 1 AndAlso NovaCena1 <> StCena1 Then
                    NovCena = NovaCena1
                    CenaSoDanok = TekParam.Cena1SoDanok
                ElseIf TekParam.VrziNekojaCGrupaKojaCena = 2 AndAlso NovaCena2 <> StCena2 Then
                    NovCena = NovaCena2
                    CenaSoDanok = TekParam.Cena2SoDanok
                ElseIf TekParam.VrziNekojaCGrupaKojaCena = 3 AndAlso NovaCena3 <> StCena3 Then
                    NovCena = NovaCena3
                    CenaSoDanok = TekParam.Cena3SoDanok
                Else
                    ImaSlu = False
                End If

                If ImaSlu Then
                    ' The group update is dated today, not the effective date entered on the form.
                    UnvMater.SmeniCenaVoSoaGrOrg(TekParam.VrziNekojaCGrupa, txtSifArt.Text, NovCena, CenaSoDanok, _
                                                 Date.Today)
                End If

            End If

        Catch greska As Exception
            TekstPoraki.Text &= "Greska " & greska.Message
        End Try

        ' Passing True also empties the article code, so the next article starts from a blank
        ' form.
        BlanPolinja(True)
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' Runs sp_PromRazlFixArt on the connection cn for one price type. It is called even when the
    ''' old and new prices are equal. The article code, effective date and D/N flag are taken
    ''' directly from the form controls.
    ''' </summary>
    Private Sub SmeniCena(ByVal StaraCena As Decimal, ByVal NovaCena As Decimal, ByVal KojaCena As String)
        Dim sqlCnd As New SqlCommand

        With sqlCnd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PromRazlFixArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_art", txtSifArt.Text))
            .Parameters.Add(New SqlParameter("@Datum_VaziOd", txtDatVazi.Value))
            .Parameters.Add(New SqlParameter("@StaraCena", StaraCena))
            .Parameters.Add(New SqlParameter("@NovaCena", NovaCena))
            .Parameters.Add(New SqlParameter("@KojaCena", KojaCena))
            .Parameters.Add(New SqlParameter("@SmeniTekCena", txtSmeniTekCena.Text))
            .ExecuteNonQuery()
        End With

        ' This is reached only if the procedure did not throw. Otherwise the exception passes to
        ' the handler in IzvrsiObrabotka and no "postavena" line is written.
        TekstPoraki.Text &= NovaCena.ToString & " e postavena" & ControlChars.CrLf
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' False keeps the article code, which validation relies on because it clears the prices of the
    ''' code just entered.
    ''' </summary>
    Private Sub BlanPolinja(ByVal IArtikal As Boolean)
        If IArtikal Then txtSifArt.Text = ""

        txtCena1.Text = ""
        lblStCena1.Text = ""
        txtCena2.Text = ""
        lblStCena2.Text = ""
        txtCena3.Text = ""
        lblStCena3.Text = ""
        txtCena4.Text = ""
        lblStCena4.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim StMeni() As String = {"", "a-izv_prom_ceni", "a-katart", "a-pregart", "a-kartart", _
                                  "a-tekzal", "a-ispfakt", "a-kalk"}
        Return StMeni
    End Function

    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifArt.Validated
        Dim Gr As Greski
        Dim Art As New BazaArtikl
        Dim StCena, NovaCena As Decimal

        ' Previous prices are cleared first, so if the article cannot be loaded, every price field
        ' stays empty.
        BlanPolinja(False)

        If Art.Podigni(txtSifArt.Text, PodigniOpcii.Postoecki, Gr) Then
            ' If a change is already recorded for this article, date and type, the pending new/old
            ' pair is shown. Otherwise the field and the label both get the stored price, for
            ' example Dogcena 50 gives 50 and 50. Price 4 reads type "7" or Specena.
            If CistoMeniPromFixc <> "D" AndAlso ZemiOdRazlFix("1", StCena, NovaCena) Then
                txtCena1.Text = NovaCena.ToString
                lblStCena1.Text = StCena.ToString
            Else
                txtCena1.Text = Art.Dogcena.ToString
                lblStCena1.Text = txtCena1.Text
            End If

            If CistoMeniPromFixc <> "D" AndAlso ZemiOdRazlFix("2", StCena, NovaCena) Then
                txtCena2.Text = NovaCena.ToString
                lblStCena2.Text = StCena.ToString
            Else
                txtCena2.Text = Art.Malcena.ToString
                lblStCena2.Text = txtCena2.Text
            End If

            If CistoMeniPromFixc <> "D" AndAlso ZemiOdRazlFix("3", StCena, NovaCena) Then
                txtCena3.Text = NovaCena.ToString
                lblStCena3.Text = StCena.ToString
            Else
                txtCena3.Text = Art.Gotcena.ToString
                lblStCena3.Text = txtCena3.Text
            End If

            If CistoMeniPromFixc <> "D" AndAlso ZemiOdRazlFix("7", StCena, NovaCena) Then
                txtCena4.Text = NovaCena.ToString
                lblStCena4.Text = StCena.ToString
            Else
                txtCena4.Text = Art.Specena.ToString
                lblStCena4.Text = txtCena4.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up RazlFix by article code, by the txtDatVazi date converted with VoSqlDat, and by
    ''' price type, and uses only the first row read. Both outputs are zeroed first, so a miss
    ''' returns False with 0 and 0.
    ''' </summary>
    Private Function ZemiOdRazlFix(ByVal KojaCena As String, ByRef StCena As Decimal, ByRef NovaCena As Decimal) As Boolean
        Dim NasedenPromena As Boolean = False
        Dim sdr As SqlDataReader
        Dim sqlCmd As New SqlCommand

        StCena = 0
        NovaCena = 0

        With sqlCmd
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "SELECT Stara_Cena, Nova_Cena FROM RazlFix WHERE Sifra_Art = @Sifra_Art" & _
                    " AND Datum_VaziOd = @Datum_VaziOd AND TIP = @Tip"
            .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt.Text))
            .Parameters.Add(New SqlParameter("@Datum_VaziOd", VoSqlDat(txtDatVazi.Value)))
            .Parameters.Add(New SqlParameter("@Tip", KojaCena))
            sdr = .ExecuteReader
        End With

        With sdr
            If .Read Then
                StCena = Konv.ObjVoDec(.Item("Stara_cena"))
                NovaCena = Konv.ObjVoDec(.Item("Nova_cena"))
                NasedenPromena = True
            End If
            ' The reader is closed before returning because validation runs four lookups one after
            ' another on the same connection cn.
            .Close()
        End With

        Return NasedenPromena
    End Function

End Class
