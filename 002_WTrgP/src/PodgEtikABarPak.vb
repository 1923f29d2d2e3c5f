' Builds and runs a GS1 label printing form. The user enters an article, package category, lot,
' expiry date, quantities and a copy count, then picks a language, a label template and a printer,
' and the values are handed to PecEtikGS1. NacrtajEkran lays out the fields and offers each .xml
' file in the template folder as a radio choice, and DrugoLoad sets defaults and fills the printer
' list. The shared field kolic holds units per package: validating the article or the package
' category sets it, and it converts between the package quantity and the unit quantity in both
' directions.
Imports MK.Validation
Imports System.ComponentModel

Public Class PodgEtikABarPak
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    ''' <summary>
    ''' Default template folder. NacrtajEkran replaces it with Etiketi\GS1\ under PatekaExe when it
    ''' is missing, and IzvrsiPrikaz builds the chosen template path from the same value.
    ''' </summary>
    Private FileDir As String = "C:\ib\wtrg\Etiketi\GS1\"
    ''' <summary>
    ''' Loop variable of the template scan in NacrtajEkran, kept as a field along with FI.
    ''' </summary>
    Private file As String
    Private FI As System.IO.FileInfo

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)

        DodPoleOpisMe("m-sifkatpak", 3, lblKatPak, txtKatPak, lblImeKatPak, 30)

        DodPoleMe("p-lot", 15, lblLot, txtLot)


        DodPoleMe("m-rok", 5, lblRok, txtRok)
        lblRok.Text &= " " & resTek.GetStrRob("gg-mm-dd")

        DodPoleMe("m-kolic-pak", 5, lblKolic, txtKolic)

        DodPoleMe("m-kolic_edmera", 5, lblKolicEdMera, txtKolicEdMera)

        NadoluTekMe(1)
        DodPoleMe("p-br_kopii", 3, lblBrKopii, txtBrKopii)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxJazik, pnlLev, "prazen")

        DodPoleRadio("p-eng", optEng)
        DodPoleRadio("p-makedonski", optMak)

        optMak.Checked = True

        ZavrsiGroupRadio(190)

        '------------------------------------
        NovContainer(pnlDesen)

        'dodadeno 04.05.2008
        Me.Controls.Add(cboPrinteri)

        Dim i As Integer
        NovGroupRadio(grboxKojaEtiketa, pnlDesen, "p-pecati")
        Dim optEtiketa As OpstRadioButton
        i = -1
        ' Falls back to the folder under PatekaExe; if that one is also missing,
        ' Directory.GetFiles throws.
        If Not System.IO.Directory.Exists(FileDir) Then
            FileDir = PatekaExe & "Etiketi\GS1\"
        End If
        For Each file In System.IO.Directory.GetFiles(FileDir)
            FI = New System.IO.FileInfo(file)
            ' Files with the extension ".xml", in any case, become template choices.
            If String.Equals(FI.Extension, ".xml", StringComparison.OrdinalIgnoreCase) Then
                optEtiketa = New OpstRadioButton
                DodPoleRadio("prazen", optEtiketa)
                ' Text is the file name with .xml removed, e.g. Pallet.XML becomes Pallet; Name
                ' holds the same text so IzvrsiPrikaz can rebuild the path.
                optEtiketa.Text = Replace(FI.Name, ".xml", "", 1, -1, CompareMethod.Text)
                optEtiketa.Name = optEtiketa.Text
                i = i + 1
                ' i starts at -1, so only the first template found is checked by default.
                If i = 0 Then optEtiketa.Checked = True
            End If
        Next

        ZavrsiGroupRadio(190)

        ' SSCC fields are drawn only for this firm when DaliSSCCEdenArtPriem is "D"; IzvrsiPrikaz
        ' tests the same condition before reading them.
        If TekParam.KojaFirma = "OBBEVIA" AndAlso TekParam.DaliSSCCEdenArtPriem = "D" Then
            NovBezGroup()
            DodPoleMe("pecati_SSCC", 12, lblSSCC, chkSSCC)
            DodPoleOpisMe("sscc_oznaka", 15, lblSSCC_Oznaka, txtSSCC_Oznaka, lblSSCC_OznakaOpis, 5)
            ZavrsiNovBezGroup()
        End If

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtArtOd
        txtBrKopii.Text = "1"
        btnPrint.Checked = True
        ' Tab skips the unit quantity, which is normally derived from txtKolic.
        txtKolicEdMera.TabStop = False
        btnPrint.Checked = True

        ' Places the printer list 30 pixels above cmdPrikazi, left-aligned with it.
        With cboPrinteri
            .Left = cmdPrikazi.Left
            .Top = cmdPrikazi.Top - 30
            .Width = 250
            .Height = 25
            .Font = New System.Drawing.Font(fontTekNum, 10)
        End With

        PopolniPrinteri()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtArtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim EngPismo As DaNe = DaNe.Ne
        If optEng.Checked = True Then EngPismo = DaNe.Da

        Dim Printer As String = cboPrinteri.Text.Trim

        Dim ImeEtiketa As String = ""

        ' Takes the first checked template button; if none is checked, ImeEtiketa stays empty.
        For Each ctl As Control In grboxKojaEtiketa.Controls
            If TypeOf ctl Is OpstRadioButton Then
                Dim eopt As OpstRadioButton = ctl
                If eopt.Checked = True AndAlso eopt.Name.Trim <> "" Then
                    ImeEtiketa = FileDir & eopt.Name.Trim & ".xml"

                    Exit For
                End If
            End If
        Next
        ' The SSCC mark is passed only when the fields exist, the box is ticked and the mark is
        ' not blank; otherwise an empty string is passed.
        If TekParam.KojaFirma = "OBBEVIA" AndAlso TekParam.DaliSSCCEdenArtPriem = "D" AndAlso chkSSCC.Checked AndAlso txtSSCC_Oznaka.Text.Trim <> "" Then
            Dim etikGS1 As New PecEtikGS1(Me, txtArtOd.Text, txtKatPak.Text, txtRok.Text.Trim, txtLot.Text.Trim, EngPismo, ObjVoInt(txtBrKopii.Text), ObjVoInt(txtKolic.Text), ImeEtiketa, Printer, txtSSCC_Oznaka.Text.Trim)
        Else
            Dim etikGS1 As New PecEtikGS1(Me, txtArtOd.Text, txtKatPak.Text, txtRok.Text.Trim, txtLot.Text.Trim, EngPismo, ObjVoInt(txtBrKopii.Text), ObjVoInt(txtKolic.Text), ImeEtiketa, Printer, "")
        End If

    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-magstavr", "a-magstatus", " ", _
                        "a-mag_priemizlez", "a-mag_promlokstatus", " ", _
                        "a-mag_sost", "a-mag_kartart", "a-wms-kritzal", " ", _
                     "a-spec_WMSdok", "a-anal_WMSdok", "a-anal_scan_lista", " ", _
                     "a-mag_sporedba", " ", "a-popis-whm", "a-pecetik_slob", "a-etik-rok-lot", "h-F8p", "h-F12"}
    End Function


    Private Sub txtRok_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtRok.Validating
        ' An empty expiry date is allowed; any other text must pass ProveriDatum, and cancelling
        ' keeps focus in the field.
        If txtRok.Text = "" Then Exit Sub
        If Not BazaMagStavr.ProveriDatum(txtRok.Text) Then
            e.Cancel = True
            Msg.Por("dat-ok")
        End If
    End Sub

    Private Sub txtLot_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLot.Validated

    End Sub
    Private Sub PopolniPrinteri()
        Dim Brojac As Integer

        Dim Printer As New System.Drawing.Printing.PrintDocument
        Brojac = 0
        Dim strImeNoviPrinter As String = ""
        ' The empty first entry lets the user leave the printer unset, which gives an empty
        ' Printer in IzvrsiPrikaz.
        Me.cboPrinteri.Items.Add(strImeNoviPrinter)
        For Brojac = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            strImeNoviPrinter = System.Drawing.Printing.PrinterSettings.InstalledPrinters(Brojac)
            Me.cboPrinteri.Items.Add(strImeNoviPrinter)
        Next

        Printer = Nothing
    End Sub

    ''' <summary>
    ''' Units per package for the current article and category. While it is 0, txtKolic_Validated
    ''' clears the unit field and the reverse conversion is skipped.
    ''' </summary>
    Dim kolic As Decimal

    ''' <summary>
    ''' Resets the category to 0 and kolic to 1, then walks the article's package rows. kolic takes
    ''' each row's ZaKolic until a row with SifPak "2" is found, which also sets the category to 2.
    ''' Without such a row kolic ends as the last row's value; if the article is not loaded, it
    ''' stays 1.
    ''' </summary>
    Private Sub PredloziKolic()
        If txtArtOd.Text.Trim = "" Then Exit Sub
        Dim Baza As New BazaABarPak
        Dim GreskiBaza As Greski
        Dim i As Integer
        Baza.Sifra_Art = txtArtOd.Text
        txtKatPak.Text = "0"
        kolic = 1
        If Baza.Podigni(True, PodigniOpcii.Postoecki, GreskiBaza) Then
            For i = 0 To UBound(Baza.StavkiCen)
                kolic = Baza.StavkiCen(i).ZaKolic
                If Baza.StavkiCen(i).SifPak = "2" Then
                    txtKatPak.Text = "2"
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub txtArtOd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtArtOd.Validated
        PredloziKolic()
    End Sub

    Private Sub txtKatPak_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKatPak.Validated
        If txtKatPak.Text.Trim = "" OrElse txtArtOd.Text.Trim = "" Then Exit Sub
        Dim Baza As New BazaABarPak, i As Integer, GreskiBaza As Greski
        Baza.Sifra_Art = txtArtOd.Text
        If Baza.Podigni(True, PodigniOpcii.Postoecki, GreskiBaza) Then
            For i = 0 To UBound(Baza.StavkiCen)
                ' If no row matches the entered category, kolic keeps its previous value.
                If Baza.StavkiCen(i).SifPak = txtKatPak.Text Then
                    kolic = Baza.StavkiCen(i).ZaKolic
                    Exit For
                End If
            Next
        End If
        ' Recomputes the unit quantity with the possibly new factor.
        txtKolic_Validated(Nothing, Nothing)
    End Sub

    Private Sub txtKolic_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKolic.Validated
        If txtKolic.Text.Trim <> "" Then
            ' Example: 3 packages with kolic 12 gives 36. A zero result formats as an empty string
            ' under "#".
            txtKolicEdMera.Text = (TxtVoDec(txtKolic.Text) * kolic).ToString("#")
        End If
    End Sub

    Private Sub txtKolicEdMera_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKolicEdMera.Validated
        If txtKolicEdMera.Text.Trim <> "" AndAlso kolic <> 0 Then
            ' Converts units back to packages through ObjVoInt, then rewrites the unit field from
            ' that package count. For example, 36 units with kolic 12 gives 3 packages and 36
            ' again.
            txtKolic.Text = ObjVoInt(TxtVoDec(txtKolicEdMera.Text) / kolic).ToString("#")
            txtKolicEdMera.Text = (TxtVoDec(txtKolic.Text) * kolic).ToString("#")
        End If
    End Sub
End Class
