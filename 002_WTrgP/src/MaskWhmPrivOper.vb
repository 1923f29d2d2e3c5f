' Edits the privilege rows a BazaWHMPrivOper object holds for one operator code and one OrgEd
' code. A header group takes the two codes, and a NasLstEd grid holds one row per privilege with
' the columns ime, moze, opc1 and opc2. Data reaches the screen through MojWHMPriv_DodeliOdObj,
' which runs on the object's DodeliOdObj event and from OdPocetok after Odnovo. It goes back
' through the Validated handlers for the codes and through ProveriStavki for the rows. The focus
' handlers keep bGridAktiven in step with where the cursor is, and MozePreviewNavig reads it.
Imports WTrgP.modPrv
Imports WTrgP.BazaWHMPrivOper

Public Class MaskWHMPrivOper

    ''' <summary>
    ''' Declared WithEvents so that MojWHMPriv_DodeliOdObj runs whenever the object raises
    ''' DodeliOdObj; it is set in the constructor, after InitializeComponent.
    ''' </summary>
    Private WithEvents MojWHMPriv As BazaWHMPrivOper
    Private WithEvents lstPrivil As NasLstEd
    ''' <summary>
    ''' True while one of the grid's cell editors has focus and False while a header code field has
    ''' it, as set by Pole_Enter1 and Pole_Enter.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifOrg, lblImeOrg As New Label
    Private WithEvents txtSifOrg As New TugaSifra("OrgEd", 6, lblImeOrg, True, GreskaProv)
    Private lblSifOper, lblImeOper As New Label
    Private WithEvents txtSifOper As New TugaSifra("Operatori", 4, lblImeOper, GreskaProv)
    Private grboxOsn As New GroupBox
    ''' <summary>
    ''' These four editors are handed to the grid as column editors in NacrtajEkran and are also
    ''' added to the form's Controls there.
    ''' </summary>
    Private txtImePrivil As New OpstTextBox
    Private txtMoze As New StrTextBox(1, "DN", False)
    Private txtOpc1 As New OpstTextBox
    Private txtOpc2 As New OpstTextBox

    Public Sub New(ByVal LokObj As BazaWHMPrivOper, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojWHMPriv = LokObj
    End Sub

    ''' <summary>
    ''' Builds the header group, with the operator code above the OrgEd code, and then the grid
    ''' below it with one blank row, the row-change callback, the focus handlers and row deletion
    ''' turned on, before Pocni starts it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim iSir As Integer = 10

        Dim fontGridNum As New Font(TekProm.fontTekNum, iSir)
        Dim fontGridTr As New Font(TekProm.fontTek, iSir)
        GreskaProv.ContainerControl = Me

        '//////////planiraf forma
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-operator", 4, lblSifOper, txtSifOper, lblImeOper, 30)
        DodPoleOpis("p-OE", 4, lblSifOrg, txtSifOrg, lblImeOrg, 30)
        ZavrsiGroup(624)

        '//////////////noa lista
        NovBezGroup()
        lstPrivil = New NasLstEd("GSostav", 30, 120, 530, 370, Nothing, True, fontGridNum, fontGridTr)

        With lstPrivil
            .PocniCrtanje()
            .DodajKolona("ime", resTek.GetStrRob("m-imeprivil"), txtImePrivil, 200, True)
            .DodajKolona("moze", resTek.GetStrRob("priv-gener-moze"), txtMoze, 50, False)
            .DodajKolona("opc1", resTek.GetStrRob("opc1"), txtOpc1, 120, False)
            .DodajKolona("opc2", resTek.GetStrRob("opc2"), txtOpc2, 120, False)

            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            Me.DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        Controls.AddRange(New Control() {lstPrivil, txtImePrivil, txtMoze, txtOpc1, txtOpc2})

        txtSifOrg.DelOdKluc = True
        txtSifOper.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifOrg.Enter, AddressOf Pole_Enter
        AddHandler txtSifOper.Enter, AddressOf Pole_Enter
        AddHandler txtImePrivil.Enter, AddressOf Pole_Enter1
        AddHandler txtMoze.Enter, AddressOf Pole_Enter1
        AddHandler txtOpc1.Enter, AddressOf Pole_Enter1
        AddHandler txtOpc2.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Grid callback with the row index: it calls ForsCepnat on the object and always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojWHMPriv.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOper
    End Sub


    ''' <summary>
    ''' Reloads the object with Odnovo, redraws both codes and the grid from it, and then puts the
    ''' cursor on the operator code if that field is visible and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojWHMPriv.Odnovo()
        MojWHMPriv_DodeliOdObj()


        'postavi go fokusot
        If txtSifOper.Visible And txtSifOper.Enabled Then Me.ActiveControl = txtSifOper
    End Sub

    ''' <summary>
    ''' Copies StavkiPrivil into a local array and draws one grid row per entry: the name, then
    ''' moze, opc1 and opc2 converted by Konv.ObjVoStr. A blank row for new entries follows. The
    ''' names beside the codes come from BazaOrgEd.ImeDaj and BazaOperatori.ImeDaj.
    ''' </summary>
    Private Sub MojWHMPriv_DodeliOdObj() Handles MojWHMPriv.DodeliOdObj
        Dim I As Integer, UB As Integer
        Dim StavkaStr() As String
        Dim Podatoci() As WHMPrivSta

        txtSifOrg.Text = MojWHMPriv.Sif_Org
        lblImeOrg.Text = BazaOrgEd.ImeDaj(MojWHMPriv.Sif_Org)

        txtSifOper.Text = MojWHMPriv.Sifra_Oper
        lblImeOper.Text = BazaOperatori.ImeDaj(MojWHMPriv.Sifra_Oper)

        With MojWHMPriv
            ' An empty StavkiPrivil has an upper bound of -1, so Podatoci is empty, Array.Copy
            ' copies 0 items and the loop is skipped.
            UB = UBound(.StavkiPrivil)
            ReDim Podatoci(UB)
            Array.Copy(.StavkiPrivil, Podatoci, UB + 1)
        End With

        lstPrivil.PocniCrtanje()
        lstPrivil.BrisiLista()

        For I = 0 To UB
            ReDim StavkaStr(3)
            StavkaStr(0) = Podatoci(I).ImePriv
            StavkaStr(1) = Konv.ObjVoStr(Podatoci(I).Moze)
            StavkaStr(2) = Konv.ObjVoStr(Podatoci(I).Opc1)
            StavkaStr(3) = Konv.ObjVoStr(Podatoci(I).Opc2)
            lstPrivil.DodajRedica(StavkaStr)
        Next

        lstPrivil.DodajRedica()
        lstPrivil.ZavrsiCrtanjeBezFokus()            'ja napuni lista
        lstPrivil.PocniBezFokus()
    End Sub

    ''' <summary>
    ''' Always succeeds, because ProveriStavki returns True; the call is what writes the grid rows
    ''' back to the object.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim rez As Boolean

        rez = ProveriStavki()

        Return rez
    End Function

    ''' <summary>
    ''' Collects grid rows 1 to BrojNaRedici into StavkiPrivil. Rows whose trimmed name is blank are
    ''' skipped, and moze, opc1 and opc2 are stored trimmed and upper-cased. The grid's error mark
    ''' and the first status panel are cleared first.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim UBrStav As Integer
        Dim I As Integer, PB As Integer
        Dim ImePrep As String

        Dim PodatociStav() As WHMPrivSta

        UBrStav = lstPrivil.BrojNaRedici
        GreskaProv.SetError(lstPrivil, "")
        oForm.staPrv.Panels(0).Text = ""        '0=vo pole greska

        ReDim PodatociStav(-1)

        If UBrStav > 0 Then
            ' The array is sized for every row and then trimmed to the kept ones. With 3 rows and
            ' row 2 blank, PB ends at 1 and Preserve keeps 2 entries; if every row is blank, PB
            ' stays -1 and the array ends empty.
            ReDim PodatociStav(UBrStav)
            PB = -1

            For I = 1 To UBrStav
                ImePrep = lstPrivil.Pole("ime", I).Trim

                If Not (ImePrep = "") Then

                    PB += 1
                    With PodatociStav(PB)
                        .ImePriv = ImePrep
                        .Moze = Konv.ObjVoStr(lstPrivil.Pole("moze", I)).Trim.ToUpper
                        .Opc1 = Konv.ObjVoStr(lstPrivil.Pole("opc1", I)).Trim.ToUpper
                        .Opc2 = Konv.ObjVoStr(lstPrivil.Pole("opc2", I)).Trim.ToUpper
                    End With
                End If

            Next

            ReDim Preserve PodatociStav(PB)
        End If
        MojWHMPriv.StavkiPrivil = PodatociStav

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Preview navigation is refused while the cursor is in a grid editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The codes reach the object only when their fields pass validation, not on each keystroke.
    ''' </summary>
    Private Sub txtSifOper_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOper.Validated
        MojWHMPriv.Sifra_Oper = txtSifOper.Text
    End Sub

    Private Sub txtSifOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOrg.Validated
        MojWHMPriv.Sif_Org = txtSifOrg.Text
    End Sub

    ''' <summary>
    ''' Returns a fixed list of 21 menu keys, five of which are empty strings.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Opcii() As String

        ReDim Opcii(20)
        Opcii(0) = "a-magstavr"
        Opcii(1) = "a-magstatus"
        Opcii(2) = ""
        Opcii(3) = "a-mag_priemizlez"
        Opcii(4) = "a-mag_promlokstatus"
        Opcii(5) = "a-mag_sost"
        Opcii(6) = "a-mag_kartart"
        Opcii(7) = "a-anal_WMSdok"
        Opcii(8) = "a-mag_sporedba"
        Opcii(9) = "a-anal_scan_lista"
        Opcii(10) = ""
        Opcii(11) = "a-popis-whm"
        Opcii(12) = ""
        Opcii(13) = "a-mag_etiketi"
        Opcii(14) = "a-pecetik_slob"
        Opcii(15) = ""
        Opcii(16) = "a-katstatus"
        Opcii(17) = "a-tippakuv"
        Opcii(18) = "a-katpakuv"
        Opcii(19) = ""
        Opcii(20) = "a-whm_priv_oper"

        Return Opcii
    End Function
End Class
