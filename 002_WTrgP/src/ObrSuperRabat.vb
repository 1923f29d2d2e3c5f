' A form that creates one credit document for a customer from an amount fetched from the database
' and a percentage. The constructor creates the controls, NacrtajEkran places them and DrugoLoad
' fills defaults, the journal code and the journal number for document type 313. The fetch button
' runs sp_DajPromNaplFakt for the customer and date range to fill four amount fields, and leaving
' either percent box recomputes the preview total. IzvrsiObrabotka requires exactly one non-zero
' percent, then NapraviDok saves the document through sp_ZacuvajAnFinDok, prints copies if asked
' and clears the inputs.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient

Partial Public Class ObrSuperRabat

    ''' <summary>
    ''' Document type code used to load the type record, the last document number, the save call and
    ''' the printout; the success message in NapraviDok repeats it as literal text.
    ''' </summary>
    Public Const SifDokSpecRab = "313"
    ''' <summary>
    ''' Unit code paired with SifDokSpecRab for numbering, saving and printing.
    ''' </summary>
    Public Const SifOESpecRab = "1"

    ''' <summary>
    ''' Every control must exist before InitializeComponent and before NacrtajEkran, which places
    ''' them by reference. The two journal fields share GreskaProv and lblImeNal with their lookup
    ''' boxes.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        GreskaProv = New ErrorProvider
        lblSifra_Kup = New Label : lblImeKup = New Label
        txtSifra_Kup = New TugaSifra("Komint", 6, lblImeKup, GreskaProv, False)
        lblOd = New Label : txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblDo = New Label : txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblNaprProm = New Label : txtNaprProm = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
        lblProcNaprProm = New Label : txtProcNaprProm = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
        lblNaplPoFakt = New Label : txtNaplPoFakt = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
        lblProcNaplPoFakt = New Label : txtProcNaplPoFakt = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
        lblZemiPod = New Label : cmdZemiPod = New Button
        lblSifNal = New Label : lblImeNal = New Label : lblBrNal = New Label
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
        txtBrNal = New NumTextBox("0+")
        lblBrKopii = New Label : txtBrKopii = New NumTextBox("0+")
        lblPromTekst = New Label : lblProm = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
        lblFaktTekst = New Label : lblFakt = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
        lblVkupnoTekst = New Label : lblVkupno = New NumTextBox(NumTextBox.FormatirackiOpcii.Defaultot)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Fields are added top to bottom; NadoluTekMe adds vertical gaps between the groups. Each
    ''' DodPoleMeDesno call puts its percent or number field on the same row as the field added just
    ''' before it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovBezGroup()
        NadoluTekMe(0.1F)
        DodPoleOpisMe("komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 20)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblZemiPod, cmdZemiPod)
        NadoluTekMe(0.5F)
        DodPoleMe("m-napraven_promet", 8, lblNaprProm, txtNaprProm)
        DodPoleMeDesno("procent", 3, lblProcNaprProm, txtProcNaprProm)
        DodPoleMe("m-napraven_promet_bezddv", 8, lblPromTekst, lblProm)
        NadoluTekMe(0.2F)
        DodPoleMe("m-napl_po_fakt", 8, lblNaplPoFakt, txtNaplPoFakt)
        DodPoleMeDesno("procent", 3, lblProcNaplPoFakt, txtProcNaplPoFakt)
        DodPoleMe("m-napl_po_fakt_bezddv", 8, lblFaktTekst, lblFakt)
        NadoluTekMe(0.2F)
        DodPoleMe("m-iznos_odobrenie", 8, lblVkupnoTekst, lblVkupno)
        NadoluTekMe(0.5F)
        DodPoleOpisMe("m-knizivonal", 3, lblSifNal, txtSifNal, lblImeNal, 1)
        DodPoleMeDesno("prazen", 6, lblBrNal, txtBrNal)
        DodPoleMe("p-br_kopii", 2, lblBrKopii, txtBrKopii)
        ZavrsiNovBezGroup()
    End Sub

    ''' <summary>
    ''' Runs after layout, so the pixel adjustments below work from positions NacrtajEkran already
    ''' set.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim lBazaTipDok As New BazaTipDok, lGreski As Greski
        Dim SqlKomBrNal As SqlClient.SqlCommand
        Dim lBrNal As NumTextBox
        Me.Width = Me.Width + 180 : Me.Height = Me.Height + 100
        TekstPoraki.Top = TekstPoraki.Top + 30
        TekstPoraki.Height = TekstPoraki.Height - 100
        Me.ActiveControl = txtSifra_Kup
        With txtOd
            ' The start date defaults to the first day of the current month. The end date is left
            ' at its own default.
            .Value = DatVre.PrvDatumMesec(Now())
        End With
        cmdZemiPod.Text = resTek.GetStrRob("cmd-zemimatic")
        ' The fetched amounts are filled only by ZemiPodatoci and read by the calculations, so
        ' they are not editable.
        txtNaprProm.Enabled = False
        ' Each percent label sits 10 px right of its amount and the percent box 5 px after the 30
        ' px label. For example, an amount at Left 200 and Width 100 gives the label Left 310 and
        ' the box Left 345.
        lblProcNaprProm.Left = txtNaprProm.Left + txtNaprProm.Width + 10
        lblProcNaprProm.Width = 30
        txtProcNaprProm.Left = lblProcNaprProm.Left + lblProcNaprProm.Width + 5
        txtNaplPoFakt.Enabled = False
        lblProcNaplPoFakt.Left = txtNaplPoFakt.Left + txtNaplPoFakt.Width + 10
        lblProcNaplPoFakt.Width = 30
        txtProcNaplPoFakt.Left = lblProcNaplPoFakt.Left + lblProcNaplPoFakt.Width + 5
        lblProm.Enabled = False
        lblFakt.Enabled = False
        lblVkupno.Enabled = False
        ' The journal code comes from the type record for 313 when it loads. Otherwise the text
        ' box keeps whatever it already held, and the query below uses that text.
        If lBazaTipDok.Podigni(SifDokSpecRab, PodigniOpcii.Postoecki, lGreski) Then
            txtSifNal.Text = lBazaTipDok.Sifra_Nal.ToString
        End If
        SqlKomBrNal = New SqlClient.SqlCommand("SELECT Broj_Nal FROM BrNal Where Sifra_Nal=@Sifra_Nal", cn)
        SqlKomBrNal.Parameters.AddWithValue("@Sifra_Nal", txtSifNal.Text)
        ' The journal number shown is the value stored in BrNal for that journal code. NapraviDok
        ' later sends it as @Broj_Nal.
        txtBrNal.Text = Konv.ObjVoStr(SqlKomBrNal.ExecuteScalar())
        lblBrNal.Text = "/"
        ' lBrNal is the same control as txtBrNal, so this moves the number box 130 px left. The
        ' "/" label must be placed after the move, because it is positioned 20 px left of the
        ' box's new position.
        lBrNal = txtBrNal : lBrNal.Left = lBrNal.Left - 130
        lblBrNal.Left = txtBrNal.Left - 20
        lblBrNal.Width = 15
        lblImeNal.Width = 40
        lblImeNal.SendToBack()
        txtBrKopii.Text = "1"
    End Sub

    ''' <summary>
    ''' Stops before saving unless a customer is entered and exactly one percent is non-zero. With
    ''' both zero, focus goes to the first percent box; with both non-zero, it goes to the second.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If txtSifra_Kup.Text.Trim = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If
        If Konv.TxtVoDec(txtProcNaprProm.Text.Trim) = 0 AndAlso Konv.TxtVoDec(txtProcNaplPoFakt.Text.Trim) = 0 Then
            Msg.Por("vnes_eden_proc")
            txtProcNaprProm.Focus()
            Exit Sub
        ElseIf Konv.TxtVoDec(txtProcNaprProm.Text.Trim) <> 0 AndAlso Konv.TxtVoDec(txtProcNaplPoFakt.Text.Trim) <> 0 Then
            txtProcNaplPoFakt.Focus()
            Msg.Por("vnes_eden_proc")
            Exit Sub
        End If
        NapraviDok()
    End Sub

    ''' <summary>
    ''' Builds and saves the document from the amounts already on screen. If the fetch was never
    ''' run, the base fields are blank and the computed amount comes from whatever Konv makes of
    ''' empty text.
    ''' </summary>
    Private Sub NapraviDok()
        Dim lKomanda As New SqlClient.SqlCommand, lBrDok As BazaBrDok
        lBrDok = New BazaBrDok
        Dim lBazaTipDok As New BazaTipDok, lGreski As Greski
        Dim lNovBroj As Integer, lBroj_Nal As Int32
        Dim NotZat As String = ""
        Dim lKoeKto As String
        Dim lIznos As Decimal, lProc As Decimal, lIznosProm As Decimal, lIznosPoProm As Decimal
        Dim lSif_Kup As String
        Dim lSif_Nal As Int32
        Dim lSifZa As String
        ' When the first percent is set, the base is lblProm and the total quoted in the text is
        ' txtNaprProm. The second block does the same for the paid-by-invoice fields.
        ' IzvrsiObrabotka ensures only one block applies.
        If Konv.ObjVoDec(txtProcNaprProm.Text) <> 0 Then
            lProc = Konv.ObjVoDec(txtProcNaprProm.Text)
            lIznosProm = Konv.ObjVoDec(lblProm.Text)
            lIznosPoProm = Konv.ObjVoDec(txtNaprProm.Text)
        End If
        If Konv.ObjVoDec(txtProcNaplPoFakt.Text) <> 0 Then
            lProc = Konv.ObjVoDec(txtProcNaplPoFakt.Text)
            lIznosProm = Konv.ObjVoDec(lblFakt.Text)
            lIznosPoProm = Konv.ObjVoDec(txtNaplPoFakt.Text)
        End If
        ' Rounded to whole units with Math.Round's default to-even rule, then negated. For
        ' example, base 123456 at 3% gives 3703.68, which becomes 3704 and is sent as -3704 in
        ' @Dolzi with @Pobaruva at 0.
        lIznos = Math.Round(lIznosProm * lProc / 100 * (-1), 0)
        ' If the type record fails to load, lKoeKto and lSifZa stay Nothing, and SqlParameter
        ' values of Nothing are not sent to the procedure.
        If lBazaTipDok.Podigni(SifDokSpecRab, PodigniOpcii.Postoecki, lGreski) Then
            lKoeKto = lBazaTipDok.KoeKto
            lSifZa = lBazaTipDok.Sifra_Za
        End If
        ' The new number is the last stored number for unit 1 and type 313 plus one, or 1 when no
        ' record exists. The increment is not written back here.
        If lBrDok.Podigni(SifOESpecRab, SifDokSpecRab, PodigniOpcii.Postoecki, lGreski) Then
            lNovBroj = Konv.ObjVoInt(lBrDok.Broj_Dok) + 1
        Else
            lNovBroj = 1
        End If
        lSif_Nal = Konv.TxtVoInt(txtSifNal.Text) : lBroj_Nal = Konv.TxtVoInt(txtBrNal.Text)
        TekstPoraki.Text = ""
        lSif_Kup = txtSifra_Kup.Text.Trim
        ' The "#" format shows the percent without decimals in the document text.
        NotZat = "Na va{ata smetka kaj nas Vi odobruvame super rabat " + lProc.ToString("#") + "%"
        If Konv.ObjVoDec(txtProcNaprProm.Text) <> 0 Then
            NotZat = NotZat + " za napraven promet"
        ElseIf Konv.ObjVoDec(txtProcNaplPoFakt.Text) <> 0 Then
            NotZat = NotZat + " za fakturiran promet"
        End If
        ' Dates are written as dd.MM.yyyy and amounts with thousands separators and two decimals.
        ' The text is stored through @SlobText.
        NotZat = NotZat + " za periodot " + txtOd.Value.ToString("dd.MM.yyyy") + " - " + txtDo.Value.ToString("dd.MM.yyyy") + " na vkupen iznos od " + lIznosPoProm.ToString("###,##0.00") + " denari i osnova za rabat(vrednost bez DDV) vo iznos od " + lIznosProm.ToString("###,##0.00")
        Try

            With lKomanda
                .Connection = cn
                ' Every parameter below is needed by sp_ZacuvajAnFinDok. Both the document date
                ' and the journal date are today, not the chosen period.
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajAnFinDok"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", SifOESpecRab))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDokSpecRab))
                .Parameters.Add(New SqlParameter("@Broj_Dok", lNovBroj))
                .Parameters.Add(New SqlParameter("@BrojDok", ""))
                .Parameters.Add(New SqlParameter("@Sifra_Nal", lSif_Nal))
                .Parameters.Add(New SqlParameter("@Broj_Nal", lBroj_Nal))
                .Parameters.Add(New SqlParameter("@Datum_Nal", Today.Date))
                .Parameters.Add(New SqlParameter("@Kto", lKoeKto))
                .Parameters.Add(New SqlParameter("@Sifra_Za", lSifZa))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", lSif_Kup))
                .Parameters.Add(New SqlParameter("@Dolzi", lIznos))
                .Parameters.Add(New SqlParameter("@Pobaruva", 0.0))
                .Parameters.Add(New SqlParameter("@Plateno_Dolzi", 0.0))
                .Parameters.Add(New SqlParameter("@Plateno_Pobar", 0.0))
                .Parameters.Add(New SqlParameter("@Dev_Dolzi", 0.0))
                .Parameters.Add(New SqlParameter("@Dev_Pobaruva", 0.0))
                .Parameters.Add(New SqlParameter("@Dev_Plat_Dolzi", 0.0))
                .Parameters.Add(New SqlParameter("@Dev_Plat_Pobar", 0.0))
                .Parameters.Add(New SqlParameter("@Kurs", 0.0))
                .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok", Today.Date))
                .Parameters.Add(New SqlParameter("@Rok", Konv.ObjVoInt(0)))
                .Parameters.Add(New SqlParameter("@Sifra_Oper", "0"))
                .Parameters.Add(New SqlParameter("@Sifra_OpIz", "0"))
                .Parameters.Add(New SqlParameter("@Danok1", "0"))
                .Parameters.Add(New SqlParameter("@Danok2", "0"))
                .Parameters.Add(New SqlParameter("@Opis", ""))
                .Parameters.Add(New SqlParameter("@Broj_Kalk", DBNull.Value))
                .Parameters.Add(New SqlParameter("@OdNadvor", DBNull.Value))
                .Parameters.Add(New SqlParameter("@TipDevKalk", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
                .Parameters.Add(New SqlParameter("@NovAnid", DBNull.Value))
                .Parameters.Add(New SqlParameter("@SlobText", NotZat))
                .ExecuteNonQuery()
            End With
            ' The message hard-codes the unit and type codes and adds only the new number.
            TekstPoraki.Text = "Kreiran dokument 1/313-" + lNovBroj.ToString
            If Konv.TxtVoInt(txtBrKopii.Text) > 0 Then
                ' A printing error is shown in its own message box. The document stays saved and
                ' the form is still cleared.
                Try
                    IzvMater.Odobrenie("E", SifOESpecRab, SifDokSpecRab, lNovBroj.ToString, TipObrazec.Odobrenie, False, Konv.TxtVoInt(txtBrKopii.Text))
                Catch exPec As Exception
                    MsgBox(exPec.ToString)
                End Try
            End If
            Zacisti()
        Catch ex As Exception
            MsgBox(ex.ToString)
            TekstPoraki.Text = "Ne e kreiran dokument"
        End Try
    End Sub

    Protected Overrides Sub NaknPoPotv()
    End Sub

    ''' <summary>
    ''' A customer is required because it is the key parameter of the fetch. After the fetch, focus
    ''' goes to the first percent box.
    ''' </summary>
    Private Sub cmdZemiPod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdZemiPod.Click
        If txtSifra_Kup.Text.Trim = "" Then
            Msg.Por("VnKomint")
            txtSifra_Kup.Focus()
            Exit Sub
        End If
        TekstPoraki.Text = ""
        ZemiPodatoci()
        txtProcNaprProm.Focus()
    End Sub

    ''' <summary>
    ''' The four fields are cleared before reading, so a result with no rows leaves them blank. With
    ''' several rows, the last row's values remain.
    ''' </summary>
    Private Sub ZemiPodatoci()
        Dim lCMD As New SqlClient.SqlCommand, lRead As SqlClient.SqlDataReader, lRed As SqlClient.SqlDataReader
        Dim lNum As Decimal
        Try
            With lCMD
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajPromNaplFakt"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_Kup.Text.Trim))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDo.Value))
                lRead = .ExecuteReader()
            End With
            txtNaprProm.Text = "" : txtNaplPoFakt.Text = "" : lblFakt.Text = "" : lblProm.Text = "" : lblVkupno.Text = ""
            lRed = lRead
            While lRed.Read
                With lRed
                    ' The "#" format rounds to whole numbers and turns zero into an empty string,
                    ' so a zero amount shows as blank.
                    lNum = Konv.ObjVoDec(.Item("NaprProm")) : txtNaprProm.Text = lNum.ToString("#")
                    lNum = Konv.ObjVoDec(.Item("NaplPoFakt")) : txtNaplPoFakt.Text = lNum.ToString("#")
                    lNum = Konv.ObjVoDec(.Item("NaprPromBezDDV")) : lblProm.Text = lNum.ToString("#")
                    lNum = Konv.ObjVoDec(.Item("NaplPoFaktBezDDV")) : lblFakt.Text = lNum.ToString("#")
                End With
            End While
            ' The reader is closed here to free the shared connection cn for later commands. An
            ' exception before this line skips the close.
            lRed.Close()
            lRed = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Preview only: the first percent takes precedence over the second, and the result is shown
    ''' positive, whereas NapraviDok saves the negated value. For example, base 50000 at 2% shows
    ''' 1000.
    ''' </summary>
    Private Sub txtProc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcNaplPoFakt.Validated, txtProcNaprProm.Validated
        Dim lIznos As Decimal, lProc As Decimal, lBaza As Decimal
        If Konv.ObjVoDec(txtProcNaprProm.Text) <> 0 Then
            lProc = Konv.ObjVoDec(txtProcNaprProm.Text)
            lBaza = Konv.ObjVoDec(lblProm.Text)
            lIznos = Math.Round(lBaza * lProc / 100, 0)
            lblVkupno.Text = lIznos.ToString
        ElseIf Konv.ObjVoDec(txtProcNaplPoFakt.Text) <> 0 Then
            lProc = Konv.ObjVoDec(txtProcNaplPoFakt.Text)
            lBaza = Konv.ObjVoDec(lblFakt.Text)
            lIznos = Math.Round(lBaza * lProc / 100, 0)
            lblVkupno.Text = lIznos.ToString
        Else
            lblVkupno.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Clears the customer, amounts and percents after a successful save. The dates, journal fields
    ''' and copy count are kept for the next document.
    ''' </summary>
    Private Sub Zacisti()
        txtSifra_Kup.Text = "" : txtNaprProm.Text = "" : txtNaplPoFakt.Text = "" : txtProcNaprProm.Text = "" : txtProcNaplPoFakt.Text = ""
        lblFakt.Text = "" : lblProm.Text = "" : lblVkupno.Text = ""
        Me.ActiveControl = txtSifra_Kup
    End Sub

End Class
