' Shows the stock of one article split by organisational unit, size and colour, and can limit it
' to the units of an org-unit group. Validating either input field runs PrikSostUslovno. That
' method skips a repeat query for the same group and article pair, and otherwise calls PrikSost.
' PrikSost reads the group's unit codes, runs a stored procedure, filters its rows by those codes
' and fills the editable list with the kept rows plus a total row. The flag bGridAktiven, set by
' Enter handlers, decides whether the base form may navigate the preview.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType

Public Class PodgSostArtPelveLin
    Inherits PodgOpst
    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' True while focus was last in one of the list's edit boxes; MozePreviewNavig reads it to
    ''' refuse preview navigation then.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    Dim lblGrOrgEd As New Label
    Dim lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing)

    Dim lblSifArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)

    Dim txtStOe As New OpstTextBox
    Dim txtStImeOE As New OpstTextBox
    Dim txtStKolic As New NumTextBox
    Dim txtStVel As New NumTextBox
    Dim txtStImeVel As New OpstTextBox
    Dim txtStBoja As New NumTextBox
    Dim txtStImeBoja As New OpstTextBox

    ''' <summary>
    ''' Group and article codes of the last query shown; PrikSostUslovno compares against them, so
    ''' validating the second field with unchanged values does not query again.
    ''' </summary>
    Dim pBeseGrOrgEd As String = ""
    Dim pBeseSifArt As String = ""


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 15)


        DodPoleOpisMe("p-art", 8, lblSifArt, txtSifArt, lblImeArt, 20)

        Dim fontLst1 As New Font(TekProm.fontTekNum, 10)
        Dim fontLst2 As New Font(TekProm.fontTek, 10)
        ' Placed 50 pixels below the article field; its seven columns are defined in the same
        ' order as the seven strings PrikSost builds for each row.
        lstStavki = New NasLstEd("sost", 10, txtSifArt.Top + 50, 250, 330, Nothing, False, fontLst1, fontLst2)

        With lstStavki
            .PocniCrtanje()
            .DodajKolona("orged", "OE", txtStOe, 50, False)
            .DodajKolona("imeoe", resTek.GetStrRob("m-ImeOE"), txtStImeOE, 190, True)
            .DodajKolona("vel", resTek.GetStrRob("m-velicina"), txtStVel, 55, True)
            .DodajKolona("imevel", resTek.GetStrRob("prazen"), txtStImeVel, 150, True)
            .DodajKolona("vel", resTek.GetStrRob("boja"), txtStBoja, 50, True)
            .DodajKolona("imevel", resTek.GetStrRob("prazen"), txtStImeBoja, 150, True)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtStKolic, 80, False)
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With


        Controls.AddRange(New Control() {lstStavki, txtStOe, txtStKolic, txtStImeOE, _
                txtStVel, txtStImeVel, txtStBoja, txtStImeBoja})


        NovContainer(pnlDesen)
        DefContainer()

        lstStavki.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top


        DodajHandleri()

    End Sub

    ''' <summary>
    ''' Header fields and command buttons clear bGridAktiven on Enter, and the list's edit boxes set
    ''' it, so the flag follows where focus last landed.
    ''' </summary>
    Private Sub DodajHandleri()
        ' Quick Fix za Enter handleri na tekovnata verzija
        '----------------------------------------------
        AddHandler txtGrOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter
        AddHandler cmdPrikazi.Enter, AddressOf Pole_Enter
        AddHandler cmdKraj.Enter, AddressOf Pole_Enter
        AddHandler cmdDodatni.Enter, AddressOf Pole_Enter

        AddHandler txtStOe.Enter, AddressOf Pole_Enter1
        AddHandler txtStKolic.Enter, AddressOf Pole_Enter1


        AddHandler txtStImeOE.Enter, AddressOf Pole_Enter1
        AddHandler txtStVel.Enter, AddressOf Pole_Enter1
        AddHandler txtStImeVel.Enter, AddressOf Pole_Enter1
        AddHandler txtStBoja.Enter, AddressOf Pole_Enter1
        AddHandler txtStImeBoja.Enter, AddressOf Pole_Enter1
        '----------------------------------------------
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width + 400

        ' Takes these list edit boxes out of the tab order; txtStImeOE is not among them and keeps
        ' its setting.
        txtStOe.TabStop = False
        txtStKolic.TabStop = False
        txtStVel.TabStop = False
        txtStImeVel.TabStop = False
        txtStBoja.TabStop = False
        txtStImeBoja.TabStop = False

        Me.ActiveControl = txtGrOrgEd
        ' Prefills the group from TekParam.DefGrOrg after focus has been put on that field.
        txtGrOrgEd.Text = TekParam.DefGrOrg

        grpKadePrikazi.Visible = False
        txtSifArt.VoForma = Me
    End Sub

    ''' <summary>
    ''' Preview navigation is refused while the user is in the list's edit boxes.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifArt
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        PrikSostUslovno(False)
    End Sub

    Protected Overrides Sub IzvrsiDirPec()
        DirektnoPecati()
    End Sub

    Private Sub PrikSostUslovno(ByVal DaliJaviPoraka As Boolean)
        ' A blank article clears the list and forgets the last article, so re-entering the same
        ' code later queries again; pBeseGrOrgEd is not reset here.
        If txtSifArt.Text.Trim = "" Then
            pBeseSifArt = ""
            BlanPolinja()
            Exit Sub
        End If

        ' Example: group 01 and article 123 were just shown, and leaving both fields unchanged
        ' exits here on each call. IzvrsiPrikaz goes through the same check, so the show command
        ' does nothing when neither value changed.
        If txtGrOrgEd.Text.Trim = pBeseGrOrgEd And txtSifArt.Text.Trim = pBeseSifArt Then
            Exit Sub
        End If

        pBeseGrOrgEd = txtGrOrgEd.Text.Trim
        pBeseSifArt = txtSifArt.Text.Trim

        ' DoEvents lets the wait message paint before the query blocks the UI thread.
        If DaliJaviPoraka = True Then
            PorakaCekaj.Javi()
            Application.DoEvents()
        End If

        PrikSost()

        If DaliJaviPoraka = True Then
            PorakaCekaj.Brisi()
        End If
    End Sub

    Private Sub PrikSost()
        Dim NemaPol As Boolean
        Dim Upit As New SqlCommand
        Dim RezVratiBrWr() As String
        Dim PonPonV As Decimal = 0
        Dim CenaB As Decimal
        Dim Duzina As Decimal
        Dim KolG As Decimal
        Dim PonSifOE() As String = Nothing
        Dim BrojOE, iOrg As Integer
        Dim GrOrg As BazaGrOrg
        Dim SifOe As String
        Dim TotZal As Decimal = 0
        Dim PonVel As Integer
        Dim PonBoja As Integer
        Dim rdr As SqlDataReader
        Dim ImeVel As String
        Dim ImeBoja As String
        Dim CenaStr As String
        Dim VredStr As String

        Dim Greska As Greski

        ' If the group is blank or Podigni fails, PonSifOE stays Nothing and every returned row is
        ' shown unfiltered.
        If txtGrOrgEd.Text <> "" Then
            GrOrg = New BazaGrOrg()
            With GrOrg
                If Not .Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, Greska) Then
                Else
                    PonSifOE = .OrgEdinici
                End If
            End With
        End If


        If Not PonSifOE Is Nothing Then
            ' UBound gives the last index, e.g. 2 for three unit codes, which serves as the
            ' inclusive loop bound below.
            BrojOE = UBound(PonSifOE)
        End If

        With Upit
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Zaliha_Datum_BoiGolemini"

            .Parameters.Clear()

            ' The same article code is passed as both ends of the range, so only that article is
            ' read; @Datum gets a database null.
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", txtSifArt.Text))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", txtSifArt.Text))
            .Parameters.Add(New SqlParameter("@Datum", System.DBNull.Value))
            rdr = .ExecuteReader()
        End With

        lstStavki.PocniCrtanje()

        lstStavki.BrisiLista()
        With rdr
            Do While .Read()
                ' NemaPol True means the row is kept: either there is no unit list, or the row's
                ' Sifra_oe equals one of its codes exactly.
                NemaPol = False
                If PonSifOE Is Nothing Then
                    NemaPol = True
                Else
                    SifOe = Convert.ToString(.Item("Sifra_oe"))
                    For iOrg = 0 To BrojOE
                        If PonSifOE(iOrg) = SifOe Then
                            NemaPol = True
                            Exit For
                        End If
                    Next
                End If

                If NemaPol Then
                    PonPonV = Konv.ObjVoDec(.Item("zaliha"))
                    ' Only kept rows count toward the total; e.g. kept stocks of 5 and 3 give 8 on
                    ' the Vk row.
                    TotZal = TotZal + PonPonV

                    PonVel = Konv.ObjVoInt(.Item("Sifra_Velic"))
                    PonBoja = Konv.ObjVoInt(.Item("Sifra_Boja"))
                    ImeVel = Konv.ObjVoStr(.Item("ImeVelic"))
                    ImeBoja = Konv.ObjVoStr(.Item("imeBoja"))

                    If TekParam.KrijNabc = "D" Then
                        CenaStr = ""
                        VredStr = ""
                    Else
                        CenaStr = Convert.ToString(CenaB)
                        VredStr = Convert.ToString((Duzina - KolG) * CenaB)
                    End If
                    ' The order matches the seven columns: unit code, unit name, size code, size
                    ' name, colour code, colour name and stock; sizes and colours are formatted
                    ' with "#0", so a code of 0 shows as 0.
                    RezVratiBrWr = New String() {Convert.ToString(.Item("Sifra_oe")), Konv.ObjVoStr(.Item("ImeOrg")), _
                        Strings.Format(PonVel, "#0"), ImeVel, Strings.Format(PonBoja, "#0"), ImeBoja, Konv.ObjVoStr(PonPonV)}

                    lstStavki.DodajRedica(RezVratiBrWr)
                End If
            Loop
            .Close()
        End With

        ' Total row labelled Vk with only the last column filled; an empty row follows it.
        RezVratiBrWr = New String() {"Vk", "", "", "", "", "", Convert.ToString(TotZal)}
        lstStavki.DodajRedica(RezVratiBrWr)

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

        ' Focus returns to the article field with its text selected, since the list was finished
        ' without taking focus.
        txtSifArt.SelectAll()
        Me.ActiveControl = txtSifArt

    End Sub


    ''' <summary>
    ''' Clears the list through BrisiListaImaPrazenRed; called only when the article field is blank.
    ''' </summary>
    Private Sub BlanPolinja()
        lstStavki.BrisiListaImaPrazenRed()
    End Sub


    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        ' Fires after the article field validates; the wait message is shown only on this path and
        ' the group path, not for IzvrsiPrikaz.
        PrikSostUslovno(True)
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        PrikSostUslovno(True)
    End Sub

    Private Sub PodgSostArt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

    End Sub


    Private Sub DirektnoPecati()
        ' Prints the header group with the article code as both ends of the range, the same
        ' selection the on-screen query uses, with KojaZaliha.Site.
        IzvMater.ZalArtPelveLin("E", "", txtGrOrgEd.Text, "", txtSifArt.Text, txtSifArt.Text, "", KojaZaliha.Site, "", "")
    End Sub


End Class
