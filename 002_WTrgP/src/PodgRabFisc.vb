' A Windows Forms screen for running a fiscal printer by hand. It offers zeroing, control,
' periodic, diagnostic and per-receipt reports, setting the printer's date and time, cash deposit,
' receipt header lines, and closing fiscal or storno receipts. NacrtajEkran builds the left and
' right panels, and which controls exist depends on Zemi.FiscPrn. Each click handler calls one
' IzvFiscPrn routine and keeps its button disabled during the call; the zeroing handler does so
' only after the user confirms. Values returned through arguments are written into txtPoraka.
Imports System.Windows.Forms
Imports WTrgP.Izvestai


Partial Public Class PodgRabFisc

    ''' <summary>
    ''' Bound to this form at the start of NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Multiline output area for screen reports and diagnostics. It is added to pnlLev only when
    ''' Zemi.FiscPrn is not "D", the same case in which the buttons that write to it exist.
    ''' </summary>
    Private txtPoraka As New TextBox
    ''' <summary>
    ''' Marks buttons that change printer state or money: zeroing, date/time, cash deposit, header
    ''' line and both receipt-closing buttons.
    ''' </summary>
    Private BojaOpasnaOpcija As System.Drawing.Color = System.Drawing.Color.LightPink

    Dim grboxFaktura As New GroupBox
    Dim grboxSelect As New GroupBox
    Dim grboxDrugo As New GroupBox
    Dim grboxNaslovSmetka As New GroupBox
    Dim grBoxZatvoriSmetka As New GroupBox

    Dim lblFisc As New Label

    Dim chFisc As New OpstCheckBox

    Dim lblBrKopii As New Label
    Private WithEvents txtBrKopii As New NumTextBox("+")

    Dim lblPariVnes As New Label
    Private WithEvents txtPariVnes As New NumTextBox

    Dim lblRbrNaslov As New Label
    Private WithEvents txtRbrNaslov As New NumTextBox

    Dim lblPostaviAdresa As New Label
    Dim lbl_1_Naslov As New Label
    Private WithEvents txt_1_Naslov As New OpstTextBox

    Private WithEvents cmdNuliraj As New System.Windows.Forms.Button
    Private WithEvents cmdKontrolenIzvestaj As New System.Windows.Forms.Button
    Private WithEvents cmdPerIzvEkran As New System.Windows.Forms.Button
    Private WithEvents cmdPerIzvDetalen As New System.Windows.Forms.Button
    Private WithEvents cmdPerIzvSkraten As New System.Windows.Forms.Button
    Private WithEvents cmdDijagnostika As New System.Windows.Forms.Button
    Private WithEvents cmdDatVre As New System.Windows.Forms.Button
    Private WithEvents cmdIzvPoBrSmetka As New System.Windows.Forms.Button
    Private WithEvents cmdIzvPoBrSmetkaSkraten As New System.Windows.Forms.Button
    Private WithEvents cmdZatvFiscSm As New System.Windows.Forms.Button
    Private WithEvents cmdZatvFiscStSm As New System.Windows.Forms.Button
    Private WithEvents cmdVnesiPari As New System.Windows.Forms.Button
    Private WithEvents cmdPostaviAdresa As New System.Windows.Forms.Button

    Dim lblSmOd As New Label
    ''' <summary>
    ''' Start of the receipt-number range; txtSmDo is the end. Both are read through Konv.TxtVoInt
    ''' by the per-receipt report handlers.
    ''' </summary>
    Private WithEvents txtSmOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtSmDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Dim lblDatum As New Label
    ''' <summary>
    ''' Start and end dates passed to the screen, detailed and short periodic reports.
    ''' </summary>
    Dim txtPocDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim txtKrDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim lblPrinter As New Label

    Dim lblDat As New Label
    Private WithEvents txtDat As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim lblPecDat As New Label
    Dim chPecDat As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Builds the screen. NovContainer picks a panel, NovGroup opens a group, the Dod* calls add
    ''' controls to it, and ZavrsiGroup closes it with a width, so controls land in whichever group
    ''' is open. DefContainer runs last.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        NovContainer(pnlLev)

        NovGroup(grboxDrugo, "prazen")

        Dim strPrn As String

        ' The label shows the printer code and port. "D" gives "Dun/" plus Zemi.FiscPort, "V"
        ' gives "Dav/" plus the port, "B" gives "Bravo/" with no port, and any other code uses
        ' TekParam.FiscComPort. For example, port 3 gives "Acc/Com3".
        If Zemi.FiscPrn = "D" Then
            strPrn = "Dun/" & Zemi.FiscPort
        ElseIf Zemi.FiscPrn = "V" Then
            strPrn = "Dav/" & Zemi.FiscPort
        ElseIf Zemi.FiscPrn = "B" Then
            strPrn = "Bravo/"
        Else
            strPrn = "Acc/Com" & TekParam.FiscComPort
        End If

        lblPrinter.Text = strPrn

        DodLabela("prazen", lblPrinter)
        lblPrinter.Text = strPrn

        DodButton("nuliranje", 25, cmdNuliraj)
        cmdNuliraj.Height = 30
        NadoluTek(0.5)
        cmdNuliraj.BackColor = BojaOpasnaOpcija

        ' With code "D" the left group holds only the printer label and the zeroing button. Both
        ' branches call ZavrsiGroup(400) so the group opened above is closed either way.
        If Zemi.FiscPrn <> "D" Then
            DodButton("kontrolen-izv", 25, cmdKontrolenIzvestaj)
            cmdKontrolenIzvestaj.Height = 30
            NadoluTek(0.5)

            DodButton("per-izv-dijagn", 25, cmdDijagnostika)

            DodButton("fisc-dat-vre", 25, cmdDatVre)
            cmdDatVre.BackColor = BojaOpasnaOpcija

            DodButton("per-izv-ekran", 25, cmdPerIzvEkran)
            DodButton("per-izv-detalen", 25, cmdPerIzvDetalen)
            DodButton("per-izv-skraten", 25, cmdPerIzvSkraten)
            DodPole("m-datdok", 8, lblDatum, txtPocDatum)
            DodPoleDesnoTxt(1, 8, lblDatum, txtKrDatum)


            DodButton("p-izv_po_br_smetka", 25, cmdIzvPoBrSmetka)
            DodButton("p-izv_po_br_smetka_kratok", 25, cmdIzvPoBrSmetkaSkraten)

            DodPole("od", 8, lblSmOd, txtSmOd)
            DodPoleDesnoTxt(1, 8, lblSmOd, txtSmDo)


            ZavrsiGroup(400)

            ' txtPoraka is placed by hand in pnlLev, outside the group, at y=400 with height 110.
            ' Its bottom edge is at 510, within the 610 returned by TocnaVisina.
            txtPoraka.Multiline = True

            txtPoraka.Location = New System.Drawing.Point(15, 400)
            txtPoraka.Size = New System.Drawing.Size(400, 110)
            txtPoraka.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

            pnlLev.Controls.Add(txtPoraka)
        Else
            ZavrsiGroup(400)
        End If

        lblPrinter.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        NovContainer(pnlDesen)

        NovGroup(grboxSelect, "prazen")
        DodPole("m-vnesipari", 8, lblPariVnes, txtPariVnes)
        DodButton("m-vnesipari", 10, cmdVnesiPari)
        ' Shifted 30 left here; DrugoLoad later moves it 300 right and 30 up, a net 270 right of
        ' where DodButton placed it.
        cmdVnesiPari.Left -= 30
        cmdVnesiPari.BackColor = BojaOpasnaOpcija
        ZavrsiGroup(420)

        NovGroup(grboxNaslovSmetka, "naslov-smetka")
        DodPole("m-rbr", 2, lblRbrNaslov, txtRbrNaslov)
        DodPole("p-naslov", 20, lbl_1_Naslov, txt_1_Naslov)
        ' The button sits in the value slot of a field row so it lines up under the header fields;
        ' its caption is set from resources on the next line.
        DodPole("prazen", 15, lblPostaviAdresa, cmdPostaviAdresa)
        cmdPostaviAdresa.Text = resTek.GetString("postavi-naslov")
        cmdPostaviAdresa.BackColor = BojaOpasnaOpcija
        ZavrsiGroup(420)

        NovGroup(grBoxZatvoriSmetka, "prazen")
        DodButton("m-zatvfiscsm", 20, cmdZatvFiscSm)
        cmdZatvFiscSm.BackColor = BojaOpasnaOpcija
        DodButton("m-zatvfiscstsm", 20, cmdZatvFiscStSm)
        cmdZatvFiscStSm.BackColor = BojaOpasnaOpcija
        ZavrsiGroup(420)


        DefContainer()

    End Sub

    ''' <summary>
    ''' Focus goes to cmdKraj for code "D" because cmdKontrolenIzvestaj is never added to the screen
    ''' in that case. The display selector and Prikazi button are hidden because IzvrsiPrikaz does
    ''' nothing on this screen.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        If Zemi.FiscPrn = "D" Then
            Me.ActiveControl = cmdKraj
        Else
            Me.ActiveControl = cmdKontrolenIzvestaj
        End If

        grpKadePrikazi.Visible = False
        cmdPrikazi.Visible = False
        cmdVnesiPari.Top = cmdVnesiPari.Top - 30
        cmdVnesiPari.Left = cmdVnesiPari.Left + 300
    End Sub

    ''' <summary>
    ''' Same focus rule as DrugoLoad, applied again after the base form's confirmation step.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If Zemi.FiscPrn = "D" Then
            Me.ActiveControl = cmdKraj
        Else
            Me.ActiveControl = cmdKontrolenIzvestaj
        End If
    End Sub

    ''' <summary>
    ''' Fixed form height, enough for txtPoraka, which ends at y=510.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 610
    End Function


    ''' <summary>
    ''' Left empty; the button that would trigger it is hidden in DrugoLoad.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()


    End Sub

#Region " Copy Paste code for events "

    Private Sub cmdKontrolenIzvestaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdKontrolenIzvestaj.Click

        cmdKontrolenIzvestaj.Enabled = False
        IzvFiscPrn.KontrolenIzvestaj()
        cmdKontrolenIzvestaj.Enabled = True

    End Sub

    Private Sub cmdNuliraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdNuliraj.Click
        ' Zeroing runs only when Msg.Norrelor returns True; the prompt defaults to No. The button
        ' is disabled only inside the confirmed branch.
        Dim _ogovor As Boolean = True
        If Msg.Norrelor("predupr-nuliranje", DaNe.Ne) = _ogovor Then
            cmdNuliraj.Enabled = False
            IzvFiscPrn.Nuliranje()
            cmdNuliraj.Enabled = True
        End If

    End Sub

    Private Sub cmdPerIzvSkraten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdPerIzvSkraten.Click

        cmdPerIzvSkraten.Enabled = False
        IzvFiscPrn.Skraten(txtPocDatum.Value, txtKrDatum.Value)
        cmdPerIzvSkraten.Enabled = True

    End Sub

    Private Sub cmdPerIzvDetalen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdPerIzvDetalen.Click

        cmdPerIzvDetalen.Enabled = False
        IzvFiscPrn.Detalen(txtPocDatum.Value, txtKrDatum.Value)
        cmdPerIzvDetalen.Enabled = True

    End Sub

    Private Sub cmdPerIzvEkran_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdPerIzvEkran.Click

        cmdPerIzvEkran.Enabled = False
        ' Ekranski fills the five Single values through its arguments. They are then listed one
        ' per line with CR LF separators, formatted by Single.ToString in the current culture.
        Dim pra1, pra2, stor1, stor2, sm As Single
        IzvFiscPrn.Ekranski(txtPocDatum.Value, txtKrDatum.Value, pra1, pra2, stor1, stor2, sm)
        cmdPerIzvEkran.Enabled = True
        txtPoraka.Text = "Promet A:" & pra1.ToString & Chr(13) & Chr(10) & _
                         "Promet B:" & pra2.ToString & Chr(13) & Chr(10) & _
                         "Storno A:" & stor1.ToString & Chr(13) & Chr(10) & _
                         "Storno B:" & stor2.ToString & Chr(13) & Chr(10) & _
                         "Smetki  :" & sm.ToString

    End Sub

    Private Sub cmdDijagnostika_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdDijagnostika.Click

        cmdDijagnostika.Enabled = False
        Dim Poraka As String
        ' txtPoraka shows whatever Poraka holds once DijagnostikaEkran returns.
        IzvFiscPrn.DijagnostikaEkran(Poraka)

        cmdDijagnostika.Enabled = True
        txtPoraka.Text = Poraka
    End Sub

    Private Sub cmdDatVre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdDatVre.Click

        cmdDatVre.Enabled = False
        Dim datumPArac As Date
        ' The printer's current date and time are read first; if that fails, only the NeVreme
        ' message appears and nothing is set. Otherwise the same value seeds both the date and the
        ' time fields of the Izbor.Opcii dialog.
        If IzvFiscPrn.ZemiDatumVreme(datumPArac) = False Then
            Msg.Por("NeVreme")
        Else
            Dim vremePArac As Date = datumPArac
            If Izbor.Opcii("dat-vre-fisc", "tek-datum-prn", datumPArac, "tek-vreme-prn", vremePArac) Then
                ' The printer is written only when the dialog is confirmed. The message then
                ' reports whether SetirajDatumVreme succeeded.
                If IzvFiscPrn.SetirajDatumVreme(datumPArac, vremePArac) Then
                    Msg.Por("DatVrePost")
                Else
                    Msg.Por("DatVreNePost")
                End If
            End If


        End If

        cmdDatVre.Enabled = True

    End Sub

    Private Sub cmdIzvPoBrSmetkaSkraten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdIzvPoBrSmetkaSkraten.Click


        cmdIzvPoBrSmetkaSkraten.Enabled = False
        ' The short and detailed per-receipt reports take the same From/To range, converted from
        ' text with Konv.TxtVoInt.
        IzvFiscPrn.FinIzvSmSkr(Konv.TxtVoInt(txtSmOd.Text), Konv.TxtVoInt(txtSmDo.Text))
        cmdIzvPoBrSmetkaSkraten.Enabled = True


    End Sub

    Private Sub cmdIzvPoBrSmetka_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdIzvPoBrSmetka.Click

        cmdIzvPoBrSmetka.Enabled = False
        IzvFiscPrn.FinIzvSmDet(Konv.TxtVoInt(txtSmOd.Text), Konv.TxtVoInt(txtSmDo.Text))
        cmdIzvPoBrSmetka.Enabled = True
    End Sub


    Private Sub cmdZatvFiscSm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdZatvFiscSm.Click

        cmdZatvFiscSm.Enabled = False
        ' True closes a normal fiscal receipt and False closes a storno receipt, as the two error
        ' messages show. The message appears only when ZatvoriSmetka returns False.
        If IzvFiscPrn.ZatvoriSmetka(True) = False Then
            MessageBox.Show("Greska pri zatvoranje na smetka")
        End If
        cmdZatvFiscSm.Enabled = True

    End Sub

    Private Sub cmdZatvFiscStSm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdZatvFiscStSm.Click

        cmdZatvFiscStSm.Enabled = False

        If IzvFiscPrn.ZatvoriSmetka(False) = False Then
            MessageBox.Show("Greska pri zatvoranje na storno smetka")
        End If

        cmdZatvFiscStSm.Enabled = True


    End Sub

    Private Sub cmdVnesiPari_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdVnesiPari.Click

        cmdVnesiPari.Enabled = False
        ' The amount is passed as trimmed text, not as a parsed number, so VnesiPari receives the
        ' text as typed without the outer spaces.
        IzvFiscPrn.VnesiPari(txtPariVnes.Text.Trim)
        cmdVnesiPari.Enabled = True


    End Sub


    Private Sub cmdPostaviAdresa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cmdPostaviAdresa.Click

        cmdPostaviAdresa.Enabled = False

        Dim linija As Integer = Konv.TxtVoInt(txtRbrNaslov.Text)
        ' Header lines are numbered 1 to 6. For example, 0 or 7 shows the message and sends
        ' nothing to the printer, and the button is re-enabled in both cases.
        If linija < 1 OrElse linija > 6 Then
            MsgBox("Redniot broj na linija mora da e megu 1 i 6")
        Else
            IzvFiscPrn.PostaviNaslovSmetka(linija, txt_1_Naslov.Text.Trim)
        End If
        cmdPostaviAdresa.Enabled = True

    End Sub

#End Region

End Class
