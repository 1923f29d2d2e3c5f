' Builds a report form with two date-range filters (entry date and due date), an account lookup
' and a bank lookup, and runs it in one of two modes. With chPecVirmani unchecked, IzvrsiPrikaz
' passes the filters to IzvPopis.SpecCekovi. With it checked, NajdiPodZaDok runs a stored
' procedure and fills stVirmani with one entry per returned row. Each entry's amount is formatted
' by SrediIznos and printed through IzvVirmani.PP30. SrediIznos also sets Stampac, which PP30
' receives, so it has to run before each print call.
Imports System.Data.SqlClient
Public Class PodgSpecCekovi
    Inherits PodgOpst

    ''' <summary>
    ''' One printed order. The Nal fields and SmetkaPrim/BankaPrim come from each stored-procedure
    ''' row, ImePrim comes from TekParam.ImePret, and the rest come from the right-hand form fields.
    ''' </summary>
    Private Structure VirmaniSta
        Public ImeNal As String
        Public ImePrim As String
        Public BankaNal As String
        Public BankaPrim As String
        Public SmetkaNal As String
        Public SmetkaPrim As String
        Public Iznos As Decimal
        Public Cel As String
        Public DatPec As String
        Public Nacin As String
        Public Sifra As String
        Public Mesto As String
    End Structure
    ''' <summary>
    ''' Shared by both TugaSifra lookups; NacrtajEkran binds it to this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblOd As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblDosp As New Label
    Private WithEvents txtDospOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDospDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite1 As New OpstCheckBox
    Private lblch As New Label
    Private lblch1 As New Label
    Private lblSma As New Label
    Private lblImeSma As New Label
    Private WithEvents txtSma As New TugaSifra("BankSmetki", 1, lblImeSma, GreskaProv)
    Private lblBanki As New Label
    Private lblImeBanki As New Label
    Private WithEvents txtBanka As New TugaSifra("Banki", 6, lblImeBanki, GreskaProv)
    Private lblPecVirmani As New Label
    Private WithEvents chPecVirmani As New OpstCheckBox
    Private lblSifra As New Label
    Private WithEvents txtSifra As New System.Windows.Forms.TextBox
    Private lblNacin As New Label
    Private WithEvents txtNacin As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 1)
    Private lblCel As New Label
    Private txtCel As New OpstTextBox
    Private lblIsklDatum As New Label
    Private chIsklDatum As New OpstCheckBox
    Private lblDat As New Label
    Private WithEvents txtDat As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblIsklDat As New Label
    Private lblMesto As New Label
    Private txtMesto As New OpstTextBox
    Private lblDatum As New Label
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private grboxSelect As New GroupBox

    ''' <summary>
    ''' Assigned only in SrediIznos; a zero amount returns before the assignment, so it keeps
    ''' whatever value it held before.
    ''' </summary>
    Private Stampac As String
    ''' <summary>
    ''' Rebuilt from scratch on every NajdiPodZaDok call; IzvrsiPrikaz reads it right after.
    ''' </summary>
    Private stVirmani() As VirmaniSta

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPECIFIKACIJA NA ^EKOVI"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        ' The left panel holds the grouped date filters plus the account and bank lookups; the
        ' right panel holds the fields used only when printing orders.
        NovContainer(pnlLev)
        NadoluTekMe(0.01)
        NovGroup(grboxSelect, "prazen")
        DodPole("p-dat_vnes", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 10, lblch, chSite)
        DodPole("p-datdosp", 8, lblDosp, txtDospOd)
        DodPoleDesnoTxt(1, 8, lblDosp, txtDospDo)
        DodPole("prazen", 10, lblch1, chSite1)
        ZavrsiGroup(400)
        NovBezGroup()
        DodPoleOpisMe("m-ziro", 2, lblSma, txtSma, lblImeSma, 15)
        DodPoleOpisMe("m-banka", 6, lblBanki, txtBanka, lblImeBanki, 15)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 15, lblPecVirmani, chPecVirmani)
        NadoluTekMe(0.5)
        DodPoleMe("p-cel", 20, lblCel, txtCel)
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        DodPoleMe("p-ne_datum", 8, lblIsklDatum, chIsklDatum)
        DodPoleMe("m-mesto", 15, lblMesto, txtMesto)
        DodPoleMe("p-sifra_nacin", 3, lblSifra, txtSifra)

        ' Puts txtNacin on the same row as txtSifra, under the shared label lblSifra.
        DodPoleMeDesnoTxt(1, 2, lblSifra, txtNacin)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOd
        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")
        ' Both range starts default to the first day of the current year; the range ends are not
        ' set here.
        txtDospOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chPecVirmani.Text = resTek.GetStrRob("m-pecnal")
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Const Da As Boolean = True
        Dim dod, ddo, ddos, dpdo As String
        ' When an all box is checked, the matching strings stay Nothing; in VB, Nothing = "" is
        ' True, so these later become DBNull or go to SpecCekovi as Nothing.
        If chSite.Checked = False Then
            dod = txtOd.Value
            ddo = txtDo.Value
        End If
        '
        If chSite1.Checked = False Then
            ddos = txtDospOd.Value
            dpdo = txtDospDo.Value
        End If

        If chPecVirmani.Checked = Da Then
            NajdiPodZaDok()
            ' NajdiPodZaDok leaves an empty array rather than Nothing when no rows return, so this
            ' exit is not taken; UBound then gives -1 and the loop runs zero times.
            If stVirmani Is Nothing Then Exit Sub
            Dim Iznos As String
            Dim i As Integer
            For i = 0 To UBound(stVirmani)
                IzvVirmani.Koordinati(1)
                Dim j As Integer = i
                ' Must run before PP30, because it refreshes the Stampac value passed in below.
                Iznos = SrediIznos(stVirmani(j).Iznos)
                IzvVirmani.PP30("P", stVirmani(j).ImeNal, stVirmani(j).ImePrim, stVirmani(j).BankaNal, stVirmani(j).SmetkaNal, stVirmani(j).BankaPrim, _
                                stVirmani(j).SmetkaPrim, stVirmani(j).Cel, Iznos, stVirmani(j).Sifra, stVirmani(j).Nacin, stVirmani(j).DatPec, stVirmani(j).Mesto, _
                                Stampac, DaNe.Ne, DaNe.Ne)

            Next
        Else
            ' The lookup texts are passed untrimmed here, whereas NajdiPodZaDok trims them.
            IzvPopis.SpecCekovi(KadeIzv, dod, ddo, ddos, dpdo, txtSma.Text, txtBanka.Text)
        End If

    End Sub
    Private Sub NajdiPodZaDok()
        Const Da As Boolean = True
        Dim sData As SqlDataReader
        Dim sKomanda As SqlCommand
        Dim dod, ddo, dpdod, dpdodo, DatPec As String
        ' Copied into ImePrim of every row.
        Dim ImeZastitnik As String = TekParam.ImePret
        If chSite.Checked = False Then
            dod = txtOd.Value
            ddo = txtDo.Value
        End If
        If chSite1.Checked = False Then
            dpdod = txtDospOd.Value
            dpdodo = txtDospDo.Value
        End If
        If chIsklDatum.Checked = False Then
            ' Formatting as dd.MM.yyyy and then stripping the dots gives eight digits in ddMMyyyy
            ' order. When the box is checked, DatPec stays Nothing and no date is printed.
            DatPec = Format(txtDatum.Value, "dd.MM.yyyy")
            DatPec = Replace(DatPec, ".", "")
        End If

        sKomanda = New SqlCommand
        With sKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_SpecifikacijaNaCekovi_Zbirna"
            .Parameters.Clear()
            ' A blank lookup or date sends DBNull, so that filter gets a null parameter; otherwise
            ' the dates go through Konv.ObjVoDate.
            .Parameters.Add(New SqlParameter("@KojaSmetka", IIf(txtSma.Text.Trim = "", DBNull.Value, txtSma.Text.Trim)))
            .Parameters.Add(New SqlParameter("@Sifra_Ban", IIf(txtBanka.Text.Trim = "", DBNull.Value, txtBanka.Text.Trim)))
            .Parameters.Add(New SqlParameter("@Datum_Vnes_Od", IIf(dod = "", DBNull.Value, Konv.ObjVoDate(dod))))
            .Parameters.Add(New SqlParameter("@Datum_Vnes_Do", IIf(ddo = "", DBNull.Value, Konv.ObjVoDate(ddo))))
            .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", IIf(dpdod = "", DBNull.Value, Konv.ObjVoDate(dpdod))))
            .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", IIf(dpdodo = "", DBNull.Value, Konv.ObjVoDate(dpdodo))))
            ' The reader uses the shared connection cn and is closed after the loop.
            sData = .ExecuteReader
        End With

        ' Grows the array one slot per row: the first row gets index 0, and each later row
        ' triggers ReDim Preserve, so three rows give indices 0 to 2.
        Dim i As Integer = -1
        ReDim stVirmani(-1)

        With sData
            Do While .Read
                i += 1
                If i = 0 Then
                    ReDim stVirmani(0)
                Else
                    ReDim Preserve stVirmani(i)
                End If
                ' ImeNal and BankaNal are both filled from the ImeBanka column.
                stVirmani(i).ImeNal = Konv.ObjVoStr(.Item("ImeBanka"))
                stVirmani(i).SmetkaNal = Konv.ObjVoStr(.Item("ZiroSkaNBRM"))
                stVirmani(i).BankaNal = Konv.ObjVoStr(.Item("ImeBanka"))
                stVirmani(i).ImePrim = ImeZastitnik
                stVirmani(i).SmetkaPrim = Konv.ObjVoStr(.Item("Smetka"))
                stVirmani(i).BankaPrim = Konv.ObjVoStr(.Item("Banka"))
                stVirmani(i).Iznos = Konv.ObjVoDec(.Item("Iznos"))
                ' Cel, Nacin, Sifra, DatPec and Mesto come from the form, so they are the same in
                ' every row; only Mesto is not trimmed.
                stVirmani(i).Cel = txtCel.Text.Trim
                stVirmani(i).Nacin = txtNacin.Text.Trim
                stVirmani(i).Sifra = txtSifra.Text.Trim
                stVirmani(i).DatPec = DatPec
                stVirmani(i).Mesto = txtMesto.Text
            Loop
            .Close()
        End With
    End Sub
    ''' <summary>
    ''' Formats an amount for printing with thousands grouping and two decimals, then marks the left
    ''' side with asterisks. With comma and period separators, 1234.5 becomes "1,234.50" (8
    ''' characters), which is under 17, so the result is "**1,234.50".
    ''' </summary>
    Private Function SrediIznos(ByVal sIznos As Decimal) As String
        Dim DecSep, ThouSep, BrojOdzn As String
        Dim zv As New ZemiVirman
        ' DecSep, ThouSep and Stampac are all read through ZemiVirman.ZemiPret.
        DecSep = ZemiVirman.ZemiPret("DecSep")
        ThouSep = ZemiVirman.ZemiPret("ThouSep")
        ' Zero prints as an empty field and skips the Stampac read below.
        If sIznos = 0 Then Return ""
        Stampac = ZemiVirman.ZemiPret("Stampac")
        BrojOdzn = "###,###,###,##0.00"
        SrediIznos = Format(sIznos, BrojOdzn)
        ' 18 characters is the longest the mask produces with every group filled, for example
        ' 999,999,999,999.99; anything longer is replaced by stars.
        If Len(SrediIznos) > 18 Then Return "************" 'Iznos e nadminat
        ' Any length below 17 gets exactly two stars, so shorter amounts stay shorter than 18. A
        ' 17-character amount such as 99,999,999,999.99 gets one star and reaches 18.
        If Len(SrediIznos) < 17 Then
            SrediIznos = "**" & SrediIznos
        ElseIf Len(SrediIznos) = 17 Then
            SrediIznos = "*" & SrediIznos
        End If
        ' Blank separator settings remove the symbol, so "**1,234.50" with a blank ThouSep becomes
        ' "**1234.50".
        If DecSep.Trim = "" Then SrediIznos = Replace(SrediIznos, ".", "")
        If ThouSep.Trim = "" Then SrediIznos = Replace(SrediIznos, ",", "")
    End Function
    ''' <summary>
    ''' Typing in either entry date unchecks chSite, so the typed range is used instead of being
    ''' ignored.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Same rule for the due-date range and chSite1.
    ''' </summary>
    Private Sub txtDospOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDospDo.ValueChanged, txtDospOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' The run button's caption switches between the print-orders text and the normal show text,
    ''' following the mode IzvrsiPrikaz will use.
    ''' </summary>
    Private Sub chPecVirmani_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPecVirmani.CheckedChanged
        Const Da As Boolean = True
        If chPecVirmani.Checked = Da Then
            cmdPrikazi.Text = resTek.GetStrRob("m-pecnal")
        Else
            cmdPrikazi.Text = resTek.GetStrRob("cmd-prik")
        End If
    End Sub
    ''' <summary>
    ''' Three entries: a blank first slot and two resource keys for related screens.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim VoziMeni(2) As String
        VoziMeni(0) = ""
        VoziMeni(1) = "a-vnes_cekovi"
        VoziMeni(2) = "a-spec_cekovi"
        Return VoziMeni
    End Function
End Class
