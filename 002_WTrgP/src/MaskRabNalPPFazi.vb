' A data-entry form for recording a production phase against a work order. The user picks an
' organisational unit and a work order, the order's process fills the phase list, and the chosen
' phase decides which detail fields are enabled. Each control's Validated handler copies its value
' into the shared MojRabNalPPFazi object, DodeliOdObj copies the object's values back into the
' controls, and OdPocetok resets both. Work-order, phase-list and phase-number lookups run stored
' procedures on the shared connection. F11 in the quantity box opens a serial scale with settings
' read at load, and the first value received fills the quantity.
Imports WTrgP.Konstatni
Imports System.Xml
Imports System.Data.SqlClient
Public Class MaskRabNalPPFazi
    Inherits MaskOpst

    ''' <summary>
    ''' When true, MozePreviewNavig turns preview navigation off. It starts false.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private sPoraka As String = ""
    ''' <summary>
    ''' Declared WithEvents so the object's DodeliOdObj event runs MojRabNalPPFazi_DodeliOdObj on
    ''' this form.
    ''' </summary>
    Private WithEvents MojRabNalPPFazi As BazaRabNalPPFazi

#Region " Konstruktor & Load "
    ''' <summary>
    ''' The base form gets the same object, and this class keeps a typed reference to it for the
    ''' field-by-field handlers below.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaRabNalPPFazi, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        MojRabNalPPFazi = LokObj

        'Add any initialization after the InitializeComponent() call
        'Podatvanje na lokalnite objekti
    End Sub
    ''' <summary>
    ''' Builds the layout in two parts: a group with the key fields (unit, order, process, phase,
    ''' phase number), then ungrouped detail fields. Each call places a label and a control with a
    ''' resource key and a width.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontNum As Font = New Font(TekProm.fontTekNum, 10)
        Dim Font1 As Font = New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-lpopis", 500, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("m-oe", 3, lblSifOETros, txtSifOETros, lblImeOrgTros, 30)
        DodPole("m-brnal", 6, lblBrRabNal, txtBrRabNal)

        DodPoleOpis("p-proces", 6, lblProc, lblImeProc, lblImeProcOpis, 30)

        DodPole("p-faza", 20, lblSifFaza, cmbFazi)
        DodPole("m-rbr", 8, lblRbrFaza, lblImeRbrFaza)
        ZavrsiGroup(500)
        NovBezGroup()

        DodPoleMe("datum", 8, lblDatum, txtDatum)
        NadoluTekMe(0.3)

        DodPoleOpisMe("m-sifart", 8, lblArt, txtSifraArt, lblImeArt, 30)

        DodPoleMe("p-kolicina", 6, lblKOlic, txtKolic)
        DodPoleMe("m-alt-kolic", 6, lblAltKolic, txtAltKolic)
        DodPoleMe("m-cena", 6, lblCenaNeto, txtCenaNeto)
        DodPoleMe("p-lot", 10, lblLotBr, txtLotBr)
        DodPoleOpisMe("p-vodec", 3, lblVodecki, txtVodecki, lblVodeckiOpis, 20)
        lblVodeckiOpis.Text = resTek.GetStrRob("p-vod-opis")
        DodPoleMe("m-opis", 30, lblOpisFaza, txtOpisFaza)

        ZavrsiNovBezGroup()
        ' Only the unit, order and phase controls are flagged DelOdKluc. The detail fields below
        ' them are not.
        txtSifOETros.DelOdKluc = True
        txtBrRabNal.DelOdKluc = True
        cmbFazi.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' A record already loaded from the database keeps its order number, so the box is locked and
    ''' an Enter keystroke moves on. Otherwise an empty or zero number opens the order picker.
    ''' </summary>
    Private Sub txtBrRabNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Enter

        If MojRabNalPPFazi.SostObj = SostDataObj.DefiniranOdBaza Then
            txtBrRabNal.ReadOnly = True
            SendKeys.Send(vbCr)
            Return
        End If

        ' Text that is empty or converts to 0 opens the picker. A non-zero number already typed is
        ' left for txtBrRabNal_Validated to handle.
        If txtBrRabNal.Text.Trim = "" OrElse Konv.ObjVoInt(txtBrRabNal.Text) = 0 Then
            PrasajRabotenNalog()
        End If

    End Sub
    ''' <summary>
    ''' Builds the sp_PreglRabNalozi_Kratok command, filtered by the typed unit code, and hands it
    ''' to the selection dialog. The chosen order's number, id and process are read back after the
    ''' dialog closes.
    ''' </summary>
    Private Sub PrasajRabotenNalog()

        Dim MySqlKomanda As New SqlCommand
        Try
            With MySqlKomanda
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglRabNalozi_Kratok"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OeRab", txtSifOETros.Text))
            End With
            Dim OknoBarkod As New frmSelektRabNalGen(MySqlKomanda, "", "")
            OknoBarkod.ShowDialog()
            Dim OdbranOE As String = OknoBarkod.OdbranOE.Trim
            Dim OdbranBroj As String = OknoBarkod.OdbranBroj.Trim
            Dim OdbranRabNalId As String = OknoBarkod.OdbranRabNalId.Trim
            Dim OdbranSifProces As String = OknoBarkod.OdbranSifProces.Trim
            OknoBarkod.Close()

            ' An empty number means nothing was picked, so the order, process and phase list stay
            ' as they were.
            If OdbranBroj = "" Then Return
            txtBrRabNal.Text = OdbranBroj
            ' The object gets the order number, id and process straight from the picker row, so no
            ' database load of the order is needed here.
            MojRabNalPPFazi.BrRabNal = Konv.ObjVoInt(OdbranBroj)
            MojRabNalPPFazi.RabNalID = Konv.ObjVoInt(OdbranRabNalId)
            MojRabNalPPFazi.Sifra_PProces = Konv.ObjVoInt(OdbranSifProces)
            ' lblImeProc shows the process code and lblImeProcOpis shows its name. The name is
            ' only replaced when the process loads.
            lblImeProc.Text = OdbranSifProces

            Dim ProizProces1 As New BazaProizProces
            Dim Gr1 As Greski
            If ProizProces1.Podigni(OdbranSifProces, PodigniOpcii.Postoecki, Gr1) = True Then
                lblImeProcOpis.Text = ProizProces1.Ime_PProces
            End If

            ' The phase list is refilled for the new process before Enter moves focus on to the
            ' phase combo.
            PopolniFazi(Konv.ObjVoStr(MojRabNalPPFazi.Sifra_PProces))
            SendKeys.Send(vbCr)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' On load, focus starts at the unit code, the lot is editable and the date is today. The scale
    ''' settings are read once here for later F11 use.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifOETros

        Me.Width = 650
        Me.Height = Me.Height + 50

        txtLotBr.ReadOnly = False
        txtDatum.Value = Today.Date
        ZemiVagaKonfig()
    End Sub
    ''' <summary>
    ''' Clears the phase combo and adds one entry per row of sp_PodigniFaziZaProc, with code and
    ''' name. A process with no rows leaves the combo empty.
    ''' </summary>
    Private Sub PopolniFazi(ByVal SifProc As String)

        Dim KomandaZaPod As New SqlCommand
        Dim citacFU As SqlClient.SqlDataReader
        cmbFazi.BrisiCelaLista()

        With KomandaZaPod
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniFaziZaProc"
            .Parameters.Add(New SqlParameter("@Sifra_PProces", SifProc))

            citacFU = KomandaZaPod.ExecuteReader
        End With

        While citacFU.Read()
            cmbFazi.Dodaj(Konv.ObjVoStr(citacFU("sifra_pfaza")), Konv.ObjVoStr(citacFU("ime_pfaza")))
        End While

        citacFU.Close()

    End Sub

    ''' <summary>
    ''' No extra condition blocks the action on this form.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        Return True

    End Function

#End Region

#Region "Press Funkcii"
    ''' <summary>
    ''' Resets the object and copies its blank values into the detail fields. The key fields and
    ''' process labels are then cleared here, because DodeliOdObj does not touch them.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojRabNalPPFazi.Odnovo()
        MojRabNalPPFazi_DodeliOdObj()
        If txtSifOETros.Visible = True And txtSifOETros.Enabled = True Then
            Me.ActiveControl = txtSifOETros
        End If
        txtSifOETros.Text = ""
        txtBrRabNal.Text = ""

        lblImeProc.Text = ""
        cmbFazi.BrisiCelaLista()
        lblImeRbrFaza.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the object's detail values into the controls. The last step goes the other way and
    ''' stores the phase number from the label into the object.
    ''' </summary>
    Private Sub MojRabNalPPFazi_DodeliOdObj() Handles MojRabNalPPFazi.DodeliOdObj

        With MojRabNalPPFazi
            txtDatum.Value = .bDatum_Dok
            txtSifraArt.Text = .bSifra_Art
            txtKolic.Text = Konv.ObjVoStr(.bKolic)
            txtAltKolic.Text = Konv.ObjVoStr(.bAlt_Kolic)
            txtCenaNeto.Text = Konv.ObjVoStr(.bCenaNeto)
            txtLotBr.Text = Konv.ObjVoStr(.bLotBr)
            txtVodecki.Text = Konv.ObjVoStr(.bVodecki)
            txtOpisFaza.Text = Konv.ObjVoStr(.bOpisRNPPfaza)
            ' A reload (the unit or order validated again) resets the phase number; the chosen phase's stays.
            .bRbrFaza = Konv.ObjVoInt(lblImeRbrFaza.Text)
        End With

    End Sub
    ''' <summary>
    ''' The navigation buttons are off for this form, and the preview button is on.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "Validated funkcii"

    ''' <summary>
    ''' Read once when the form instance is created, so a parameter change needs a new form.
    ''' </summary>
    Dim OELotNeVlezi As String = TekParam.ZemiStr("RabNOELotNeVlezi")

    ''' <summary>
    ''' True when the given unit code appears in RabNOELotNeVlezi as a whole code, not as part
    ''' of a longer one. An empty code never matches.
    ''' </summary>
    Private Function OEVoLista(ByVal SifOE As String) As Boolean
        Dim Sif As String = SifOE.Trim
        If OELotNeVlezi = String.Empty OrElse Sif = String.Empty Then Return False
        Dim Poz As Integer = OELotNeVlezi.IndexOf(Sif)
        ' Each hit must be bounded by the list's ends or by non-alphanumeric characters. Example:
        ' list "12,130" and code "1". The hit at 0 is followed by '2', and the hit at 3 is
        ' followed by '3', so the result is False. The code "12" matches at 0, which ends at ','.
        While Poz > -1
            Dim Kraj As Integer = Poz + Sif.Length
            If (Poz = 0 OrElse Not Char.IsLetterOrDigit(OELotNeVlezi(Poz - 1))) AndAlso (Kraj = OELotNeVlezi.Length OrElse Not Char.IsLetterOrDigit(OELotNeVlezi(Kraj))) Then Return True
            Poz = OELotNeVlezi.IndexOf(Sif, Poz + 1)
        End While
        Return False
    End Function

    ''' <summary>
    ''' Stores the unit code. The lot becomes read-only for units in RabNOELotNeVlezi and editable
    ''' for all others.
    ''' </summary>
    Private Sub txtSifOETros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOETros.Validated

        MojRabNalPPFazi.Sifra_Oe = Konv.ObjVoInt(txtSifOETros.Text)
        If OEVoLista(txtSifOETros.Text) Then
            txtLotBr.ReadOnly = True
        Else
            txtLotBr.ReadOnly = False
        End If
    End Sub

    ''' <summary>
    ''' Stores the order number, then loads the order for the current unit. This fills the process,
    ''' its name and the phase list, and for listed units it also fills the lot.
    ''' </summary>
    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated

        MojRabNalPPFazi.BrRabNal = Konv.ObjVoInt(txtBrRabNal.Text)

        Dim sifOeRN As String
        Dim BrojRN As String
        Dim BazRN As New BazaRabN
        Dim gr As Greski

        sifOeRN = Konv.ObjVoStr(MojRabNalPPFazi.Sifra_Oe)
        BrojRN = Konv.ObjVoStr(MojRabNalPPFazi.BrRabNal)

        ' A zero order or zero unit stops here, after the order number has already been stored.
        If MojRabNalPPFazi.BrRabNal = 0 OrElse MojRabNalPPFazi.Sifra_Oe = 0 Then Return
        ' Set before Podigni so that the load runs with this option on.
        BazRN.LotOdBrojRabNal = True
        If BazRN.Podigni(sifOeRN, BrojRN, PodigniOpcii.Postoecki, gr) = True Then
            lblImeProc.Text = Konv.ObjVoStr(BazRN.Sifra_PProces)
            Dim ProizProces As New BazaProizProces
            Dim Gr1 As Greski
            If ProizProces.Podigni(lblImeProc.Text, PodigniOpcii.Postoecki, Gr1) = True Then
                lblImeProcOpis.Text = ProizProces.Ime_PProces
            End If
            MojRabNalPPFazi.Sifra_PProces = Konv.ObjVoInt(BazRN.Sifra_PProces)
            PopolniFazi(Konv.ObjVoStr(MojRabNalPPFazi.Sifra_PProces))
            ' For listed units the lot comes from the order, both in the object and in the
            ' read-only box, and DaliResetRabNal is cleared.
            If OELotNeVlezi <> String.Empty Then
                If OEVoLista(txtSifOETros.Text) Then
                    MojRabNalPPFazi.bLotBr = BazRN.Lot
                    txtLotBr.Text = BazRN.Lot
                    MojRabNalPPFazi.DaliResetRabNal = False
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Stores the process code shown in the label and refreshes its name when the process exists.
    ''' </summary>
    Private Sub lblImeProc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblImeProc.Validated
        MojRabNalPPFazi.Sifra_PProces = Konv.ObjVoInt(lblImeProc.Text)
        Dim ProizProces As New BazaProizProces
        Dim Gr1 As Greski
        If ProizProces.Podigni(lblImeProc.Text, PodigniOpcii.Postoecki, Gr1) = True Then
            lblImeProcOpis.Text = ProizProces.Ime_PProces
        End If

    End Sub

    ''' <summary>
    ''' Stores the selected phase. For a non-zero phase it looks up the phase's number within the
    ''' process, then loads the phase's flags to enable or disable the detail fields.
    ''' </summary>
    Private Sub cmbFazi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFazi.Validated

        Dim RbrFaza As String
        Dim gr As Greski

        MojRabNalPPFazi.Sifra_PFaza = Konv.ObjVoInt(cmbFazi.SelektiranaSifra)

        Dim ProizProcesFaza As New BazaProizProcesFazi
        Dim ProizFaza As New BazaProizFazi

        If MojRabNalPPFazi.Sifra_PFaza = 0 Then Return
        Dim Sif_PFaza As String = Konv.ObjVoStr(MojRabNalPPFazi.Sifra_PFaza)
        Dim Sif_PProces As String = Konv.ObjVoStr(MojRabNalPPFazi.Sifra_PProces)

        ' If the process has no row for this phase, the label and the object keep the previous
        ' number.
        If PodigniProizProcesFazi(Sif_PProces, Sif_PFaza, RbrFaza) = True Then
            lblImeRbrFaza.Text = RbrFaza
            MojRabNalPPFazi.bRbrFaza = Konv.ObjVoInt(RbrFaza)
        End If

        If ProizFaza.Podigni(Sif_PFaza, PodigniOpcii.Postoecki, gr) = True Then
            PodesiKoiPolinja(ProizFaza.DaliAltKolic, ProizFaza.DaliCena, ProizFaza.DaliKolic, ProizFaza.DaliLotBr, ProizFaza.DaliSifArt, ProizFaza.DaliSifOE, ProizFaza.DaliVodecki)
        End If
    End Sub
    ''' <summary>
    ''' Runs sp_PodigniFazaZaProizProc and returns RbrFaza from the first row through rbrfaza. With
    ''' no row it returns False and an empty string.
    ''' </summary>
    Private Function PodigniProizProcesFazi(ByVal sif_pproces As String, ByVal sif_pfaza As String, ByRef rbrfaza As String) As Boolean
        Dim myCmd As New SqlCommand
        Dim myReaderR As SqlDataReader
        Dim Rezultat As Boolean

        With myCmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniFazaZaProizProc"
            .Parameters.Add(New SqlParameter("@Sifra_PProces", sif_pproces))
            .Parameters.Add(New SqlParameter("@Sifra_PFAZA", sif_pfaza))
            myReaderR = myCmd.ExecuteReader
        End With

        If myReaderR.Read = True Then
            rbrfaza = Konv.ObjVoStr(myReaderR.Item("RbrFaza"))
            Rezultat = True
        Else
            rbrfaza = String.Empty
            Rezultat = False
        End If

        myReaderR.Close()
        Return Rezultat

    End Function

    ''' <summary>
    ''' A flag of "D" enables a field and its label. Any other value, including empty, disables
    ''' both. DaliSifOE is not used by any branch.
    ''' </summary>
    Private Sub PodesiKoiPolinja(ByVal DaliAltKolic As String, ByVal DaliCena As String, ByVal DaliKolic As String, ByVal DaliLotBr As String, ByVal DaliSifArt As String, ByVal DaliSifOE As String, ByVal DaliVodecki As String)
        If DaliAltKolic = "D" Then
            txtAltKolic.Enabled = True
            lblAltKolic.Enabled = True
        Else
            txtAltKolic.Enabled = False
            lblAltKolic.Enabled = False
        End If
        If DaliCena = "D" Then
            txtCenaNeto.Enabled = True
            lblCenaNeto.Enabled = True
        Else
            txtCenaNeto.Enabled = False
            lblCenaNeto.Enabled = False
        End If
        If DaliKolic = "D" Then
            txtKolic.Enabled = True
            lblKOlic.Enabled = True
        Else
            txtKolic.Enabled = False
            lblKOlic.Enabled = False
        End If
        ' When the lot is enabled, the unit-list rule decides again whether it is read-only,
        ' because enabling alone would not lock it.
        If DaliLotBr = "D" Then
            txtLotBr.Enabled = True
            If OEVoLista(txtSifOETros.Text) Then
                txtLotBr.ReadOnly = True
            Else
                txtLotBr.ReadOnly = False
            End If
            lblLotBr.Enabled = True
        Else
            txtLotBr.Enabled = False
            lblLotBr.Enabled = False
        End If
        If DaliSifArt = "D" Then
            txtSifraArt.Enabled = True
            lblArt.Enabled = True
        Else
            txtSifraArt.Enabled = False
            lblArt.Enabled = False
        End If
        If DaliVodecki = "D" Then
            txtVodecki.Enabled = True
            lblVodecki.Enabled = True
        Else
            txtVodecki.Enabled = False
            lblVodecki.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Each handler below copies one control into the object when focus leaves it. Quantities and
    ''' price go through ObjVoDec, and the text fields through ObjVoStr.
    ''' </summary>
    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojRabNalPPFazi.bDatum_Dok = txtDatum.Value
    End Sub

    ''' <summary>
    ''' Keeps the object's phase number in line with the label.
    ''' </summary>
    Private Sub lblImeRbr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblImeRbrFaza.Validated
        MojRabNalPPFazi.bRbrFaza = Konv.ObjVoInt(lblImeRbrFaza.Text)
    End Sub

    Private Sub txtKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolic.Validated
        MojRabNalPPFazi.bKolic = Konv.ObjVoDec(txtKolic.Text)
    End Sub

    Private Sub txtSifraArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraArt.Validated
        MojRabNalPPFazi.bSifra_Art = Konv.ObjVoStr(txtSifraArt.Text)
    End Sub

    Private Sub txtAltKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltKolic.Validated
        MojRabNalPPFazi.bAlt_Kolic = Konv.ObjVoDec(txtAltKolic.Text)
    End Sub

    Private Sub txtCenaNeto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCenaNeto.Validated
        MojRabNalPPFazi.bCenaNeto = Konv.ObjVoDec(txtCenaNeto.Text)
    End Sub

    Private Sub txtLotBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLotBr.Validated
        MojRabNalPPFazi.bLotBr = Konv.ObjVoStr(txtLotBr.Text)
    End Sub

    Private Sub txtVodecki_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVodecki.Validated
        MojRabNalPPFazi.bVodecki = Konv.ObjVoStr(txtVodecki.Text)
    End Sub
    Private Sub txtOpisRNPPFaza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpisFaza.Validated
        MojRabNalPPFazi.bOpisRNPPfaza = Konv.ObjVoStr(txtOpisFaza.Text)
    End Sub

#End Region
#Region "Pregled"
    ''' <summary>
    ''' Opens the preview listing of phases recorded on work orders, with option "G".
    ''' </summary>
    Protected Overrides Sub CistPregled()
        IzvMatic.PregRabNalPPFazi("G")
    End Sub

#End Region
#Region "MENI LEVO"
    ''' <summary>
    ''' Resource keys of the items in the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-proizfazi", "a-proizproces", "a-proizprocesfazi", "a-rabnal-pp-fazi"}
    End Function

#End Region

#Region "Vaga"
    ''' <summary>
    ''' Created only on the first F11 in the quantity box, then reused.
    ''' </summary>
    Private WithEvents mVaga As VagaZV

    ''' <summary>
    ''' Copies the scale-1 substring start and length into the active values before opening the
    ''' port, so that Prikazi cuts the reading at the right place.
    ''' </summary>
    Private Sub OtvoriVaga1()

        StrPoc = StrPoc1
        StrDolz = StrDolz1

        mVaga.Port = Vaga1Com
        mVaga.BaudRate = Vaga1BaudRate
        mVaga.OtvoriPort()
        BrojacVaga = 0
        Application.DoEvents()
    End Sub
    Dim bImaDaOdisNaLin As Integer = 0
    ''' <summary>
    ''' Default cut of the reading: start at index 5 and take 8 characters. ZemiVagaKonfig may
    ''' replace the scale-1 copies.
    ''' </summary>
    Dim StrPoc As Integer = 5
    Dim StrDolz As Integer = 8
    Dim Vaga1Com As Integer = 1
    Dim StrPoc1 As Integer = 5
    Dim StrDolz1 As Integer = 8

    Private Vaga1BaudRate As Integer = 9600
    Private KolkuStabilno As Integer = 50


    ''' <summary>
    ''' Reads each setting from VagaKonfig.xml. Only a positive value replaces the default, so a
    ''' missing, zero or negative entry keeps, for example, port 1 and 9600 baud.
    ''' </summary>
    Private Sub ZemiVagaKonfig()
        Dim Rez As Integer = 0
        Dim RezStr As String = ""

        Rez = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1ComPort"))
        If Rez > 0 Then
            Vaga1Com = Rez
        End If

        Rez = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "StrPoc1"))
        If Rez > 0 Then
            StrPoc1 = Rez
        End If

        Rez = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "StrDolz1"))
        If Rez > 0 Then
            StrDolz1 = Rez
        End If

        Rez = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "Vaga1BaudRate"))
        If Rez > 0 Then
            Vaga1BaudRate = Rez
        End If

        Rez = Konv.ObjVoInt(Zemi.ZemiDrugXML(modPrv.PatekaVagaKonfig, "VagaKonfig.xml", "KolkuStabilno"))
        If Rez > 0 Then
            KolkuStabilno = Rez
        End If


    End Sub

    Private PrimenString As String = ""
    Private StarStr As String = ""
    ''' <summary>
    ''' The reading is passed through PrimenString. Me.Invoke runs Prikazi on the thread that owns
    ''' the form, which the control updates need.
    ''' </summary>
    Private Sub Vaga_ProcitanaVrednost(ByVal Vrednost As String) Handles mVaga.PrimenaVrednost

        PrimenString = Vrednost

        Me.Invoke(New MethodInvoker(AddressOf Prikazi))

    End Sub
    Private BrojacVaga As Integer = 0
    Private Sub Prikazi()
        ' Cuts StrDolz characters from index StrPoc and shows them with two decimals, so a reading
        ' of 12.3 appears as 12.30. The port is then closed, so each F11 gives one reading.
        Dim RezVrednostDec As Decimal = Konv.ObjVoDec(PrimenString.Substring(StrPoc, StrDolz))
        txtKolic.Text = Konv.ObjVoStr(RezVrednostDec.ToString("#0.00"))
        Application.DoEvents()
        mVaga.ZatvoriPort()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Only F11 acts here. It creates the scale object if needed and opens the port, and the value
    ''' that arrives later replaces the quantity text.
    ''' </summary>
    Private Sub txtKolic_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtKolic.KeyDown

        Select Case e.KeyCode
            Case Keys.F11
                If mVaga Is Nothing Then
                    mVaga = New VagaZV
                End If
                OtvoriVaga1()
        End Select
    End Sub

#End Region


End Class
