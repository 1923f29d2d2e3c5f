' Loads a customer by its code and lets the user edit that customer's agreement number and
' quantity discount. It also finds the latest general-conditions date and opens a conditions mask
' for the customer. MojKomint carries the loaded record from the code box's Validated event to
' IzvrsiObrabotka, which writes the edited values back through CistoPotvrdi. The expected order
' is: validate the code, edit the fields, then save or cancel; BlanPolinja resets the screen
' either way. Typing in the editable fields sets bCepnato and disables the code box until the next
' reset.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrKomercUsl
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Field initializers run in declaration order, so GreskaProv and lblImeKup must stay declared
    ''' before the text boxes whose constructors receive them.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Holds the customer loaded in DodeliKup. Nothing means no customer is loaded, and
    ''' CistoPotvrdi then refuses to save.
    ''' </summary>
    Private MojKomint As BazaKomint

#Region " Deklaracii na materijalni podatoci "

    Private lblSifraKup, lblImeKup As New System.Windows.Forms.Label
    Private WithEvents txtSifraKup As New BridanoSifra("Komint", 6, lblImeKup, GreskaProv)
    Private lblDatumOpstiUslovi As New Label
    Private txtDatumOpstiUslovi As New DatumTextBox
    Private lblOpsti As New Label
    Private WithEvents cmdOpsti As New Button
    Private lblDogovorBroj As New Label
    Private WithEvents txtDogovorBroj As New StrTextBox(15, "", True, GreskaProv)
    Private lblUces_Kol, lblUcesKolOpis As New Label
    Private WithEvents txtUces_Kol As New NumTextBox

    ''' <summary>
    ''' True once the user has typed into the agreement or discount field, and the code box stays
    ''' disabled while it is True. Only BlanPolinja clears it.
    ''' </summary>
    Private bCepnato As Boolean
#End Region

    Private grboxOsn As New GroupBox
    Private grboxUsl As New GroupBox
    Private grBoxDogovor As New GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

#End Region

#Region " Preemini "

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        'Nacrtaj Ekran
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 380, TekProm.fontTekNum, 9, 500)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("mp-Sifra_komint", 6, lblSifraKup, txtSifraKup, lblImeKup, 25)
        ZavrsiGroup(624)

        NovGroup(grBoxDogovor)
        DodPole("p-dog_br", 15, lblDogovorBroj, txtDogovorBroj)
        ZavrsiGroup(624)

        NovGroup(grboxUsl)
        DodPole("opsti-uslovi", 8, lblDatumOpstiUslovi, txtDatumOpstiUslovi)
        ' The mask button sits to the right of the date field inside the same group.
        DodPoleDesnoBezLbl(15, cmdOpsti, lblDatumOpstiUslovi, 25)
        DodPoleOpis("kolic-rabat", 5, lblUces_Kol, txtUces_Kol, lblUcesKolOpis, 20)
        lblUcesKolOpis.Text = resTek.GetStrRob("m-fors0rabat")

        ZavrsiGroup(624)

        cmdOpsti.Text = resTek.GetStrRob("pregled-izmena")
        ' Taken out of the tab order so that tabbing from the date goes straight to the discount
        ' field.
        cmdOpsti.TabStop = False

        ' Runs after the fields are added to the form, so the key handlers attach to controls that
        ' are already placed.
        DodajHandleri()
        DefContainer()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Height = 30
        Width = Width + 260
        BlanPolinja()
    End Sub

    Protected Overrides Function TocnaVisina() As Int32
        Return 550
    End Function

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        Dim wSifra As String = txtSifraKup.Text.Trim
        ' A blank code shows the "vnkom" message and saves nothing.
        If wSifra = "" Then
            Msg.Por("vnkom")
            Exit Sub
        End If
        ' This is False when no customer is loaded or the save fails, and then the typed values stay on screen.
        ' Otherwise they are saved and the screen is reset.
        If CistoPotvrdi() = False Then Exit Sub
        BlanPolinja()
        ActiveControl = txtSifraKup
    End Sub
    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanPolinja()
        ActiveControl = txtSifraKup
    End Sub
#End Region

    ''' <summary>
    ''' Describes a per-customer ("K") conditions entry for MaskUslKomercPer. Only the discount and
    ''' term flags are "D", every other entry flag is "N", it is not periodic, and it starts on the
    ''' date shown. The customer code is read from txtSifraKup.Text as typed.
    ''' </summary>
    Private Sub DajUslKomercPerRabatRok(ByVal wSifKup As String)

        Dim mDefUslKomerc As DefUslKomerc
        mDefUslKomerc.VlIzl = "I"
        mDefUslKomerc.Tip_Sif_Kup = "K"
        mDefUslKomerc.Sif_Kup_Gen = txtSifraKup.Text
        mDefUslKomerc.Tip_Sif_Art = ""
        ' Tip_Sif_Art stays empty unless TekParam.PodelArtZaRabat has a value.
        If TekParam.PodelArtZaRabat <> "" Then
            mDefUslKomerc.Tip_Sif_Art = TekParam.PodelArtZaRabat
        End If
        mDefUslKomerc.VnesiCena = "N"
        mDefUslKomerc.VnesiMalCena = "N"
        mDefUslKomerc.VnesiMarza = "N"
        mDefUslKomerc.VnesiUces = "D"
        mDefUslKomerc.VnesiRok = "D"
        mDefUslKomerc.VnesiDodUces = "N"
        mDefUslKomerc.Periodicen = "N"
        mDefUslKomerc.Datum_Od = txtDatumOpstiUslovi.Value

        Dim MojaMaska As MaskUslKomercPer
        Dim MojaBaza As New BazaUslKomercPer
        ' The mask gets its own BazaUslKomercPer and opens as a non-modal MDI child of oForm. Show
        ' returns at once, so cmdOpsti_Click re-enables the buttons while the mask is still open.
        MojaMaska = New MaskUslKomercPer(MojaBaza, AktMoznost, mDefUslKomerc, True)
        MojaMaska.Ednokraten = True

        MojaMaska.MdiParent = oForm
        MojaMaska.Show()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtSifraKup
    End Sub

#Region "Dogenerirani nastani na forma"

#Region " Control Validating "

    Private Sub txtSifraKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraKup.Validated
        TekstPoraki.Text = ""
        ' Both buttons stay off while the record and the date are loaded, so neither can be
        ' clicked with half-loaded values.
        OvozmKontroli(False)
        DodeliKup()
        OvozmKontroli(True)
        ' The mask stays off when the date lookup left a message, so it cannot open with the
        ' previous customer's date.
        If TekstPoraki.Text <> "" Then cmdOpsti.Enabled = False
    End Sub

    ''' <summary>
    ''' A blank code returns without touching MojKomint or the date. Otherwise it loads an existing
    ''' customer (PodigniOpcii.Postoecki), or sets MojKomint to Nothing if loading fails. The date
    ''' lookup runs in both cases.
    ''' </summary>
    Private Sub DodeliKup()
        Dim wGreski As Greski
        Dim wSifraKup As String

        wSifraKup = txtSifraKup.Text.Trim
        If wSifraKup = "" Then Exit Sub
        MojKomint = New BazaKomint
        If MojKomint.Podigni(wSifraKup, PodigniOpcii.Postoecki, wGreski) Then
            ' False leaves the code and name as the code box already shows them, so only the
            ' agreement number and discount are filled in.
            DodeliOdBazaKom(False)
        Else
            MojKomint = Nothing
        End If
        NajdiPoslDatumOpstiUslovi()
    End Sub

    Private Sub NajdiPoslDatumOpstiUslovi()
        Try
            Dim cmdNajdiPoslDatum As New System.Data.SqlClient.SqlCommand
            With cmdNajdiPoslDatum
                ' Uses the form's shared connection cn, which this method neither opens nor
                ' closes.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajMaxDatumUslKomerc"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifraKup.Text))
                .Parameters.Add(New SqlParameter("@Datum", SqlDbType.DateTime))
                .Parameters.Item("@Datum").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                txtDatumOpstiUslovi.Value = ObjVoDate(.Parameters.Item("@Datum").Value)

                If txtDatumOpstiUslovi.Value = DefDatum Then
                    txtDatumOpstiUslovi.Value = Date.Today
                End If
            End With
        Catch ex As Exception
            TekstPoraki.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' With True it also overwrites the code and name. BlanPolinja calls it that way with a fresh
    ''' BazaKomint to clear every field.
    ''' </summary>
    Private Sub DodeliOdBazaKom(ByVal DaliSifra As Boolean)
        If MojKomint Is Nothing Then Exit Sub
        With MojKomint
            If DaliSifra Then
                txtSifraKup.Text = .Sifra_Kup
                lblImeKup.Text = .ImeKup
            End If
            txtDogovorBroj.Text = .DogovorBroj
            txtUces_Kol.Text = .Uces_Kol.ToString
        End With

    End Sub

    ''' <summary>
    ''' Copies the agreement number and the discount (converted by TxtVoDec) into MojKomint, and
    ''' returns what Zacuvaj reports.
    ''' </summary>
    Private Function CistoPotvrdi() As Boolean
        If MojKomint Is Nothing Then Return False
        Dim wStatus As Boolean = False
        Dim wGreski As Greski
        With MojKomint
            .DogovorBroj = txtDogovorBroj.Text
            .Uces_Kol = TxtVoDec(txtUces_Kol.Text)

            wStatus = .Zacuvaj(wGreski)

        End With

        Return wStatus
    End Function

    ''' <summary>
    ''' Clears the fields by showing a fresh, empty record, then drops that record so MojKomint is
    ''' Nothing until the next customer is validated. It also unlocks the code box.
    ''' </summary>
    Private Sub BlanPolinja()
        MojKomint = New BazaKomint
        DodeliOdBazaKom(True)
        MojKomint = Nothing
        bCepnato = False
        txtSifraKup.Enabled = True
    End Sub
    ''' <summary>
    ''' Switches the mask button and the base form's process button together.
    ''' </summary>
    Private Sub OvozmKontroli(ByVal wOvozm As Boolean)
        cmdOpsti.Enabled = wOvozm
        cmdObrabotka.Enabled = wOvozm
    End Sub
#End Region

#Region " Upravuvanje so polinja "
    Private Sub cmdOpsti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpsti.Click
        OvozmKontroli(False)
        Dim wSifKup As String = txtSifraKup.Text.Trim
        If wSifKup <> "" Then
            ' The untrimmed text is passed, and DajUslKomercPerRabatRok reads the text box
            ' directly in any case.
            DajUslKomercPerRabatRok(txtSifraKup.Text)
        End If
        OvozmKontroli(True)
    End Sub

#End Region

#End Region

#Region " Internal Methods "
    Private Sub DodajHandleri()
        AddHandler txtDogovorBroj.KeyPress, AddressOf Pole_KeyPress
        AddHandler txtUces_Kol.KeyPress, AddressOf Pole_KeyPress
    End Sub

    ''' <summary>
    ''' The first letter, digit, punctuation mark or surrogate character locks the code box. Control
    ''' keys such as Backspace do not lock it, and once the flag is set later presses return at
    ''' once.
    ''' </summary>
    Private Sub Pole_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If bCepnato Then Exit Sub
        If Char.IsLetterOrDigit(e.KeyChar) OrElse Char.IsPunctuation(e.KeyChar) OrElse Char.IsSurrogate(e.KeyChar) Then
            bCepnato = True
            txtSifraKup.Enabled = False

        End If

    End Sub

    Private Sub txtUces_Kol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces_Kol.Validated
        Dim wRabatKol As Decimal
        wRabatKol = TxtVoDec(txtUces_Kol.Text)
        ' Rejects negative values except -1. For example, -5 shows "nedoznegkol" and empties the
        ' field, while -1 and 0 are kept.
        If wRabatKol < 0 AndAlso wRabatKol <> -1 Then
            Msg.Por("nedoznegkol")
            txtUces_Kol.Text = ""
        End If

    End Sub
#End Region

End Class
