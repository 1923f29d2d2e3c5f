' Edits one code's plan for a chosen year and month: a grid of rows, each holding a group code,
' its name, a quantity, a net sale and a price difference. The header fields write their values
' into the BazaPlanPatGrProiz object when they are validated. The DodeliOdObj handler copies the
' object's StavkiPlan into the local Stavki array and redraws the grid. On accept, DrugoProveriAkc
' checks the year and month, ProveriStavki rebuilds Stavki from the grid and hands it to the
' object, and ProveriIstiSifri rejects repeated codes. The link label copies the current rows into
' every other month of the same year and then reloads.
Option Strict On

Imports WTrgP.Sys
Imports WTrgP.Tipovi
Imports WTrgP.Glob
Imports WTrgP.Konv

Public Class MaskPlanPatGrProiz : Inherits MaskOpst

    Private WithEvents lstPlanPat As NasLstEd
    Private WithEvents txtSifra_Podel As TugaSifra

    Private WithEvents MojPlanPatGrProiz As BazaPlanPatGrProiz
    ''' <summary>
    ''' Read once per form; "D" makes the grid's code column use the "Drugo1" lookup and any other
    ''' value uses "Podgrupi". The same value goes to the object as KojaPodel and to every save made
    ''' by NapolniOdDrugMesec.
    ''' </summary>
    Private PlanTipArt As String = TekParam.ZemiStr("PlanTipArt")

    ''' <summary>
    ''' Set by the Enter handlers: True while a grid editor box has focus, False while a header
    ''' field has it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox

    Private lblSifra_Pat As New Label
    Private lblImePat As New Label
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, False, Nothing)

    Private lblGodina As New Label
    Private WithEvents txtGodina As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)
    Private lblMesec As New Label
    Private WithEvents txtMesec As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 2)

    Private txtImePodel As New OpstTextBox
    Private txtKolic As New NumTextBox(HorizontalAlignment.Right)
    Private txtNetoProd As New NumTextBox(HorizontalAlignment.Right)
    Private txtRazlCena As New NumTextBox(HorizontalAlignment.Right)
    Private WithEvents lblStaviNaSite As New LinkLabel

    ''' <summary>
    ''' Working copy of the plan rows: filled from the object by DodeliOdObj, rebuilt from the grid
    ''' by ProveriStavki, and sent to other months by NapolniOdDrugMesec.
    ''' </summary>
    Private Stavki() As BazaPlanPatGrProiz.StaPlan

    Public Sub New(ByVal LokObj As BazaPlanPatGrProiz, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        MojPlanPatGrProiz = LokObj
        MojPlanPatGrProiz.KojaPodel = PlanTipArt

    End Sub

    Protected Overrides Sub NacrtajEkran()

        Dim tfnt As New Font(TekProm.fontTekNum, 10), tfntOpis As New Font(TekProm.fontTek, 10)

        Dim ImeArtImePodel As String

        ' The code box is created here rather than at its declaration because its lookup depends
        ' on PlanTipArt. It must exist before DodajKolona and DodajHandleri use it.
        If PlanTipArt = "D" Then
            txtSifra_Podel = New TugaSifra("Drugo1", 5, txtImePodel, Nothing, False)
            ImeArtImePodel = resTek.GetStrRob("podelba1")
        Else
            txtSifra_Podel = New TugaSifra("Podgrupi", 6, txtImePodel, Nothing, False)
            ImeArtImePodel = resTek.GetStrRob("Podgrupa")
        End If

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-gr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPoleOpis("m-patnik", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 30)
        DodPole("m-godina", 4, lblGodina, txtGodina)
        DodPole("p-mesec", 2, lblMesec, txtMesec)

        NadoluTek(0.1)
        ZavrsiGroup(600)

        ' The grid is placed 10 pixels below the header group box, so ZavrsiGroup must already
        ' have set that box's size.
        lstPlanPat = New NasLstEd("PlanPat", 15, grboxOsn.Top + grboxOsn.Height + 10, 760, 300, Nothing, True, tfnt, tfntOpis)

        With lstPlanPat
            .PocniCrtanje()
            .DodajKolona("sifra", "", txtSifra_Podel, 100, False, New NasLstEd.IzlezOdPole(AddressOf txtSifra_Podel_Izlez))
            .DodajKolona("ime", ImeArtImePodel, txtImePodel, 210, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("m-kol-kg"), txtKolic, 120, False, Nothing)
            .DodajKolona("prod", resTek.GetStrRob("m-neto_prod"), txtNetoProd, 130, False, Nothing)
            .DodajKolona("razl", resTek.GetStrRob("m-razl_vocena"), txtRazlCena, 120, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' Runs after the columns are added because it attaches handlers to the editor boxes
            ' created above.
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True

        End With

        Me.Controls.AddRange(New Control() {lstPlanPat, txtSifra_Podel, txtImePodel, txtKolic, txtNetoProd, txtRazlCena})

        txtSifra_Pat.DelOdKluc = True
        txtGodina.DelOdKluc = True
        txtMesec.DelOdKluc = True

    End Sub


    ''' <summary>
    ''' Exit callback for the code column. If the typed code is already on another row, it reports
    ''' that row number, clears the code and name, and puts focus back. For example, typing row 1's
    ''' code on row 3 gives ".Linija 1". It returns True in every case.
    ''' </summary>
    Private Function txtSifra_Podel_Izlez() As Boolean
        Dim tSifra As String = txtSifra_Podel.Text.Trim, KadeSu As Integer

        If ProvIstiArt(tSifra, lstPlanPat.TekovnaRedica, KadeSu) Then
            Msg.Kazi("podatok-poveke-stv", ".Linija " & KadeSu.ToString)
            txtSifra_Podel.Text = ""
            txtImePodel.Text = ""
            txtSifra_Podel.Focus()
        End If

        Return True
    End Function


    Private Sub DodajHandleri()
        AddHandler txtSifra_Pat.Enter, AddressOf Pole_Enter

        AddHandler txtGodina.Enter, AddressOf Pole_Enter
        AddHandler txtMesec.Enter, AddressOf Pole_Enter

        AddHandler txtSifra_Podel.Enter, AddressOf Pole_Enter1
        AddHandler txtImePodel.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtNetoProd.Enter, AddressOf Pole_Enter1
        AddHandler txtRazlCena.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation is refused while a grid editor has focus, so navigation keys stay with
    ''' the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Row changes in the grid are never refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.Width = 850
        Me.ActiveControl = txtSifra_Pat

        lblStaviNaSite.Location = New Point(620, txtGodina.Top)
        lblStaviNaSite.Text = resTek.GetStrRob("m-prepisi_plan")
        lblStaviNaSite.AutoSize = False
        lblStaviNaSite.Width = 120
        lblStaviNaSite.Height = 45
        lblStaviNaSite.Font = New Font(TekProm.fontTekNum, 9)
        lblStaviNaSite.TabStop = False

        Me.Controls.AddRange(New Control() {lblStaviNaSite})

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' The handler is called directly after Odnovo so the screen shows the reset object without
    ''' waiting for the object's event.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojPlanPatGrProiz.Odnovo()
        MojPlanPatGrProiz_DodeliOdObj()


        If txtSifra_Pat.Visible = True And txtSifra_Pat.Enabled = True Then ActiveControl = txtSifra_Pat


        lblImePat.Text = ""

    End Sub


    Private Sub MojPlanPatGrProiz_DodeliOdObj() Handles MojPlanPatGrProiz.DodeliOdObj
        ' Stays -1 when StavkiPlan is Nothing, so the fill loop below runs zero times and the grid
        ' gets only the blank entry row.
        Dim MaxSta As Integer = -1

        txtSifra_Pat.Text = MojPlanPatGrProiz.Sifra_oe

        txtGodina.Text = MojPlanPatGrProiz.Godina.ToString
        txtMesec.Text = MojPlanPatGrProiz.Mesec.ToString

        With MojPlanPatGrProiz

            If .StavkiPlan Is Nothing Then
                Stavki = Nothing
            Else
                ' Stavki gets a separate array of the same length; for example, a StavkiPlan with
                ' upper bound 2 copies 3 elements.
                MaxSta = UBound(.StavkiPlan)
                ReDim Stavki(MaxSta)
                Array.Copy(.StavkiPlan, Stavki, MaxSta + 1)
            End If

        End With

        With lstPlanPat

            .PocniCrtanje()
            .BrisiLista()
            Dim TekRed As Integer
            Dim redica() As String

            For TekRed = 0 To MaxSta
                redica = New String() {Stavki(TekRed).Sifra_Podel, Stavki(TekRed).ImePodel, _
                ObjVoStr(Stavki(TekRed).Kolicina), ObjVoStr(Stavki(TekRed).NetoProd), ObjVoStr(Stavki(TekRed).RazlCena)}

                .DodajRedica(redica)
            Next

            ' One empty row is always added after the data rows for new entry.
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

    End Sub

    ''' <summary>
    ''' Only positive values are required here, and the upper limits are checked in the Validated
    ''' handlers. The duplicate check runs only when ProveriStavki returns True.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim ProvGod, ProvMesec As Integer

        ProvGod = TxtVoInt(txtGodina.Text)
        If ProvGod <= 0 Then
            MessageBox.Show("Proveri ja godinata")
            txtGodina.Focus()
            Return False
        End If


        ProvMesec = TxtVoInt(txtMesec.Text)

        If ProvMesec <= 0 Then
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus()
            Return False
        End If

        Dim povDobro As Boolean = ProveriStavki()

        If povDobro Then
            povDobro = ProveriIstiSifri()

        End If

        Return povDobro

    End Function

    ''' <summary>
    ''' Pole rows are 1-based, hence i + 1. Rows with a blank code are skipped and the array is
    ''' trimmed to the last filled index. For example, 4 rows with row 2 blank give 3 items with
    ''' RbrVoPlan 1, 2 and 3. An all-blank grid leaves j at -1 and gives an empty array. When the
    ''' grid has no rows, the object's StavkiPlan is left as it was.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim RedBroj As Integer = lstPlanPat.BrojNaRedici, j As Integer, i As Integer
        j = -1

        GreskaProv.SetError(lstPlanPat, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Stavki(-1)

        If RedBroj > 0 Then
            ReDim Stavki(RedBroj)
            Dim Q As String

            For i = 0 To RedBroj - 1
                Q = lstPlanPat.Pole("sifra", i + 1).Trim

                If Q <> "" Then
                    j += 1

                    Stavki(j).RbrVoPlan = j + 1
                    Stavki(j).Sifra_Podel = Q
                    Stavki(j).ImePodel = ObjVoStr(lstPlanPat.Pole("ime", i + 1).Trim)
                    Stavki(j).Kolicina = ObjVoDec(lstPlanPat.Pole("kolic", i + 1).Trim)
                    Stavki(j).NetoProd = ObjVoDec(lstPlanPat.Pole("prod", i + 1).Trim)
                    Stavki(j).RazlCena = ObjVoDec(lstPlanPat.Pole("razl", i + 1).Trim)

                End If

            Next

            ReDim Preserve Stavki(j)

            MojPlanPatGrProiz.StavkiPlan = Stavki

        End If
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Sub CistPregled()

        IzvMatic.PreglPlanPatnik("G")

    End Sub

    ''' <summary>
    ''' Header values reach the object only through these Validated handlers.
    ''' </summary>
    Private Sub txtSifra_Pat_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_Pat.Validated
        MojPlanPatGrProiz.Sifra_oe = txtSifra_Pat.Text
    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGodina.Validated
        Dim Vrati As Integer = TxtVoInt(txtGodina.Text)
        ' The year is accepted from 0 up to the current year plus one; anything else shows a
        ' message, refocuses the box and leaves the object's Godina unchanged.
        If Vrati < 0 OrElse Vrati > (Date.Today.Year + 1) Then
            MessageBox.Show("Proveri ja godinata")
            txtGodina.Focus()
            Exit Sub
        End If

        MojPlanPatGrProiz.Godina = ObjVoInt(txtGodina.Text)
    End Sub

    Private Sub txtMesec_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtMesec.Validated
        Dim Vrati As Integer = TxtVoInt(txtMesec.Text)
        ' The month is accepted from 0 to 12, so 0 passes here but is later refused by
        ' DrugoProveriAkc.
        If Vrati < 0 OrElse Vrati > 12 Then
            MessageBox.Show("Proveri go mesecot")
            txtMesec.Focus()
            Exit Sub
        End If

        MojPlanPatGrProiz.Mesec = ObjVoInt(txtMesec.Text)
    End Sub

    Private Sub lblStaviNaSite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblStaviNaSite.Click
        ' The copy starts only when a code is entered and both the year and the month are
        ' positive.
        If txtSifra_Pat.Text <> "" AndAlso TxtVoInt(txtGodina.Text) > 0 AndAlso TxtVoInt(txtMesec.Text) > 0 Then
            NapolniOdDrugMesec()
        End If
    End Sub

    ''' <summary>
    ''' ProveriStavki first refreshes Stavki and the object from the grid. Then each month from 1 to
    ''' 12 except the current one is saved with those rows, which shows 11 result messages.
    ''' Afterwards the object is reset and the screen reloaded. Any exception is shown with its full
    ''' text.
    ''' </summary>
    Private Sub NapolniOdDrugMesec()
        Dim j As Integer = -1, I As Integer
        Dim PorakaVrati As Boolean

        Try

            If ProveriStavki() Then

                If Stavki Is Nothing Then Exit Sub

                For I = 1 To 12
                    If I <> TxtVoInt(txtMesec.Text) Then

                        PorakaVrati = BazaPlanPatGrProiz.ZacuvajPlanPatOdnadvor(txtSifra_Pat.Text.Trim, _
                                                    TxtVoInt(txtGodina.Text.Trim), _
                                                    I, PlanTipArt, Stavki)


                        If PorakaVrati = True Then
                            MsgBox("Uspesno za " & txtGodina.Text & "/" & I.ToString)
                        Else
                            MsgBox("Neuspesno za " & txtGodina.Text & "/" & I.ToString)
                        End If

                    End If

                Next

            End If

            MojPlanPatGrProiz.Odnovo()
            MojPlanPatGrProiz_DodeliOdObj()

        Catch oEx As Exception
            MsgBox(oEx.ToString)

        End Try

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-preggr", "a-podgr", "a-pregpgr"}
    End Function


    Private Function ProveriIstiSifri() As Boolean
        ' The last index is Items.Count - 1, and rows are read 1-based through Pole.
        Dim RedBroj As Integer = lstPlanPat.Items.Count - 1, SifraB As String
        Dim j As Integer

        ' Every pair of non-blank codes with i < j is compared, and the first repeat found stops
        ' the check with a message.
        For i As Integer = 0 To RedBroj

            SifraB = lstPlanPat.Pole("sifra", i + 1).ToString.Trim

            If SifraB <> "" Then
                For j = i + 1 To RedBroj

                    If SifraB <> "" AndAlso SifraB = lstPlanPat.Pole("sifra", j + 1).ToString.Trim Then
                        MsgBox("Ima dve isti [ifri " & SifraB)
                        Return False
                    End If

                Next

            End If

        Next

        Return True
    End Function


    ''' <summary>
    ''' Scans rows 1 to BrojNaRedici in order, skipping NaKojaRedica, and returns the first matching
    ''' row through KadeDupla. A blank code never counts as a duplicate. The grid text is compared
    ''' as stored, without trimming.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifra As String, _
                      ByVal NaKojaRedica As Integer, _
                      ByRef KadeDupla As Integer) As Boolean

        If wSifra = "" Then Return False

        Dim i As Integer, SifraT As String

        With lstPlanPat
            For i = 1 To lstPlanPat.BrojNaRedici

                SifraT = .Pole("sifra", i)

                If SifraT = wSifra AndAlso i <> NaKojaRedica Then
                    KadeDupla = i
                    Return True
                End If

            Next
        End With

        Return False
    End Function

End Class
