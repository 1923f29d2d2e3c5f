' Lists orders from the database for a chosen unit code, order code and date range, and lets the
' user mark rows with "+" to change their document status, with behaviour set by the Status
' argument: "Z", "O" or the read-only "P". The cmdPredlozi button fills the grid through
' sp_DajNaracki. IzvrsiObrabotka gathers the marked rows into NarZaPopravka and hands them to
' NaracZaSpremanje, which calls StaviStatusNar once per row. The grid is then cleared.
' bGridAktiven records whether focus is in the grid editors or the filter fields, and this decides
' F4 and preview navigation.
Option Strict Off
Option Explicit On 
Public Class ObrStatNar
	Inherits ObrOpst

    ''' <summary>
    ''' True after focus enters one of the grid editor fields and False after it enters a filter
    ''' field; F4 and MozePreviewNavig both read it.
    ''' </summary>
    Private bGridAktiven As Boolean

    Public Sub New(ByVal AktMoznost As String, ByVal Status As String)
        MyBase.New("", AktMoznost)

        ' Status should be "Z", "O" or "P"; with any other value ImeObrabotka returns Nothing and
        ' the list query gets no status parameters.
        bStatus = Status

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' No branch matches an unknown status, so the function then falls through and returns Nothing.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        If bStatus = "Z" Then
            Return "NALOG ZA SPREMAWE NA NARA^KA"
        ElseIf bStatus = "P" Then
            Return "PREGLED NA NARA^KI"
        ElseIf bStatus = "O" Then
            Return "OTPOVIKUVAWE NA NALOG ZA SPREMAWE"
        End If
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim FontTekst As New System.Drawing.Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me
        Controls.Add(cmdIzv)
        Controls.Add(chSamoTekKor)
        OpstiPodatociForma("meni-azurdok", TocnaVisina(), TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)


        NovGroup(grBoxOsn)
        DodPoleOpis("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOe, 30)
        DodPoleOpis("m-SifNar", 3, lblSifra_Nar, txtSifra_Nar, lblImeNar, 30)
        DodPole("datum", 8, lblDatOd, txtDatOd)
        ' The end date sits to the right of the start date and shares its label, so the pair reads
        ' as one range.
        DodPoleDesnoBezLbl(8, txtDatDo, lblDatOd, 25)
        DodPole("prazen", 10, lblPredlozi, cmdPredlozi)
        cmdPredlozi.Text = resTek.GetStrRob("cmd-predlozi")
        DodPole("prazen", 20, lblSamoTekKor, chSamoTekKor)
        ' The checkbox is moved onto the button's row, 10 pixels to its right, instead of its own
        ' row.
        chSamoTekKor.Top = cmdPredlozi.Top
        chSamoTekKor.Left = cmdPredlozi.Left + cmdPredlozi.Width + 10


        DodPoleDesnoBezLbl(14, lblPrikDok, lblPredlozi, 35)
        lblPrikDok.Text = resTek.GetStrRob("F4-prikdok")

        ZavrsiGroup(624)
        Dim bModif As Boolean
        ' Only the "P" mode makes the grid non-editable; it pairs with the early return in
        ' txtOk_KeyPress.
        If bStatus = "P" Then
            bModif = False
        Else
            bModif = True
        End If
        lstNaracki = New NasLstEd("nar", 5, 88, 800, 200, Nothing, bModif, FontTekst, FontTekst)
        With lstNaracki
            .PocniCrtanje() 'inicijalizacija
            ' This column holds the "+" mark that IzvrsiObrabotka reads back through the key
            ' "oklst".
            .DodajKolona("oklst", "+", txtOk, 20, False)
            .DodajKolona("celbrlst", resTek.GetStrRob("broj"), txtCelBr, 100, True)
            .DodajKolona("datnarlst", resTek.GetStrRob("p-dat_naracka"), txtDatNar, 80, True)
            .DodajKolona("kuplst", resTek.GetStrRob("m-komint"), txtKomint, 60, True)
            .DodajKolona("imekuplst", resTek.GetStrRob("Ime"), txtImeKup, 200, True)
            .DodajKolona("mestolst", resTek.GetStrRob("m-mesto"), txtMesto, 80, True)
            .DodajKolona("iznoslst", resTek.GetStrRob("m-iznos"), txtIznos, 90, True)
            'Ovie podatoci se vo lstNaracki ama ne treba da bidat vidlivi
            .DodajKolona("oelst", resTek.GetStrRob("m-oe"), txtSifOe, 0, True)
            ' These zero-width columns, with "oelst", carry the order key that IzvrsiObrabotka and
            ' PrikNar read from the selected row.
            .DodajKolona("narlst", resTek.GetStrRob("p-tipnar"), txtSifNar, 0, True)
            .DodajKolona("brnarlst", resTek.GetStrRob("p-br_naracka"), txtBrNar, 0, True)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so moving between rows is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .Pocni()
        End With


        Controls.AddRange(New System.Windows.Forms.Control(7) {lstNaracki, txtOk, _
            txtSifOe, txtSifNar, txtBrNar, txtDatNar, txtKomint, txtIznos})

        ' One character is enough because only "+" or a space is ever stored as the mark.
        txtOk.MaxLength = 1
        DodajHandleri()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' The form is widened by 330 pixels, and the grid and message box are moved after
        ' NacrtajEkran has placed them.
        Me.Width = Me.Width + 330
        txtDatOd.Value = System.DateTime.Today
        txtDatDo.Value = System.DateTime.Today
        lstNaracki.Top = lstNaracki.Top + 65
        lstNaracki.Left = lstNaracki.Left + 10
        TekstPoraki.Top = TekstPoraki.Top + 305
        TekstPoraki.Height = TekstPoraki.Height - 100
        TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        ActiveControl = txtOk
        ' Focus ends on the unit code field, so the form opens in filter mode.
        ActiveControl = txtSifra_Oe

        With cmdIzv
            .Text = resTek.GetStrRob("cmd-preg")
            .TabIndex = 102
            .BackColor = System.Drawing.Color.FromArgb(247, 214, 214)
            .FlatStyle = System.Windows.Forms.FlatStyle.Popup
            ' Image.FromFile throws if 67.ico is missing from the executable's folder.
            .Image = System.Drawing.Image.FromFile(PatekaExe + "67.ico")
            .Top = cmdKraj.Top
            .Left = cmdKraj.Right + 13
            .Height = 40
            .Width = 80
            .ImageAlign = System.Drawing.ContentAlignment.BottomRight
            .TextAlign = System.Drawing.ContentAlignment.BottomLeft
            .Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        End With

        chSamoTekKor.Text = resTek.GetStrRob("p-samo_tekkor")

    End Sub

    ''' <summary>
    ''' Reloads the grid from sp_DajNaracki on the shared connection cn. The reader is read to the
    ''' end before it is closed.
    ''' </summary>
    Private Sub PopolniGrid()
        Dim Dr As SqlClient.SqlDataReader
        Dim Cmd As New SqlClient.SqlCommand

        With Cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajNaracki"
            .Parameters.Clear()

            ' A blank or whitespace-only code is sent as DBNull rather than as an empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(txtSifra_Oe.Text.Trim() = "", _
                System.DBNull.Value, txtSifra_Oe.Text.Trim()))) 'OpisOE 
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", IIf(txtSifra_Nar.Text.Trim() = "", _
                System.DBNull.Value, txtSifra_Nar.Text.Trim())))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatOd.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))
            ' "Z" lists orders whose status is "I" and "O" lists those with "N". "P" adds neither
            ' parameter, so it sees orders in any status.
            If bStatus = "Z" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Stat_Dok_Nar", "I"))
                ' "S" is sent when the SpremNarSamo parameter is "D"; any other value sends "N".
                If SpremNarSamo = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Spec_Narac_Stat", "S"))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Spec_Narac_Stat", "N"))
                End If
            ElseIf bStatus = "O" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Stat_Dok_Nar", "N"))
                If SpremNarSamo = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Spec_Narac_Stat", "S"))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Koi_Spec_Narac_Stat", "N"))
                End If
            End If
            Dr = .ExecuteReader()
        End With

        Dim SifraOe As String
        Dim SifraNar As String
        Dim BrojNar As String
        Dim DokBroj As String
        Dim ImeKup As String
        Dim ImeObj As String
        Dim Iznos As Decimal
        Dim RedPod() As String
        Dim TekstOk As String

        With lstNaracki
            .PocniCrtanje() 'inicijalizacija
            .BrisiLista()

            While Dr.Read()
                SifraOe = Convert.ToString(Dr.Item("Sifra_Oe"))
                SifraNar = Convert.ToString(Dr.Item("Sifra_Nar"))
                BrojNar = Convert.ToString(Dr.Item("Broj_Nar"))
                DokBroj = UnvFormat.OeDokBroj(SifraOe, SifraNar, BrojNar)
                ImeKup = (ObjVoStr(Dr.Item("ImeKup"))).Trim()
                ImeObj = (ObjVoStr(Dr.Item("ImeObj"))).Trim()
                If ImeObj <> "" Then
                    ' For example, ImeObj "Shop" and ImeKup "Buyer" give "Shop//Buyer"; with no
                    ' object name only the buyer name is shown.
                    ImeKup = ImeObj + "//" + ImeKup
                End If
                Iznos = ObjVoDec(Dr.Item("Iznos"))

                TekstOk = ""
                ' In "P" mode the mark column only shows which orders are already in status "N".
                ' In the other modes every row starts unmarked.
                If bStatus = "P" AndAlso ObjVoStr(Dr.Item("Stat_Dok_Nar")) = "N" Then
                    TekstOk = "+"
                End If

                ' The ten values must follow the DodajKolona order exactly, because Pole later
                ' reads them back by column key.
                RedPod = New String() {TekstOk, _
                    DokBroj, _
                    Format(Convert.ToDateTime(Dr.Item("Datum_Nar")), "dd/MM/yyyy"), _
                    Convert.ToString(Dr.Item("Sifra_Kup")), _
                    ImeKup, _
                    ObjVoStr(Dr.Item("ImeGrad")), _
                    Format(Iznos, "###,###,###.00"), _
                    SifraOe, SifraNar, BrojNar}
                .DodajRedica(RedPod)
            End While
            Dr.Close()

            ' A trailing empty row is added, as in NacrtajEkran. Its blank "oelst" is what PrikNar
            ' rejects.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub
    ''' <summary>
    ''' Filter fields clear bGridAktiven on Enter, while the mark and key editors set it.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifra_Oe.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Nar.Enter, AddressOf Pole_Enter
        AddHandler txtDatOd.Enter, AddressOf Pole_Enter
        AddHandler txtDatDo.Enter, AddressOf Pole_Enter

        AddHandler txtOk.Enter, AddressOf Pole_Enter1
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter1
        AddHandler txtSifNar.Enter, AddressOf Pole_Enter1
        AddHandler txtBrNar.Enter, AddressOf Pole_Enter1
        AddHandler txtDatNar.Enter, AddressOf Pole_Enter1
        AddHandler txtKomint.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Tells the base form that preview navigation is refused while focus is in the grid editors.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function
    Protected Overrides Function TocnaVisina() As Integer
        ' The same value is passed as the form height in NacrtajEkran.
        Return 530
    End Function

    Private Sub cmdPredlozi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredlozi.Click
        PopolniGrid()
        ' Focus moves to the mark column so the user can start marking rows straight away.
        ActiveControl = txtOk
    End Sub
    ''' <summary>
    ''' Empties the list down to one blank row, the same as the tail of PopolniGrid but without
    ''' PocniBezFokus.
    ''' </summary>
    Private Sub IzbrisiGrid()
        With lstNaracki
            .PocniCrtanje() 'inicijalizacija
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
        End With
    End Sub
    Private bStatus As String = ""
    ''' <summary>
    ''' Read once, when the form instance is created; a later change to the parameter is not seen by
    ''' an open form.
    ''' </summary>
    Private SpremNarSamo As String = TekParam.ZemiStr("SpremNarSamo")
    Protected Overrides Sub IzvrsiObrabotka()
        ' In view-only mode nothing is written; the message is set and the grid is emptied.
        If bStatus = "P" Then
            TekstPoraki.Text = "(samo pregled)"
            IzbrisiGrid()
            Return
        End If
        Dim NumRed As Integer = lstNaracki.BrojNaRedici
        ' ReDim with NumRed gives NumRed+1 slots, enough because at most NumRed rows can be
        ' marked. BrojZapisi starts at -1 so it always holds the last filled index.
        ReDim NarZaPopravka(NumRed)
        Dim BrojZapisi As Integer = -1

        Dim RBr As Integer

        ' Grid rows are numbered from 1, while NarZaPopravka is filled from 0.
        For RBr = 1 To NumRed
            If lstNaracki.Pole("oklst", RBr) = "+" Then
                BrojZapisi = BrojZapisi + 1
                NarZaPopravka(BrojZapisi).Sifra_Oe = lstNaracki.Pole("oelst", RBr)
                NarZaPopravka(BrojZapisi).Sifra_Nar = lstNaracki.Pole("narlst", RBr)
                NarZaPopravka(BrojZapisi).Broj_Nar = lstNaracki.Pole("brnarlst", RBr)
            End If
        Next
        ' For example, 5 rows with rows 2 and 4 marked leave BrojZapisi at 1 and a two-element
        ' array. With nothing marked it becomes a zero-length array.
        ReDim Preserve NarZaPopravka(BrojZapisi)
        If BrojZapisi < 0 Then
            TekstPoraki.Text = "NEMA NARA^KI ZA SPREMAWE"
            IzbrisiGrid()
            Return
        End If

        Dim PorakiZaNarac As String = ""
        ' The grid is cleared whether this succeeds or not, so the user must press cmdPredlozi
        ' again to see the new state.
        If NaracZaSpremanje(NarZaPopravka, bStatus, PorakiZaNarac) Then
            TekstPoraki.Text = PorakiZaNarac & vbNewLine & resTek.GetStrRob("uspesno")
        Else
            TekstPoraki.Text = PorakiZaNarac & vbNewLine & resTek.GetStrRob("neuspesno")
        End If
        IzbrisiGrid()

    End Sub
    ''' <summary>
    ''' Calls StaviStatusNar for each order in turn. One failed order does not stop the rest; it
    ''' only turns the result False and adds its error text to Poraki.
    ''' </summary>
    Private Shared Function NaracZaSpremanje(ByVal NarackiZaPopravka() As Naracki, _
            ByVal bStatNar As String, ByRef Poraki As String) As Boolean

        Dim iHigh As Integer
        iHigh = UBound(NarackiZaPopravka)

        Dim Cmd As New SqlClient.SqlCommand
        Dim RBr As Integer
        Dim bUspeh As Boolean = True

        Try
            For RBr = 0 To iHigh
                Dim I As Integer = RBr
                If Not StaviStatusNar(NarackiZaPopravka(I).Sifra_Oe, NarackiZaPopravka(I).Sifra_Nar, _
                    NarackiZaPopravka(I).Broj_Nar, bStatNar, Poraki) Then
                    bUspeh = False
                End If
            Next
        Catch Ex As Exception
            Poraki = Poraki + " " + Ex.Message
            Return False
        End Try

        ' A newline separates earlier error text from the closing message only when there is error
        ' text.
        If Poraki <> "" Then
            Poraki = Poraki & vbNewLine
        End If
        Poraki = Poraki + resTek.GetStrRob("vneseno")
        Return bUspeh
    End Function
    ''' <summary>
    ''' "Z" writes status "N" and "O" writes "I", the reverse of what PopolniGrid lists for each
    ''' mode, so a processed order leaves that mode's list. Any other mode sends no status
    ''' parameter. Errors are appended to wPoraki after a space, and the function returns False.
    ''' </summary>
    Public Shared Function StaviStatusNar(ByVal SifOe As String, _
           ByVal SifNar As String, ByVal BrojNar As String, _
           ByVal wStatNar As String, ByRef wPoraki As String) As Boolean
        Try
            Dim Cmd As New SqlClient.SqlCommand


            With Cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Stavi_StatusNar"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", SifNar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", BrojNar))
                If wStatNar = "Z" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Stat_Dok_Nar", "N"))
                ElseIf wStatNar = "O" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Stat_Dok_Nar", "I"))
                End If
                .ExecuteNonQuery()
            End With

        Catch ex As Exception
            wPoraki = wPoraki + " " + ex.Message
            Return False
        End Try
        Return True
    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True
    End Function
    ''' <summary>
    ''' "+" or "." marks the row and "-" writes a space, so the row no longer equals "+". Both
    ''' suppress the typed key and move to the next row. In "P" mode keys are ignored here, so the
    ''' marks loaded by PopolniGrid stay as they are.
    ''' </summary>
    Private Sub txtOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOk.KeyPress
        If bStatus = "P" Then
            Return
        End If
        Select Case e.KeyChar
            Case "+", "."
                txtOk.Text = "+"
                e.Handled = True
                lstNaracki.OdiVoNarednaRedica()
            Case "-"
                txtOk.Text = " "
                e.Handled = True
                lstNaracki.OdiVoNarednaRedica()
        End Select

    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        ' Any message from the last run is cleared once the unit code passes validation.
        TekstPoraki.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-obrspremnar", "a-preglnar", "a-obrotspremnar", _
            "a-obrzatvfri", "a-preglfri", "a-obrotvfri", _
            "a-blok-komint", "a-prevoznik", "a-komint"}
    End Function

    ''' <summary>
    ''' Holds the three-part key of one order, as read from the hidden grid columns.
    ''' </summary>
    Private Structure Naracki
        Dim Sifra_Oe As String
        Dim Sifra_Nar As String
        Dim Broj_Nar As String
    End Structure
    Private NarZaPopravka() As Naracki

    Private Sub Forma_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' F4 without Alt opens the selected order only while the grid editors have focus. It is
        ' marked handled in either case, so F4 never reaches other handlers.
        If e.KeyCode = System.Windows.Forms.Keys.F4 Then
            If Not e.Alt Then
                If bGridAktiven Then
                    PrikNar()
                End If
                e.Handled = True
            End If

        End If
    End Sub
    Private Sub lblPrikDok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPrikDok.Click
        PrikNar()
    End Sub
    Private Sub PrikNar()
        ' A value of zero or less means no row is current. The blank trailing row is caught below
        ' by its empty unit code.
        If lstNaracki.TekovnaRedica <= 0 Then
            MsgBox("Nema selektiran dokument")
            Exit Sub
        End If

        Dim SifOe As String
        Dim SifNar As String
        Dim BrNar As String

        SifOe = lstNaracki.Pole("oelst").Trim()
        SifNar = lstNaracki.Pole("narlst").Trim()
        BrNar = lstNaracki.Pole("brnarlst").Trim()

        If SifOe = "" Then
            MsgBox("Nema selektiran dokument")
            Exit Sub
        End If
        IzvMater.Naracka("E", SifOe, SifNar, BrNar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
    End Sub

    Private Sub cmdIzv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdIzv.Click
        ' "I" matches the status PopolniGrid lists in "Z" mode and "N" the one listed in "O" mode.
        ' "P" mode also uses "I".
        Dim wStatus As String = "I"
        Dim OdHRMS As DaNe = DaNe.Ne

        If chSamoTekKor.Checked = True Then
            OdHRMS = DaNe.Da
        End If
        If bStatus = "O" Then
            wStatus = "N"
        End If

        ' The dates are passed with DateTime.ToString, so their text form follows the current
        ' culture.
        IzvMater.PrNalNarac _
            ("E", txtSifra_Oe.Text, txtDatOd.Value.ToString, txtDatDo.Value.ToString, txtSifra_Nar.Text, wStatus, "S", OdHRMS)
    End Sub

End Class
