''' <summary>
''' Edits one BazaGrKup record: a code, a name, an active flag, a checked list of divisions and a
''' grid of Komint rows, each holding a code and a name. The object's DodeliOdObj event copies all
''' of these into the controls and rebuilds the grid. The name, the flag and the division list go
''' back to the object on Validated, while grid rows are gathered into StavkiKomint only in
''' DrugoProveriAkc. Enter handlers keep bGridAktiven true while focus is in the grid editors, and
''' MozePreviewNavig blocks preview navigation during that time.
''' </summary>
Public Class MaskGrKup
    Inherits MaskOpst

    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifra, lblIme, lblImeKup As New Label
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Private lblAktivna, lblDaNe1 As New Label
    Private lblch As New Label
    Private WithEvents txtAktivna As New StrTextBox(1, "ND", False, GreskaProv)
    Private grboxOsn As New GroupBox
    Private sPoraka As String = ""
    Private WithEvents lstDiviz As New OpstChkListBox
    Private sDiviz() As String
    Private TrebaArtSurov As String = TekParam.ZemiStr("Art_Surov")
    Private WithEvents chSite As New OpstCheckBox
    Private txtImeKup As New OpstTextBox
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, txtImeKup, Nothing)
    Private WithEvents lstKomint As NasLstEd
    Private WithEvents txtSifra As Kluc
    Private WithEvents MojGrKup As BazaGrKup

    Public Sub New(ByVal LokObj As BazaGrKup, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MojGrKup = LokObj

        ' Created after the base constructor, which supplies the navigation buttons; NacrtajEkran
        ' and DodajHandleri both use it, so it must be assigned before they run, or AddHandler on
        ' Nothing fails.
        txtSifra = New Kluc("GrKup", 6, MojGrKup, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim Fnt10A As New Font(TekProm.fontTekNum, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-gr_Diviz", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("p-gr_Diviz", 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        DodPole("m-aktiven", 2, lblAktivna, txtAktivna, lblDaNe1, "m-dod-dane")
        ZavrsiGroup(624)
        NovBezGroup()
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleMe("p-diviz", 15, lblImeKup, lstDiviz)

        NacrtajKomint()

    End Sub
    Private Sub NacrtajKomint()
        Dim Fnt12t As Font
        Dim Fnt12B As Font

        Fnt12B = New Font(TekProm.fontTekNum, 12)
        Fnt12t = New Font(TekProm.fontTek, 12)

        txtSifKup.Font = Fnt12B
        txtImeKup.Font = Fnt12t

        lstKomint = New NasLstEd("Komint", 12, 240, 570, 150, Nothing, True, Fnt12B, Fnt12t)
        With lstKomint

            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The keys "sif" and "imekup" are what Pole looks up in ProveriKomint and
            ' ProveriDupliKomint, so renaming a key here breaks those reads.
            .DodajKolona("sif", modPrv.resTek.GetStrRob("Sifra"), txtSifKup, 90)
            .DodajKolona("imekup", modPrv.resTek.GetStrRob("Ime"), txtImeKup, 260, True)

            .DodajRedica()

            .ZavrsiCrtanje()


            ' Focus handlers are attached after the grid is built: entering a grid editor sets
            ' bGridAktiven, and entering any header field clears it.
            DodajHandleri()

            .MozeBrisenjeRed = True
            .Pocni()

        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstKomint, txtSifKup, txtImeKup})

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        lstDiviz.Height = 100
        lstDiviz.Width = lstDiviz.Width + 100
        lstDiviz.PopolniLista("Divizii")
        chSite.Text = modPrv.resTek.GetStrRob("p-site")

    End Sub
    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtAktivna.Enter, AddressOf Pole_Enter
        AddHandler chSite.Enter, AddressOf Pole_Enter
        AddHandler lstDiviz.Enter, AddressOf Pole_Enter
        AddHandler txtSifKup.Enter, AddressOf Pole_Enter1
        AddHandler txtImeKup.Enter, AddressOf Pole_Enter1

    End Sub
    Protected Overrides Sub OdPocetok()
        MojGrKup.Odnovo()
        MojGrKup_DodeliOdObj()
        If Me.txtSifra.Visible And Me.txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If

    End Sub
    Private Sub MojGrKup_DodeliOdObj() Handles MojGrKup.DodeliOdObj
        Dim UI As Integer
        With MojGrKup
            ' UBound gives the last index, so UI + 1 is the element count; with three divisions UI
            ' is 2, sDiviz gets indexes 0 to 2 and Copy moves 3 items. A Nothing Divizii makes
            ' UBound throw.
            UI = UBound(.Divizii)
            ReDim sDiviz(UI)
            txtSifra.Text = .Sif_GrKup
            txtIme.Text = .ImeGrKup
            txtAktivna.Text = .Aktivna
            ' Copy fills the form's own array, so later checking in the list does not touch the
            ' object's array until lstDiviz_Validated assigns a new one.
            System.Array.Copy(.Divizii, sDiviz, UI + 1)
        End With
        lstDiviz.CekirajOdLista(sDiviz)
        NapolniKomint()

    End Sub
    Private Sub NapolniKomint()
        Dim i As Integer
        Dim UB As Integer
        Dim sRedica() As String
        Dim sts() As BazaGrKup.KomintSta

        sts = MojGrKup.StavkiKomint
        ' With no stored rows UB is -1, the loop is skipped and the grid shows only the trailing
        ' empty row.
        If sts Is Nothing Then
            UB = -1
        Else : UB = sts.Length - 1
        End If

        lstKomint.PocniCrtanje()
        lstKomint.BrisiLista() 'Vo slucaj da ima nesto na grid-ot od ranije

        For i = 0 To UB
            ReDim sRedica(1)
            sRedica(0) = sts(i).Sifra_Kup
            sRedica(1) = sts(i).ImeKup
            lstKomint.DodajRedica(sRedica) 'Dodadi ja novata redica
        Next

        ' The call without arguments appends one row after the loaded ones; the readers skip it
        ' while its code is blank.
        lstKomint.DodajRedica()
        lstKomint.ZavrsiCrtanjeBezFokus()
        lstKomint.PocniBezFokus()

        MojGrKup.StavkiKomint = sts

        ' Checks the freshly loaded rows at once, so duplicates already in stored data are
        ' coloured red on display.
        ProveriDupliKomint()

    End Sub
    Private Function ProveriKomint() As Boolean
        Dim a As Integer
        Dim BNR As Integer
        Dim sts() As BazaGrKup.KomintSta
        Dim UB As Integer
        ' Pole addresses grid rows from 1, hence a + 1. The array is sized for every row, filled
        ' only with rows whose code is not blank, then cut down to UB. For example, three rows
        ' with codes A, blank and B give UB = 1 and two items; if all rows are blank, UB stays -1
        ' and the result is an empty array, not Nothing.
        BNR = lstKomint.BrojNaRedici
        ReDim sts(-1)
        UB = -1

        If BNR > 0 Then
            ReDim sts(BNR)
            For a = 0 To BNR - 1
                If lstKomint.Pole("sif", a + 1).Trim <> "" Then
                    '*****prebaci gi stavkite
                    UB = UB + 1
                    sts(UB).Sifra_Kup = lstKomint.Pole("sif", a + 1).Trim
                    sts(UB).ImeKup = lstKomint.Pole("imekup", a + 1).Trim
                End If
            Next
        End If
        ReDim Preserve sts(UB)

        MojGrKup.StavkiKomint = sts
        Return True
    End Function
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrKup.ImeGrKup = txtIme.Text

    End Sub
    Private Sub lstDiviz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDiviz.Validated
        ReDim sDiviz(0)
        ' The array DajListaCekirani returns replaces sDiviz and becomes the object's Divizii.
        sDiviz = lstDiviz.DajListaCekirani
        MojGrKup.Divizii = sDiviz


    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim i As Boolean

        ' Moves the grid rows into StavkiKomint before the record is accepted, dropping rows whose
        ' code is blank.
        i = ProveriKomint()

        Return True

    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while focus is in a grid editor.
        If bGridAktiven = True Then
            Return False
        End If
        Return True

    End Function
    Private Sub txtAktivna_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktivna.Validated
        MojGrKup.Aktivna = txtAktivna.Text
    End Sub
    Private Sub chSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSite.CheckedChanged
        Dim iznos As Boolean
        iznos = True
        ' Only checking the box acts, checking every division; unchecking it leaves each check as
        ' it was.
        If chSite.Checked = iznos Then
            lstDiviz.CekirajSve()
        End If
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub lstKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKomint.Validated
    End Sub
    ''' <summary>
    ''' Compares each non-blank code with every later row. At the first equal pair, both rows turn
    ''' red, a message is shown and the search stops. Pole counts rows from 1 but Items counts from
    ''' 0: equal codes in grid rows 1 and 3 give a = 0 and i = 2, so Items(0) and Items(2) are
    ''' coloured.
    ''' </summary>
    Private Function ProveriDupliKomint() As Boolean
        Dim a As Integer
        Dim i As Integer
        Dim BNR As Integer
        Dim sts() As BazaGrKup.KomintSta
        Dim UB As Integer
        Dim s, s1 As String
        BNR = lstKomint.BrojNaRedici
        ReDim sts(-1)
        UB = -1

        If BNR > 0 Then
            ReDim sts(BNR)
            For a = 0 To BNR - 1
                If lstKomint.Pole("sif", a + 1).Trim <> "" Then
                    s = Konv.ObjVoStr((lstKomint.Pole("sif", a + 1).Trim))

                    For i = a + 1 To BNR - 1
                        s1 = Konv.ObjVoStr(lstKomint.Pole("sif", i + 1).Trim)
                        If s = s1 AndAlso s <> "" AndAlso s1 <> "" Then
                            lstKomint.Items(a).BackColor = System.Drawing.Color.Red
                            lstKomint.Items(i).BackColor = System.Drawing.Color.Red
                            MsgBox("Isti vrednosti!")
                            Return False
                        End If
                    Next
                End If
            Next
        End If
    End Function

    Protected Overrides Sub CistPregled()
        Dim sAkt As String = "N"
        Dim sAktivna As String
        Dim sIme As String
        IzvMatic.PregGrKup("G", sIme, sAktivna, sAkt)

    End Sub

End Class
