''' <summary>
''' Builds a screen that prints orders and related lists for a unit, order type and range of order
''' numbers. NacrtajEkran lays out the fields, DrugoLoad sets captions and defaults, and the
''' validation and key handlers adjust the visible options as the user types. IzvrsiPrikaz can
''' select orders by date into KoiNar and expand them per location into KoiNarSoLok, then passes
''' each order to an IzvMater or IzvKomerc print routine. AvtoNaracka and the two arrays are fields
''' kept between calls, and NaknPoPotv clears AvtoNaracka and the radio options. The order type
''' loaded in txtSifraNarac_Validated decides which print options are shown.
''' </summary>
Public Class PodgNarackaScanPal
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True) 'povikaj go konstruktorot na baznata klasa Okno

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function
    Protected Overrides Function ImeIzvestaj() As String


    End Function
    ''' <summary>
    ''' Key of one order as read from sp_Naracki_ZaDatum: unit, type and number. All three are kept
    ''' as strings and go through ObjVoInt only when passed back to a stored procedure.
    ''' </summary>
    Private Structure Naracka
        Dim Sifra_Oe As String
        Dim Sifra_Nar As String
        Dim Broj_Nar As String
    End Structure
    ''' <summary>
    ''' One order paired with one location row from sp_VratiLokacii. An order with three location
    ''' rows gives three entries, and each one is printed separately with its own Lokacija.
    ''' </summary>
    Private Structure NarackaSoLok
        Dim Sif_Oe As String
        Dim Sif_Nar As String
        Dim Br_Nar As String
        Dim Lokacija As String
    End Structure

    Private WithEvents MojKomintent As New BazaKomint
    ''' <summary>
    ''' Shared by the three TugaSifra fields. NacrtajEkran sets this form as its container before
    ''' any layout.
    ''' </summary>
    Private GreskaProv As New Windows.Forms.ErrorProvider()


    ''' <summary>
    ''' The first tab holds the unit, type and number fields and the print options. MojTabVtor holds
    ''' the customer and date fields.
    ''' </summary>
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private WithEvents MojTabVtor As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

    Private lblSifraNarac As New Label()
    Private lblImeNarac As New Label()
    Private WithEvents txtSifraNarac As New TugaSifra("TipNarac", 6, lblImeNarac, GreskaProv)
    Private lblBrNarac As New Label
    ''' <summary>
    ''' Lower and upper bound of the order number range. Both accept an F12 lookup, and a blank
    ''' upper bound means a single order.
    ''' </summary>
    Private WithEvents txtBrNarac As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrNaracDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblKup As New Label()
    Private lblImeKup As New Label()
    Private WithEvents txtKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)

    Private lblOd As New Label()
    ''' <summary>
    ''' txtKup and txtOd feed only IzvKomerc.PodgNaracPecati, which receives the string form of
    ''' txtOd.Value.
    ''' </summary>
    Private txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblDatNar As New Label
    Private txtDatNar As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblPecPoDatNar As New Label
    Private chPecPoDatNar As New OpstCheckBox

    Private grboxPecPoDatNar As New GroupBox

    Private lblLok As New Label()
    Private WithEvents txtLok As New OpstTextBox()
    Private lblChLok As New Label()
    Private chLok As New OpstCheckBox()

    Private lblKFLok As New Label()
    Private chKFLok As New OpstCheckBox()

    Private grLok As New GroupBox

    Private grNarac As New GroupBox

    Private lblSoVrednosti As New System.Windows.Forms.Label
    Private WithEvents chSoVrednosti As New OpstCheckBox
    Private lblRecSlip As New System.Windows.Forms.Label


    Private WithEvents optRecSlip As New OpstRadioButton
    Private WithEvents optPickList As New OpstRadioButton
    Private WithEvents optPackList As New OpstRadioButton
    Private WithEvents optFormCeni As New OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox

    ''' <summary>
    ''' IzvrsiPrikaz sets this to DaNe.Da when DaliAvtoDel is "D", the type's group code is "2" and
    ''' no radio option is chosen. It stays Da until NaknPoPotv resets it, and while it is Da every
    ''' print goes straight to the text pick list.
    ''' </summary>
    Private AvtoNaracka As DaNe = DaNe.Ne

    ''' <summary>
    ''' These are fields, not locals, so they keep their contents between prints. IzvrsiPrikaz
    ''' refills them from index 0 with ReDim Preserve, which also trims a longer leftover array, and
    ''' uses IndeksNar rather than Is Nothing to tell whether this run found anything.
    ''' </summary>
    Private KoiNar() As Naracka
    Private KoiNarSoLok() As NarackaSoLok

    Private lblPrikSlika As New System.Windows.Forms.Label
    Private chPrikSLika As New OpstCheckBox

    Private lblPrikDeklArt As New System.Windows.Forms.Label
    Private chPrikDeklArt As New OpstCheckBox

    ''' <summary>
    ''' These settings are read once, when the form's fields are initialised, so a later parameter
    ''' change is not seen by an open form. Each one is compared with "D" to switch layout or
    ''' behaviour.
    ''' </summary>
    Private DaliAvtoDel As String = TekParam.ZemiStr("SifAvtoDel")
    Private sPecPoLok As String = TekParam.ZemiStr("PecNaracPoLok")
    Private sNaracSoDeklArt As String = TekParam.ZemiStr("NaracSo_DeklArt")


    Private lblPonuda As New System.Windows.Forms.Label
    Private WithEvents chPonuda As New OpstCheckBox

    Private lblPrikCena As New System.Windows.Forms.Label
    Private WithEvents chPrikCena As New OpstCheckBox

    Private lblPrikKolic As New System.Windows.Forms.Label
    Private WithEvents chPrikKolic As New OpstCheckBox

    Private lblTovList As New System.Windows.Forms.Label
    Private WithEvents chTovList As New OpstCheckBox

    ''' <summary>
    ''' Also read once. When it is "D", chTovList is placed, and the two CheckedChanged handlers
    ''' keep it and chPonuda from both being checked.
    ''' </summary>
    Private NaracTovList As String = TekParam.ZemiStr("narac_tovlist")

    ''' <summary>
    ''' A control is shown only when it is added here. Controls skipped by a parameter test still
    ''' exist as fields, so code elsewhere reads and sets them without extra checks.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' Links the shared ErrorProvider to this form, so the code fields can show their error
        ' marks here.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("p-fakt", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(Me.pnlLev)

        NovTabCelAnchorGore(Me.MojTabCel, 380)
        NovTabEden("prazen", Me.MojTabOsnoven, Me.MojTabCel)

        NovContainer(Me.MojTabOsnoven)

        NovBezGroup()
        DodPoleMe("prazen", 15, Me.lblPonuda, Me.chPonuda)
        If NaracTovList = "D" Then
            DodPoleMe("prazen", 15, Me.lblTovList, Me.chTovList)
        End If


        DodPoleOpisMe("p-OE", 6, Me.lblOrgEd, Me.txtOrgEd, Me.lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 6, Me.lblSifraNarac, Me.txtSifraNarac, Me.lblImeNarac, 10)
        DodPoleMe("m-brdok", 6, Me.lblBrNarac, Me.txtBrNarac)
        DodPoleMeDesnoTxt(1, 6, Me.lblBrNarac, Me.txtBrNaracDo)

        ' When DaliAvtoDel is "D", the value, price and quantity boxes are not placed and the
        ' radio group below is added instead, so the two layouts never appear together.
        If DaliAvtoDel <> "D" Then
            DodPoleMe("prazen", 15, Me.lblSoVrednosti, Me.chSoVrednosti)
            DodPoleMe("prazen", 15, Me.lblPrikCena, Me.chPrikCena)
            DodPoleMe("prazen", 15, Me.lblPrikKolic, Me.chPrikKolic)

        End If


        ZavrsiNovBezGroup()


        ' The pack list and price form options are added here, but DrugoLoad hides them until an
        ' order type with group code "3" is validated.
        If DaliAvtoDel = "D" Then
            NovGroupRadio(Me.grboxOpt, Me.MojTabOsnoven, "prazen")
            DodPoleRadio("p-rec_slip", Me.optRecSlip)
            DodPoleRadio("p-picklist", Me.optPickList)
            DodPoleRadio("p-packlist", Me.optPackList)
            DodPoleRadio("p-formceni", Me.optFormCeni)

            ZavrsiGroupRadio(190)
        End If


        NovTabEden("komint", Me.MojTabVtor, Me.MojTabCel)
        NovContainer(Me.MojTabVtor)



        NovGroup(Me.grNarac, Me.MojTabVtor, "prazen")
        DodPoleOpis("komint", 6, Me.lblKup, Me.txtKup, Me.lblImeKup, 10)
        DodPole("datum", 10, Me.lblOd, Me.txtOd)
        ZavrsiGroup(390)

        NovContainer(Me.pnlDesen)


        ' Location filter on the right panel. Both stored procedures receive txtLok as @Lokacija,
        ' with a blank value sent as DBNull.
        NovGroup(Me.grLok, Me.pnlDesen, "Lokacija")

        DodPole("Lokacija", 10, Me.lblLok, Me.txtLok)

        DodPole("prazen", 15, Me.lblKFLok, Me.chKFLok)

        NadoluTekMe(1 / 2)

        DodPole("prazen", 10, Me.lblChLok, Me.chLok)

        ZavrsiGroup(390)

        ' The date selection group is added only when DaliAvtoDel is not "D". Checking
        ' chPecPoDatNar makes IzvrsiPrikaz take orders found by date instead of the typed number
        ' range.
        If DaliAvtoDel <> "D" Then
            NovGroup(Me.grboxPecPoDatNar, Me.pnlDesen, "p-selektiraj")
            DodPole("prazen", 15, Me.lblPecPoDatNar, Me.chPecPoDatNar)
            DodPole("p-dat_naracka", 8, Me.lblDatNar, Me.txtDatNar)

            ZavrsiGroup(390)
        End If


        NovBezGroup()

        DodPoleMe("prazen", 15, Me.lblPrikSlika, Me.chPrikSLika)
        If sNaracSoDeklArt = "D" Then
            DodPoleMe("prazen", 15, Me.lblPrikDeklArt, Me.chPrikDeklArt)
        End If

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    ''' <summary>
    ''' Loads the typed order type with BazaTipNar and reshapes the options to match it. Obrazec "P"
    ''' shows the offer, price and quantity boxes and hides the picture box, and any other Obrazec
    ''' does the opposite. With DaliVredn "D" and DaliKolic "K", the result is values on, quantity
    ''' on and price off.
    ''' </summary>
    Private Sub txtSifraNarac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraNarac.Validated

        Dim oBazaTipNar As New BazaTipNar
        Dim rePod As Greski
        Dim SifAvtoDelNar As String

        If oBazaTipNar.Podigni(txtSifraNarac.Text, PodigniOpcii.Postoecki, rePod) Then
            SifAvtoDelNar = oBazaTipNar.Sifra_GrNar

            ' "N" clears the value box on every path. Outside form "P" this is the only change
            ' made to it.
            If oBazaTipNar.DaliVredn = "N" Then
                Me.chSoVrednosti.Checked = False
            End If


            If oBazaTipNar.Obrazec = "P" Then

                Me.chPonuda.Visible = True

                Me.lblPrikCena.Visible = True
                Me.chPrikCena.Visible = True

                Me.lblPrikKolic.Visible = True
                Me.chPrikKolic.Visible = True

                If oBazaTipNar.DaliVredn = "D" Then
                    Me.chSoVrednosti.Checked = True
                    Me.chPrikCena.Checked = False
                    Me.chPrikKolic.Checked = False
                Else
                    Me.chSoVrednosti.Checked = False
                End If

                ' Any DaliKolic other than "K" or "C" leaves price and quantity as the DaliVredn
                ' step set them.
                If oBazaTipNar.DaliKolic = "K" Then
                    Me.chPrikKolic.Checked = True
                    Me.chPrikCena.Checked = False
                ElseIf oBazaTipNar.DaliKolic = "C" Then
                    Me.chPrikCena.Checked = True
                    Me.chPrikKolic.Checked = False
                End If

                Me.lblPrikSlika.Visible = False
                Me.chPrikSLika.Visible = False
            Else
                Me.chPonuda.Visible = False
                Me.lblPrikCena.Visible = False
                Me.chPrikCena.Visible = False

                Me.lblPrikKolic.Visible = False
                Me.chPrikKolic.Visible = False

                Me.lblPrikSlika.Visible = True
                Me.chPrikSLika.Visible = True

            End If


        End If
        ' This test runs even when the type lookup failed. SifAvtoDelNar then stays Nothing, which
        ' VB treats as unequal to "3", so the pack list and price form options are unchecked and
        ' hidden. Unchecking before hiding keeps a hidden option from being the branch
        ' IzvrsiPrikaz takes.
        If SifAvtoDelNar = "3" Then
            Me.optPackList.Visible = True
            Me.optFormCeni.Visible = True
        Else

            If SifAvtoDelNar = "2" Then
                Me.optPackList.Checked = False
                Me.optFormCeni.Checked = False

                Me.optPackList.Visible = False
                Me.optFormCeni.Visible = False
            Else
                Me.optPackList.Checked = False
                Me.optFormCeni.Checked = False

                Me.optPackList.Visible = False
                Me.optFormCeni.Visible = False
            End If
        End If

    End Sub
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated


        If txtLok.Text.Trim <> "" Then
            Me.chKFLok.Visible = True
        Else
            Me.chKFLok.Checked = False
            Me.chKFLok.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' F12 opens a lookup of orders for the current unit and type and writes the chosen order's
    ''' number into the lower bound. Nothing happens unless both unit and type are filled in,
    ''' because the lookup procedure is given both.
    ''' </summary>
    Private Sub txtBrNarac_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNarac.KeyDown

        Dim FrmUser As frmMatic
        Dim IzbranBroj As String

        If e.KeyCode = Keys.F12 Then

            If txtOrgEd.Text.Trim <> "" AndAlso txtSifraNarac.Text.Trim <> "" Then

                Dim mCom As New SqlClient.SqlCommand

                With mCom
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PreglNarKratokF12"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text.Trim))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nar", txtSifraNarac.Text.Trim))

                End With

                ' ShowDialog blocks until the lookup closes. Sifra is read afterwards, and an
                ' empty Sifra means nothing was chosen, which leaves the box unchanged.
                FrmUser = New frmMatic("DOKUMENTI", mCom)
                FrmUser.ShowDialog()

                If Not FrmUser.NarednaForma Is Nothing Then
                    oForm.ActiveControl = FrmUser.NarednaForma
                End If

                IzbranBroj = FrmUser.Sifra
                FrmUser.Close()


                If IzbranBroj <> "" Then

                    ' The chosen value is passed as @NarID to sp_PodigniNarackiSkrSoID, whose
                    ' Broj_Nar column is what ends up in the box.
                    Dim VlezniID As Integer = TxtVoInt(IzbranBroj)
                    Dim Narac_Id As String
                    Dim Sifra_Nar As String
                    Dim Sifra_OE As String
                    Dim NarKomercCom As New SqlClient.SqlCommand
                    Dim NarKomercReader As SqlClient.SqlDataReader
                    Try
                        With NarKomercCom
                            .Connection = cn
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_PodigniNarackiSkrSoID"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@NarID", VlezniID))

                            NarKomercReader = .ExecuteReader
                        End With
                        ' Only the first returned row is read. With no row, Narac_Id keeps its
                        ' default and the box is given that value.
                        If NarKomercReader.Read() Then
                            Sifra_OE = ObjVoStr(NarKomercReader("Sifra_OE"))
                            Sifra_Nar = ObjVoStr(NarKomercReader("Sifra_Nar"))
                            Narac_Id = ObjVoStr(NarKomercReader("Broj_Nar"))
                        End If

                        NarKomercReader.Close()
                    Catch ex As Exception
                        ' The reader is also closed on the error path. Any error from that close
                        ' is swallowed, so the original message is still the one shown.
                        Try
                            NarKomercReader.Close()
                        Catch ex2 As Exception
                        End Try
                        MessageBox.Show(ex.Message)
                    End Try

                    txtBrNarac.Text = Narac_Id

                End If
            End If
        End If



    End Sub

    ''' <summary>
    ''' The same lookup as for the lower bound, but the chosen number goes into txtBrNaracDo, the
    ''' upper end of the range.
    ''' </summary>
    Private Sub txtBrNaracDo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNaracDo.KeyDown

        Dim FrmUser As frmMatic
        Dim IzbranBroj As String

        If e.KeyCode = Keys.F12 Then

            If txtOrgEd.Text.Trim <> "" AndAlso txtSifraNarac.Text.Trim <> "" Then

                Dim mCom As New SqlClient.SqlCommand

                With mCom
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PreglNarKratokF12"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text.Trim))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nar", txtSifraNarac.Text.Trim))

                End With

                FrmUser = New frmMatic("DOKUMENTI", mCom)
                FrmUser.ShowDialog()

                If Not FrmUser.NarednaForma Is Nothing Then
                    oForm.ActiveControl = FrmUser.NarednaForma
                End If

                IzbranBroj = FrmUser.Sifra
                FrmUser.Close()


                If IzbranBroj <> "" Then

                    Dim VlezniID As Integer = TxtVoInt(IzbranBroj)
                    Dim Narac_Id As String
                    Dim Sifra_Nar As String
                    Dim Sifra_OE As String
                    Dim NarKomercCom As New SqlClient.SqlCommand
                    Dim NarKomercReader As SqlClient.SqlDataReader
                    Try
                        With NarKomercCom
                            .Connection = cn
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_PodigniNarackiSkrSoID"
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@NarID", VlezniID))

                            NarKomercReader = .ExecuteReader
                        End With
                        If NarKomercReader.Read() Then
                            Sifra_OE = ObjVoStr(NarKomercReader("Sifra_OE"))
                            Sifra_Nar = ObjVoStr(NarKomercReader("Sifra_Nar"))
                            Narac_Id = ObjVoStr(NarKomercReader("Broj_Nar"))
                        End If

                        NarKomercReader.Close()
                    Catch ex As Exception
                        Try
                            NarKomercReader.Close()
                        Catch ex2 As Exception
                        End Try
                        MessageBox.Show(ex.Message)
                    End Try

                    txtBrNaracDo.Text = Narac_Id

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When narac_tovlist is "D", checking chPonuda unchecks chTovList, and the next handler does
    ''' the reverse, so at most one stays checked. The change raises the other handler, which sees
    ''' an unchecked box and stops, so the two handlers do not loop.
    ''' </summary>
    Private Sub chPonuda_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPonuda.CheckedChanged
        Dim d As Boolean = True

        If NaracTovList = "D" AndAlso Me.chPonuda.Checked = d Then
            Me.chTovList.Checked = False
        End If
    End Sub

    Private Sub chTovList_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chTovList.CheckedChanged
        Dim d As Boolean = True

        If NaracTovList = "D" AndAlso Me.chTovList.Checked = d Then
            Me.chPonuda.Checked = False
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo() As String = {"", "a-pregart", "a-pregkomint", "a-kartart", "a-kartkup", "a-analmatdok"}
        Return MeniLevo
    End Function


    ''' <summary>
    ''' Runs when the form loads. The location starts blank when fors_lok_prazna_pecnar is "D" and
    ''' otherwise comes from SpecFixOrg. With PecNaracPoLok "D", chLok starts checked only when that
    ''' location is blank.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtOrgEd
        Me.chLok.Text = resTek.GetStrRob("p-po_lok")
        Me.chPecPoDatNar.Text = resTek.GetStrRob("p-po_datnar")

        If TekParam.ZemiStr("fors_lok_prazna_pecnar") = "D" Then
            Me.txtLok.Text = ""

        Else
            Me.txtLok.Text = SpecFixOrg
        End If

        If sPecPoLok = "D" Then
            If Me.txtLok.Text.Trim <> "" Then
                Me.chLok.Checked = False
            Else
                Me.chLok.Checked = True
            End If
        Else
            Me.chLok.Checked = False
        End If


        ' These options, the price and quantity boxes and the offer box stay hidden until
        ' txtSifraNarac_Validated decides from the order type.
        Me.optPackList.Visible = False
        Me.optFormCeni.Visible = False


        Me.chSoVrednosti.Text = resTek.GetStrRob("p-prik_vredn")
        ' Value printing starts on, and validating an order type with DaliVredn "N" turns it off.
        Me.chSoVrednosti.Checked = True


        Me.chKFLok.Text = resTek.GetStrRob("p-kontra")
        ' Hidden even when a default location was filled in, until txtLok is validated.
        Me.chKFLok.Visible = False
        Me.chPrikSLika.Text = resTek.GetStrRob("p-prik_slika")
        Me.chPrikDeklArt.Text = resTek.GetStrRob("prik-deklart")

        Me.chPonuda.Text = resTek.GetStrRob("ponuda")


        Me.chPrikCena.Text = resTek.GetStrRob("p-prik_cena")

        Me.chPrikKolic.Text = resTek.GetStrRob("p-prik_kolic")

        Me.chPrikCena.Visible = False
        Me.chPrikKolic.Visible = False

        Me.chPonuda.Visible = False

        Me.chTovList.Text = resTek.GetStrRob("tovarenlist")


    End Sub




    ''' <summary>
    ''' In the shown code only IzvrsiPrikaz sets AvtoNaracka to Da, so clearing it here is what
    ''' returns later prints to the normal branches. The radio options are cleared as well, so no
    ''' list type is carried over.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOrgEd
        Me.optRecSlip.Checked = False
        Me.optPackList.Checked = False
        Me.optPickList.Checked = False
        Me.optFormCeni.Checked = False
        AvtoNaracka = DaNe.Ne
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.5)
    End Function

    ''' <summary>
    ''' Works in stages. It turns the checkboxes into flags, checks or gathers the orders, counts
    ''' the number range, decides on the text pick list, optionally expands orders by location, and
    ''' then calls one print routine. Each early Exit Sub leaves without printing.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()


        Dim BrojGreski As Greski
        Dim SifAvtoDelNar As String
        ' sKF_Lokacija goes to the stored procedures as a "D" or "N" string, while the other flags
        ' are DaNe values for the IzvMater calls.
        Dim sKF_Lokacija As String = "N"
        Dim ii As Integer = 0
        Dim i As Integer = 0
        Dim BrojNaracki As Integer = 0
        Dim IndeksNar As Integer

        Dim d As Boolean = True
        Dim DaliProdolzi As Boolean = True

        ' SoLokFlag stays False until the range is counted, so in the field check below Not
        ' SoLokFlag is True and the message always appears.
        Dim SoLokFlag As Boolean = False

        Dim DaliPrikSlika As DaNe
        Dim DaliDelArtGr As DaNe


        '--Naracka--------
        Dim DaliPecSoVredn As DaNe
        Dim DaliPrikCena As DaNe, DaliPrikKol As DaNe

        sKF_Lokacija = "N"
        DaliPrikSlika = DaNe.Ne

        DaliDelArtGr = DaNe.Ne

        DaliPecSoVredn = DaNe.Da
        DaliPrikCena = DaNe.Da
        DaliPrikKol = DaNe.Da


        If Me.chKFLok.Checked = d Then
            sKF_Lokacija = "D"
        End If


        If Me.chPrikSLika.Checked = d Then
            DaliPrikSlika = DaNe.Da
        End If
        If Me.chPrikDeklArt.Checked = d Then
            DaliDelArtGr = DaNe.Da
        End If

        '--pocetok: test selekcija na naracki da ne vrakja 0 redovi
        If Not Me.chPecPoDatNar.Checked Then
            ' Without date selection the unit, type and lower number are required, and the upper
            ' number may stay blank. Or evaluates all three tests, which has no side effects here.
            If Me.txtOrgEd.Text.Trim = "" Or Me.txtSifraNarac.Text.Trim = "" Or Me.txtBrNarac.Text.Trim = "" Then
                If Not SoLokFlag Then
                    Msg.Por("MoraOrgSifBrDok")
                End If
                Exit Sub
            End If

        Else

            ' With date selection the orders come from sp_Naracki_ZaDatum for txtDatNar. Each
            ' blank filter is sent as DBNull, and the unit, type and both bounds go through
            ' ObjVoInt.
            Dim mComNar As New SqlClient.SqlCommand
            Dim NarKomercReader As SqlClient.SqlDataReader

            '--Select so kriterium po datum=dat_naracka--------------------

            With mComNar
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Naracki_ZaDatum"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar", txtDatNar.Value))

                If txtOrgEd.Text = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", ObjVoInt(Me.txtOrgEd.Text)))
                End If
                If txtSifraNarac.Text = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", ObjVoInt(Me.txtSifraNarac.Text)))

                End If

                If txtBrNarac.Text = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", ObjVoInt(txtBrNarac.Text)))
                End If
                If txtBrNaracDo.Text = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", ObjVoInt(txtBrNaracDo.Text)))
                End If

                If txtLok.Text = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Me.txtLok.Text))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", sKF_Lokacija))

                NarKomercReader = mComNar.ExecuteReader

            End With

            ' IndeksNar starts at -1, so the first row kept lands at index 0. Each row kept grows
            ' KoiNar by one element.
            IndeksNar = -1
            Do While NarKomercReader.Read

                ' An element is added only when all three key columns are filled in.
                If ObjVoStr(NarKomercReader("Sifra_Oe")).Trim <> "" AndAlso ObjVoStr(NarKomercReader("Sifra_Nar")).Trim <> "" AndAlso ObjVoStr(NarKomercReader("Broj_Nar")).Trim <> "" Then
                    IndeksNar = IndeksNar + 1
                    ReDim Preserve KoiNar(IndeksNar)
                    KoiNar(IndeksNar).Sifra_Oe = ObjVoStr(NarKomercReader("Sifra_Oe"))
                    KoiNar(IndeksNar).Sifra_Nar = ObjVoStr(NarKomercReader("Sifra_Nar"))
                    KoiNar(IndeksNar).Broj_Nar = ObjVoStr(NarKomercReader("Broj_Nar"))

                End If

            Loop

            NarKomercReader.Close()
            ' KoiNar can still hold orders from an earlier print, so the IndeksNar test below is
            ' what detects an empty result for this run.
            If KoiNar Is Nothing Then
                Exit Sub
            End If

            If IndeksNar = -1 Then
                Exit Sub
            End If


        End If
        '--kraj: test selekcija na naracki da ne vrakja 0 redovi


        If Me.chSoVrednosti.Checked = False Then
            DaliPecSoVredn = DaNe.Ne

        End If

        If Me.chPrikCena.Checked = False Then
            DaliPrikCena = DaNe.Ne
        End If
        If Me.chPrikKolic.Checked = False Then
            DaliPrikKol = DaNe.Ne
        End If


        ' Range size from the two numbers: 100 to 104 gives 104 - 100 + 1 = 5, and a blank upper
        ' bound gives 1. An upper bound below the lower one gives zero or less, and the numbered
        ' loops below then do not run. In date mode the count still comes from the boxes, not from
        ' KoiNar.
        If Me.txtBrNaracDo.Text.Trim = "" Then
            BrojNaracki = 1
        Else
            BrojNaracki = TxtVoInt(Me.txtBrNaracDo.Text.Trim) - TxtVoInt(Me.txtBrNarac.Text.Trim) + 1
        End If

        ' Any range of more than one order sets SoLokFlag, and every IzvMater order, offer, list
        ' and slip call receives it.
        If BrojNaracki > 1 Then
            SoLokFlag = True
        End If

        ' From 50 orders on, the user is asked through Msg.Norrelor. DaliProdolzi is checked only
        ' before the receiving slip and order loops, not before the pick list branches.
        If BrojNaracki >= 50 Then
            DaliProdolzi = Msg.Norrelor("p-brdok", DaNe.Ne)

        End If

        Dim oTipNar As New BazaTipNar

        ' The order type is loaded again here because its group code decides the text pick list.
        ' If the type is not found, SifAvtoDelNar stays Nothing and AvtoNaracka is not set.
        If oTipNar.Podigni(txtSifraNarac.Text, PodigniOpcii.Postoecki, BrojGreski) Then
            SifAvtoDelNar = oTipNar.Sifra_GrNar
        End If

        ' Example: DaliAvtoDel "D", group code "2" and no radio option selected set AvtoNaracka to
        ' Da. The run then skips every form print and produces only the text pick list.
        If DaliAvtoDel = "D" AndAlso SifAvtoDelNar = "2" AndAlso Me.optPickList.Checked = False AndAlso Me.optRecSlip.Checked = False AndAlso Me.optPackList.Checked = False AndAlso Me.optFormCeni.Checked = False Then

            AvtoNaracka = DaNe.Da
        End If

        ' With chLok checked, each order becomes one entry per location row, and the order prints
        ' below are made per entry.
        If Me.chLok.Checked = d Then


            Dim mComNarSoLok As New SqlClient.SqlCommand
            Dim NarKomercReader As SqlClient.SqlDataReader
            Dim lok As String
            Dim strDoBroj As String


            If Me.chPecPoDatNar.Checked = False Then

                ' sp_VratiLokacii is called once for each number in the range: for 100 to 102 it
                ' is called with "100", "101" and "102". An order with two location rows adds two
                ' entries.
                IndeksNar = -1
                For i = 0 To BrojNaracki - 1
                    strDoBroj = Convert.ToString(TxtVoInt(Me.txtBrNarac.Text.Trim) + i)

                    With mComNarSoLok
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_VratiLokacii"
                        .Parameters.Clear()
                        ' The unit and type are converted with ObjVoInt, as on the date path.
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(Me.txtOrgEd.Text.Trim)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", ObjVoInt(Me.txtSifraNarac.Text.Trim)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", strDoBroj))
                        If txtLok.Text = "" Then
                            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
                        Else
                            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", txtLok.Text))
                        End If
                        .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", sKF_Lokacija))

                        NarKomercReader = mComNarSoLok.ExecuteReader

                    End With

                    Do While NarKomercReader.Read
                        IndeksNar = IndeksNar + 1


                        ReDim Preserve KoiNarSoLok(IndeksNar)

                        KoiNarSoLok(IndeksNar).Sif_Oe = txtOrgEd.Text
                        KoiNarSoLok(IndeksNar).Sif_Nar = txtSifraNarac.Text
                        KoiNarSoLok(IndeksNar).Br_Nar = strDoBroj

                        ' A blank location row is stored as "X" rather than left empty.
                        If ObjVoStr(NarKomercReader("Lokacija")).Trim <> "" Then
                            KoiNarSoLok(IndeksNar).Lokacija = ObjVoStr(NarKomercReader("Lokacija"))
                        Else
                            KoiNarSoLok(IndeksNar).Lokacija = "X"
                        End If

                    Loop

                    NarKomercReader.Close()
                Next


            Else

                ' In date mode the orders gathered in KoiNar are expanded instead. UBound can be
                ' used here because the date path has already left when this run found no orders.
                IndeksNar = -1
                For i = 0 To UBound(KoiNar)

                    With mComNarSoLok
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_VratiLokacii"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(KoiNar(i).Sifra_Oe)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", ObjVoInt(KoiNar(i).Sifra_Nar)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", ObjVoInt(KoiNar(i).Broj_Nar)))
                        If txtLok.Text = "" Then
                            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
                        Else
                            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", txtLok.Text))
                        End If
                        .Parameters.Add(New SqlClient.SqlParameter("@KF_Lokacija", sKF_Lokacija))

                        NarKomercReader = mComNarSoLok.ExecuteReader

                    End With

                    Do While NarKomercReader.Read

                        lok = ObjVoStr(NarKomercReader("Lokacija")).Trim

                        IndeksNar = IndeksNar + 1


                        ReDim Preserve KoiNarSoLok(IndeksNar)

                        KoiNarSoLok(IndeksNar).Sif_Oe = KoiNar(i).Sifra_Oe
                        KoiNarSoLok(IndeksNar).Sif_Nar = KoiNar(i).Sifra_Nar
                        KoiNarSoLok(IndeksNar).Br_Nar = KoiNar(i).Broj_Nar

                        If ObjVoStr(NarKomercReader("Lokacija")).Trim <> "" Then
                            KoiNarSoLok(IndeksNar).Lokacija = ObjVoStr(NarKomercReader("Lokacija"))
                        Else
                            KoiNarSoLok(IndeksNar).Lokacija = "X"
                        End If


                    Loop

                    NarKomercReader.Close()

                Next
            End If


            ' Like KoiNar, this array can hold entries from an earlier print. IndeksNar = -1 means
            ' this run found no location rows, so nothing is printed.
            If KoiNarSoLok Is Nothing Then
                Exit Sub
            End If

            If IndeksNar = -1 Then
                Exit Sub
            End If
        End If

        ' With AvtoNaracka Ne, the checked radio option picks the print: the receiving slip loops
        ' over the range, and the pick lists use only the lower number with letter "X", "P" or
        ' "C". With no option checked, Focus tries to move input focus to the main tab and returns
        ' whether it succeeded, and only a failed call reaches the customer-and-date print.
        If AvtoNaracka = DaNe.Ne Then


            If Me.optRecSlip.Checked = d Then
                If DaliProdolzi = False Then
                    Exit Sub
                End If
                ' Prints one receiving slip per number in the range and stops early when
                ' SakaPrekin reports an interruption.
                For i = 0 To BrojNaracki - 1
                    Dim sVRKP As String = Convert.ToString(TxtVoInt(Me.txtBrNarac.Text.Trim) + i)


                    IzvMater.ReceivingSlip(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, sVRKP, SoLokFlag)
                    If SakaPrekin() Then
                        Exit For
                    End If
                Next

            ElseIf Me.optPickList.Checked = d Then
                '"""""Pick lista ""X"""
                IzvMater.PickingList(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, Me.txtBrNarac.Text.Trim, "X", DaNe.Ne, Nothing)
            ElseIf Me.optPackList.Checked = d Then
                '"""""Pick lista ""P"""
                IzvMater.PickingList(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, Me.txtBrNarac.Text.Trim, "P", DaNe.Ne, Nothing)
            ElseIf Me.optFormCeni.Checked = d Then
                '"""""Pick lista ""C"""
                IzvMater.PickingList(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, Me.txtBrNarac.Text.Trim, "C", DaNe.Ne, Nothing)

            ElseIf Me.MojTabOsnoven.Focus = d Then
                '*************************"""""NARACKI"""""******************************
                If DaliProdolzi = False Then
                    Exit Sub
                End If

                ' Without chLok, orders print straight from the number range or from KoiNar.
                If Not chLok.Checked OrElse KoiNarSoLok Is Nothing Then

                    If Not Me.chPecPoDatNar.Checked Then


                        For i = 0 To BrojNaracki - 1
                            Dim sVRKP As String = Convert.ToString(TxtVoInt(Me.txtBrNarac.Text.Trim) + i)

                            ' chPonuda takes precedence over chTovList, and an order print is made
                            ' when neither is checked.
                            If (Me.chPonuda.Checked = d) Then

                                IzvMater.Ponuda(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, sVRKP, SoLokFlag, txtLok.Text.Trim, DaliPrikCena, DaliPrikSlika, DaliDelArtGr, DaliPrikKol, DaliPecSoVredn)


                            ElseIf (chTovList.Checked = d) Then
                                IzvMater.TovarenListPoNarac(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, sVRKP, Me.txtLok.Text.Trim, SoLokFlag)
                            Else

                                IzvMater.Naracka(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, sVRKP, SoLokFlag, txtLok.Text.Trim, DaliPecSoVredn, DaliPrikSlika, DaliDelArtGr, TipObrazec.Nisto)

                            End If
                            If SakaPrekin() Then
                                Exit Sub
                            End If
                        Next
                    Else
                        ' Date mode prints each order in KoiNar with its own unit and type and the
                        ' untrimmed txtLok text.
                        For i = 0 To UBound(KoiNar)
                            IzvMater.Naracka(Me.KadeIzv, KoiNar(i).Sifra_Oe, KoiNar(i).Sifra_Nar, KoiNar(i).Broj_Nar, SoLokFlag, txtLok.Text, DaliPecSoVredn, DaliPrikSlika, DaliDelArtGr, TipObrazec.Nisto)
                            If SakaPrekin() Then
                                Exit Sub
                            End If
                        Next

                    End If
                Else

                    If Not Me.chPecPoDatNar.Checked Then
                        ' In range mode, the per-location entries use the form's unit and type and
                        ' each entry's Lokacija, including the "X" placeholder.
                        For ii = 0 To UBound(KoiNarSoLok)
                            IzvMater.Naracka(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, KoiNarSoLok(ii).Br_Nar, SoLokFlag, KoiNarSoLok(ii).Lokacija, DaliPecSoVredn, DaliPrikSlika, DaliDelArtGr, TipObrazec.Nisto)
                            If SakaPrekin() Then
                                Exit Sub
                            End If
                        Next
                    Else
                        ' Date mode takes unit, type and number from each entry.
                        For i = 0 To UBound(KoiNarSoLok)
                            IzvMater.Naracka(Me.KadeIzv, KoiNarSoLok(i).Sif_Oe, KoiNarSoLok(i).Sif_Nar, KoiNarSoLok(i).Br_Nar, SoLokFlag, KoiNarSoLok(i).Lokacija, DaliPecSoVredn, DaliPrikSlika, DaliDelArtGr, TipObrazec.Nisto)
                            If SakaPrekin() Then
                                Exit Sub
                            End If
                        Next
                    End If

                End If
                ' Interruption is checked after each order and again after the whole batch.
                If SakaPrekin() Then
                    Exit Sub
                End If
            Else

                '"""""Od datum"""

                IzvKomerc.PodgNaracPecati(Me.KadeIzv, Me.txtKup.Text.Trim, Me.txtOd.Value.ToString, 1)

            End If
        Else

            ' With AvtoNaracka Da, the pick list uses letter "X", DaNe.Da and a SrvTxt.NarSkraten
            ' delegate, for the lower order number only.
            Dim StaviZaTxt As New SrvTxt.SpecStaviVoTxt(AddressOf SrvTxt.NarSkraten)

            IzvMater.PickingList(Me.KadeIzv, Me.txtOrgEd.Text, Me.txtSifraNarac.Text, Me.txtBrNarac.Text.Trim, "X", DaNe.Da, StaviZaTxt)

        End If
    End Sub

End Class
