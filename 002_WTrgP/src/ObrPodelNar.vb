' Splits an existing order into as many as five new orders, one for each quantity column of the
' grid. The key fields are organisational unit, order type and number. They are typed by the user
' or, when another form passes the key, filled by the timer. Leaving the number field loads the
' order and checks that it is not already split, not realised and approved; it then fills the grid
' and marks the order as being split. Confirming builds each new order and saves it in its own
' transaction, linking it to the original through sp_ZacuvajNarPodnar. Cancelling or closing the
' form releases the split mark set at load time.
Imports System.Data.SqlClient

Public Class ObrPodelNar

    ''' <summary>
    ''' Grid of order items. Its columns NarKolic and Kolic1..Kolic5 are looked up by name in
    ''' OdiVoNovRed, PritisnavPlus and NapraviDok, so renaming a column breaks those lookups.
    ''' </summary>
    Private WithEvents lstStavki As WTrgP.NasLstEd
    ''' <summary>
    ''' Created only by the second constructor; it fires once to fill the key fields from the
    ''' caller's values.
    ''' </summary>
    Private WithEvents bTimer As Timer
    Private wDefSifNar As String = ""

    Private MojNarac As New BazaNaracki
    Private MojNaracDev As New BazaDevNar
    Private MojTipNar As New BazaTipNar
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Set when focus enters any of the five quantity editors and cleared only when txtBroj_Nar is
    ''' left; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblSifNar As New System.Windows.Forms.Label
    Private lblImeNar As New System.Windows.Forms.Label
    Private WithEvents txtSifNar As New WTrgP.TugaSifra("TipNarac", 3, lblImeNar, GreskaProv, True)
    Private lblBroj_Nar As New System.Windows.Forms.Label
    Private WithEvents txtBroj_Nar As New WTrgP.OpstTextBox
    Private lblImeKup As New System.Windows.Forms.Label
    Private lblImeObj As New System.Windows.Forms.Label
    Private lblDatumNar As New System.Windows.Forms.Label
    Private lblObjasn As New System.Windows.Forms.Label
    Private lblObjasnOpis As New System.Windows.Forms.Label
    Private txtSifra_Art As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtEdMera As New OpstTextBox
    Private txtKolic As New OpstTextBox
    ''' <summary>
    ''' Editors for the five split columns; each one's KeyPress handler can fill in the remaining
    ''' quantity for its column.
    ''' </summary>
    Private WithEvents txtNovaKolic1 As New WTrgP.OpstTextBox
    Private WithEvents txtNovaKolic2 As New WTrgP.OpstTextBox
    Private WithEvents txtNovaKolic3 As New WTrgP.OpstTextBox
    Private WithEvents txtNovaKolic4 As New WTrgP.OpstTextBox
    Private WithEvents txtNovaKolic5 As New WTrgP.OpstTextBox
    ''' <summary>
    ''' Key of the order to open, handed over through the second constructor and written into the
    ''' key fields by bTimer_Tick.
    ''' </summary>
    Private bOdnadvorSifOe As String
    Private bOdnadvorSifDok As String
    Private bOdnadvorBrDok As String
    ''' <summary>
    ''' Form that opened this one; when set, NaknPoPotv refreshes it if it is an ObrZbMarkPrevNarac
    ''' and then closes this form.
    ''' </summary>
    Private bPovikanOdForm As Form
    ''' <summary>
    ''' True when the warehouse document wDokrID returned warehouse items. It lifts the quantity
    ''' limit in OdiVoNovRed, can make column 1 read-only, and turns on the extra warehouse steps
    ''' for the first new order in NapraviDok.
    ''' </summary>
    Private wDaliMagStvar As Boolean = False
    ''' <summary>
    ''' These three are reset to 0 in ZemiPodatoci and passed to NajdiParametriGlavnaNarOdPodNar.
    ''' NapraviDok then uses wOrigSiraOtkaz as the order type of every new order and refuses to run
    ''' while it is 0. It uses wOrigNar as the original order in the link record and wDokrID as the
    ''' warehouse document to close.
    ''' </summary>
    Private wDokrID As Integer
    Private wOrigNar As Integer
    Private wOrigSiraOtkaz As Integer
    Private bNaracSakaMaterijalenDokument As String = "N"

    ''' <summary>
    ''' Used when the form is opened directly: no timer is created, so the key fields are left for
    ''' the user to type.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Used when another form opens this one for a given order. The values are only stored here; a
    ''' 300 ms timer writes them into the key fields after the form has been shown.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wPovikanOdForm As Form, ByVal wNaracSakaMatDok As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        bOdnadvorSifOe = wSifOe
        bOdnadvorSifDok = wSifDok
        bOdnadvorBrDok = wBrDok
        bNaracSakaMaterijalenDokument = wNaracSakaMatDok
        bPovikanOdForm = wPovikanOdForm

        bTimer = New Timer
        bTimer.Interval = 300
        bTimer.Enabled = True

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds the screen: the key group box at the top, then the item grid below lblObjasn. The
    ''' first four columns show the order as loaded, and Kolic1..Kolic5 hold the quantities of the
    ''' five possible new orders. OdiVoNovRed is registered as the row-change callback, and the
    ''' focus handlers are attached before Pocni starts the grid.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim TekFontBold = New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim TekFontReg As System.Drawing.Font
        TekFontReg = New System.Drawing.Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 2000)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 20)
        DodPoleOpis("m-SifNar", 3, lblSifNar, txtSifNar, lblImeNar, 10)
        DodPole("p-br_naracka", 6, lblBroj_Nar, txtBroj_Nar)
        DodPole("prazen", 30, lblObjasn, lblObjasnOpis)

        ZavrsiGroup(624)

        lstStavki = New NasLstEd(resTek.GetStrRob("m-stavzazatv"), 5, lblObjasn.Top + 85, 820, 200, Nothing, True, TekFontBold, TekFontReg)
        With lstStavki
            .MozeBrisenjeRed = False
            .PocniCrtanje()
            .DodajKolona("Sifra_Art", resTek.GetStrRob("p-art"), txtSifra_Art, 70, True)
            .DodajKolona("ImeArt", resTek.GetStrRob("m-imeart"), txtImeArt, 120, True)
            .DodajKolona("EdMera", resTek.GetStrRob("m-edmskr"), txtEdMera, 30, True)
            .DodajKolona("NarKolic", resTek.GetStrRob("m-narkolic"), txtKolic, 80, True)
            .DodajKolona("Kolic1", resTek.GetStrRob("naracka") & " 1", txtNovaKolic1, 80)
            .DodajKolona("Kolic2", resTek.GetStrRob("naracka") & " 2", txtNovaKolic2, 80)
            .DodajKolona("Kolic3", resTek.GetStrRob("naracka") & " 3", txtNovaKolic3, 80)
            .DodajKolona("Kolic4", resTek.GetStrRob("naracka") & " 4", txtNovaKolic4, 80)
            .DodajKolona("Kolic5", resTek.GetStrRob("naracka") & " 5", txtNovaKolic5, 80)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With
        Controls.AddRange(New Control() {lstStavki, _
        txtSifra_Art, txtImeArt, txtEdMera, txtKolic, txtNovaKolic1, txtNovaKolic2, txtNovaKolic3, txtNovaKolic4, txtNovaKolic5})

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    ''' <summary>
    ''' Ties leaving the order number to loading the order, and entering any quantity editor to
    ''' bGridAktiven.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtBroj_Nar.Leave, AddressOf Pole_Leave
        AddHandler txtNovaKolic1.Enter, AddressOf Pole_Enter1
        AddHandler txtNovaKolic2.Enter, AddressOf Pole_Enter1
        AddHandler txtNovaKolic3.Enter, AddressOf Pole_Enter1
        AddHandler txtNovaKolic4.Enter, AddressOf Pole_Enter1
        AddHandler txtNovaKolic5.Enter, AddressOf Pole_Enter1

    End Sub


    ''' <summary>
    ''' Loads the order only once all three key fields have text; if any is empty nothing happens,
    ''' so the user can keep moving between them. On success the key fields are disabled, so the
    ''' order cannot change while its split is edited. On failure focus returns to txtOrgEd. Leaving
    ''' this field also clears bGridAktiven.
    ''' </summary>
    Private Sub Pole_Leave(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
        If Not txtOrgEd.Text = "" And Not txtSifNar.Text = "" And Not txtBroj_Nar.Text = "" Then
            If ZemiPodatoci() Then
                OvozmoziKontroli(False)
            Else
                Me.ActiveControl = txtOrgEd
            End If
        End If
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation of the base form is refused while bGridAktiven is set, that is, after a
    ''' quantity editor has been entered and before txtBroj_Nar is left again.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            MozePreviewNavig = False
        Else
            MozePreviewNavig = True
        End If
    End Function

    ''' <summary>
    ''' Row-change callback from the grid; returning False keeps the user on the current row. It
    ''' sums the five new quantities of the current row and refuses the move when the sum exceeds
    ''' the ordered quantity. For example, with 10 ordered, 4+4+3 = 11 is refused and 4+4+2 = 10
    ''' passes. Rows with an ordered quantity of 0 or less are not checked, and nothing is checked
    ''' when warehouse items were found.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim NarKolic As Decimal
        Dim NovaKolic As Decimal
        NovaKolic = Konv.ObjVoDec(txtNovaKolic1.Text) + Konv.ObjVoDec(txtNovaKolic2.Text) + Konv.ObjVoDec(txtNovaKolic3.Text) + Konv.ObjVoDec(txtNovaKolic4.Text) + Konv.ObjVoDec(txtNovaKolic5.Text)
        NarKolic = Konv.ObjVoDec(lstStavki.Pole("NarKolic"))

        If NarKolic > 0 And NovaKolic > NarKolic And Not wDaliMagStvar Then
            MsgBox("Pogolema kolicina od inicijalnata naracka")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Final sizing after layout: widens the form and the explanation label and moves the message
    ''' box below the grid. Focus starts on txtOrgEd.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.Width = grboxOsn.Width + 120
        With TekstPoraki
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
            .Height = .Height - 50
            .Top = lstStavki.Top + lstStavki.Height + 20
        End With
        Me.ActiveControl = txtOrgEd
        Me.Width = Me.Width + 100
        txtSifNar.Text = wDefSifNar
        With lblObjasn
            .Height = .Height + 20
            .Width = .Width + 200
        End With
        With grboxOsn
            .Height = .Height + 20
        End With

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 600
    End Function
    ''' <summary>
    ''' Disabling the timer first makes this run only once. It fills the key fields from the
    ''' caller's values and sends three carriage returns to the focused control, one per key field.
    ''' Any exception here is swallowed.
    ''' </summary>
    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles bTimer.Tick
        bTimer.Enabled = False
        Try
            txtOrgEd.Text = bOdnadvorSifOe
            txtSifNar.Text = bOdnadvorSifDok
            txtBroj_Nar.Text = bOdnadvorBrDok
            SendKeys.Send(vbCr & vbCr & vbCr)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Confirmation step. The message box is cleared first, so it shows only this run's per-column
    ''' results from NapraviDok. The grid is then reset to a single empty row, and the key fields
    ''' are cleared and re-enabled for the next order.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        TekstPoraki.Text = ""
        NapraviDok()
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        OvozmoziKontroli(True)
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' False locks the three key fields and is used after a successful load. True clears and
    ''' unlocks them and blanks the order description.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)
        If Ovozm = False Then
            txtOrgEd.Enabled = False
            txtSifNar.Enabled = False
            txtBroj_Nar.Enabled = False
        Else
            txtOrgEd.Text = ""
            txtOrgEd.Enabled = True
            txtSifNar.Text = ""
            txtSifNar.Enabled = True
            txtBroj_Nar.Text = ""
            txtBroj_Nar.Enabled = True
            lblObjasn.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, focus moves to cmdKraj. When the form was opened by another form, an
    ''' ObrZbMarkPrevNarac caller reloads its list with ZemiFakturi("N"), pending messages are
    ''' processed, and this form closes.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
        If Not bPovikanOdForm Is Nothing Then
            If TypeOf bPovikanOdForm Is ObrZbMarkPrevNarac Then
                CType(bPovikanOdForm, WTrgP.ObrZbMarkPrevNarac).ZemiFakturi("N")
                Application.DoEvents()
            End If
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Only clears the message box; it always returns True.
    ''' </summary>
    Private Function ProveriDok() As Boolean
        TekstPoraki.Text = ""

        Return True
    End Function

    ''' <summary>
    ''' Loads the order named by the key fields into MojNarac or MojNaracDev and fills the grid. It
    ''' returns False, with a message, when the order is missing, already split, realised, not
    ''' approved or cannot be marked for splitting. Order matters: state from an earlier order is
    ''' reset first, and the checks run before anything is shown. The split mark is set last, after
    ''' the grid is filled.
    ''' </summary>
    Private Function ZemiPodatoci() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim KolVoMag As Decimal
        Dim Zemi() As String
        Dim ImeKup As String
        Dim ImeObj As String
        Dim TipNar As String
        Dim DevMagPresmtStavr() As BazaMagStavr.MagStavrStav
        Dim wMagKolic As String
        Dim wOsnovaNarKolic As String
        Dim wDaliNarackaJeDev As String
        Dim sqlCom As New System.Data.SqlClient.SqlCommand
        Dim Obj As New BazaKomint
        Dim PomKObj As New BazaKObj
        ' Reset so that an earlier order's warehouse data, read-only column 1 or parent ids do not
        ' carry over to this one.
        wDaliMagStvar = False
        txtNovaKolic1.ReadOnly = False
        wDokrID = 0
        wOrigNar = 0
        wOrigSiraOtkaz = 0
        With MojTipNar
            .Podigni(txtSifNar.Text, PodigniOpcii.poIsto, Nothing)
        End With
        ' DaliDev of the order type picks the order class: "D" uses BazaDevNar, which has no
        ' customer site; any other value uses BazaNaracki. The same test is repeated wherever the
        ' two paths differ.
        TipNar = MojTipNar.DaliDev
        If TipNar = "D" Then
            MojNaracDev.Odnovo()
            With MojNaracDev
                If .Podigni(txtOrgEd.Text, txtSifNar.Text, txtBroj_Nar.Text, PodigniOpcii.poIsto, Nothing) Then
                    If UnvNarForm.DaliPodelenaNaracka(MojNaracDev.MojaBazaNarac.NarID) Then
                        Msg.Por("nar-podel")
                        TekstPoraki.Text = ""
                        Return False
                    End If
                    ' A realised order cannot be split; IzvrsiPonistuvanje resets the whole form,
                    ' not only the grid.
                    If UnvNarForm.DaliRealiziranaNaracka(MojNaracDev.MojaBazaNarac.NarID) = True Then
                        Msg.Por("nar-izm-ne")
                        IzvrsiPonistuvanje()
                        Return False
                    End If
                    If Not DaliOdobrenaNaracka(MojNaracDev.MojaBazaNarac.NarID) Then
                        Msg.Por("nar-neodob")
                        TekstPoraki.Text = ""
                        Return False
                    End If
                    If Obj.Podigni(.Sifra_Kup, PodigniOpcii.poIsto, Nothing) Then
                        ImeKup = Obj.ImeKup
                    End If
                    ' The Boolean result is ignored; what matters is what the call leaves in
                    ' wOrigNar, wOrigSiraOtkaz and wDokrID, which NapraviDok reads later.
                    If UnvNarForm.NajdiParametriGlavnaNarOdPodNar("", "", "", MojNaracDev.MojaBazaNarac.NarID.ToString, wOrigNar, wOrigSiraOtkaz, wDokrID) Then
                    End If
                    ' If the customer lookup fails, ImeKup stays Nothing, and the & operator
                    ' treats it as an empty string.
                    lblObjasn.Text = MojNaracDev.Sifra_Kup & " " & ImeKup & " Datum:" & MojNaracDev.Datum_Nar.ToString
                Else
                    TekstPoraki.Text = "Narackata " & txtOrgEd.Text & "-" & txtSifNar.Text & "/" & txtBroj_Nar.Text & " ne postoi"
                    Return False
                End If
            End With
        Else
            MojNarac.Odnovo()
            With MojNarac
                If .Podigni(txtOrgEd.Text, txtSifNar.Text, txtBroj_Nar.Text, PodigniOpcii.poIsto, Nothing) Then
                    If UnvNarForm.DaliPodelenaNaracka(MojNarac.NarID) Then
                        Msg.Por("nar-podel")
                        TekstPoraki.Text = ""
                        Return False
                    End If
                    If UnvNarForm.DaliRealiziranaNaracka(MojNarac.NarID) = True Then
                        Msg.Por("nar-izmReal-ne")
                        IzvrsiPonistuvanje()
                        Return False
                    End If
                    If Not DaliOdobrenaNaracka(MojNarac.NarID) Then
                        Msg.Por("nar-neodob")
                        TekstPoraki.Text = ""
                        Return False
                    End If
                    If Obj.Podigni(.Sifra_Kup, PodigniOpcii.poIsto, Nothing) Then
                        ImeKup = Obj.ImeKup
                    End If

                    If PomKObj.Podigni(MojNarac.Sifra_Kup, MojNarac.Sifra_Obj, PodigniOpcii.poIsto, Nothing) Then
                        ImeObj = PomKObj.ImeObj
                    End If

                    If UnvNarForm.NajdiParametriGlavnaNarOdPodNar("", "", "", MojNarac.NarID.ToString, wOrigNar, wOrigSiraOtkaz, wDokrID) Then
                    End If

                    lblObjasn.Text = MojNarac.Sifra_Kup & " " & ImeKup & " " & MojNarac.Sifra_Obj & " " & ImeObj & " Datum:" & MojNarac.Datum_dok.ToString
                Else
                    TekstPoraki.Text = "Narackata " & txtOrgEd.Text & "-" & txtSifNar.Text & "/" & txtBroj_Nar.Text & " ne postoi"
                    Return False
                End If
            End With
        End If
        ' Warehouse items are read only when a warehouse document id was found, and wDaliMagStvar
        ' becomes True only if that read succeeds.
        If wDokrID > 0 Then
            If BazaMagStavr.UnvPodigniMagStavr(cn, wDokrID, DevMagPresmtStavr) Then
                wDaliMagStvar = True
            End If
        End If

        i = 0
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        If TipNar = "D" Then
            If Not MojNaracDev.MatDevNarStavki Is Nothing Then
                ' Each grid row is filled by position: article, name, unit and ordered quantity,
                ' then Kolic1..Kolic5. Kolic1 gets the quantity of the first warehouse item with
                ' the same article code, so 10 ordered and 7 in the warehouse gives 10 | 7 | four
                ' blanks. Rows are added in item order, and NapraviDok relies on this when it
                ' reads grid row i+1 for item i.
                For i = 0 To UBound(MojNaracDev.MatDevNarStavki)
                    With MojNaracDev.MatDevNarStavki(i)
                        wMagKolic = ""

                        If wDaliMagStvar = True Then
                            For j = 0 To UBound(DevMagPresmtStavr)
                                If .StSifra_Art = DevMagPresmtStavr(j).Sifra_Art Then
                                    wMagKolic = Konv.ObjVoStr(DevMagPresmtStavr(j).Kolic)
                                    Exit For
                                End If
                            Next
                        End If
                        Zemi = New String() {.StSifra_Art, .StImeArt, .StEdMera, _
                        .StKolic.ToString, wMagKolic, "", "", "", ""}
                        lstStavki.DodajRedica(Zemi)
                        ' Once any item has a warehouse quantity, column 1's editor becomes
                        ' read-only for every row.
                        If Not wMagKolic.Trim = "" Then txtNovaKolic1.ReadOnly = True
                    End With
                Next i
            End If
        Else
            If Not MojNarac.Stavki Is Nothing Then
                For i = 0 To UBound(MojNarac.Stavki)
                    With MojNarac.Stavki(i)
                        wOsnovaNarKolic = ""

                        If wDaliMagStvar = True Then
                            For j = 0 To UBound(DevMagPresmtStavr)
                                If .STSifra_Art = DevMagPresmtStavr(j).Sifra_Art Then
                                    wOsnovaNarKolic = Konv.ObjVoStr(DevMagPresmtStavr(j).Kolic)
                                    Exit For
                                End If
                            Next
                        End If

                        Zemi = New String() {.STSifra_Art, .STImeArt, .STEdMera, _
                         .STKolic.ToString, wOsnovaNarKolic, "", "", "", ""}
                        lstStavki.DodajRedica(Zemi)
                        If Not wOsnovaNarKolic.Trim = "" Then txtNovaKolic1.ReadOnly = True
                    End With
                Next i
            End If
        End If
        ' A trailing empty row follows the items; NapraviDok loops over the items only, so this
        ' row is never saved.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        TekstPoraki.Text = ""

        ' The order is marked as being split only after it has loaded cleanly;
        ' OslobodiProcesPodelba clears this mark on cancel or close. If marking fails, the form is
        ' reset and False is returned.
        If TipNar = "D" Then
            If Not UnvNarForm.StaviVoProcesPodelbaNaracka(MojNaracDev.MojaBazaNarac.NarID) Then
                Msg.Por("nar-setPodel-ne")
                IzvrsiPonistuvanje()
                Return False
            End If
        Else
            If Not UnvNarForm.StaviVoProcesPodelbaNaracka(MojNarac.NarID) Then
                Msg.Por("nar-setPodel-ne")
                IzvrsiPonistuvanje()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns, as text, what is left of the current row's ordered quantity after the other four
    ''' columns, so column VoKoePoleSum receives the remainder. The column's own value is taken back
    ''' out of the total, so pressing again gives the same result. For example, with 10 ordered, 3
    ''' and 2 in columns 2 and 3 and 4 in column 1, the total is 9; minus 4 gives 5, so column 1
    ''' becomes 5. If the other columns already reach the ordered quantity, or nothing was ordered,
    ''' the result is "0".
    ''' </summary>
    Private Function PritisnavPlus(ByVal VoKoePoleSum As Integer) As String
        Dim NarKolic As Decimal
        Dim NovaKolic As Decimal
        Dim NovaNarKolic As Decimal
        Dim RetVal As String

        NovaNarKolic = (Konv.ObjVoDec(txtNovaKolic1.Text) + Konv.ObjVoDec(txtNovaKolic2.Text) + _
        Konv.ObjVoDec(txtNovaKolic3.Text) + Konv.ObjVoDec(txtNovaKolic4.Text) + Konv.ObjVoDec(txtNovaKolic5.Text))
        If VoKoePoleSum = 1 Then NovaNarKolic = NovaNarKolic - Konv.ObjVoDec(txtNovaKolic1.Text)
        If VoKoePoleSum = 2 Then NovaNarKolic = NovaNarKolic - Konv.ObjVoDec(txtNovaKolic2.Text)
        If VoKoePoleSum = 3 Then NovaNarKolic = NovaNarKolic - Konv.ObjVoDec(txtNovaKolic3.Text)
        If VoKoePoleSum = 4 Then NovaNarKolic = NovaNarKolic - Konv.ObjVoDec(txtNovaKolic4.Text)
        If VoKoePoleSum = 5 Then NovaNarKolic = NovaNarKolic - Konv.ObjVoDec(txtNovaKolic5.Text)
        NarKolic = Konv.ObjVoDec(lstStavki.Pole("NarKolic"))
        NovaKolic = 0
        If NarKolic > 0 And NarKolic > NovaNarKolic Then
            NovaKolic = NarKolic - NovaNarKolic
        End If
        RetVal = Convert.ToString(NovaKolic)
        Return RetVal
    End Function
    ''' <summary>
    ''' Creates one new order for each column Kolic1..Kolic5 that has at least one non-zero
    ''' quantity. Header data is copied from the loaded order, and only those items are taken, each
    ''' with that column's quantity. Each new order is saved in its own transaction on cn, so a
    ''' failure rolls back only that column; orders from columns already committed stay saved. One
    ''' result line per column is appended to TekstPoraki.
    ''' </summary>
    Private Sub NapraviDok()
        Dim Uspeal As Boolean = True
        Dim i As Integer
        Dim j As Integer
        Dim AddRedica As Boolean = False
        Dim Grsk As Greski
        Dim TipNar As String = "N"
        Dim DaliGenerira As Boolean = False
        Dim OrigSiraOtkaz As String = wOrigSiraOtkaz.ToString
        Dim NovaKolic As Decimal

        TipNar = MojTipNar.DaliDev
        ' Without a type code for the new orders from NajdiParametriGlavnaNarOdPodNar, nothing is
        ' created. The message goes both to TekstPoraki and to Msg.InternoPor.
        If OrigSiraOtkaz.Trim = "" Or wOrigSiraOtkaz = 0 Then
            With TekstPoraki
                .Text = .Text & resTek.GetStrRob("nevneseno") & "." & resTek.GetStrRob("p-nema") & resTek.GetStrRob("m-sif-nar-zatv") & vbCrLf
            End With
            Msg.InternoPor(resTek.GetStrRob("p-nema") & resTek.GetStrRob("m-sif-nar-zatv"))
            Exit Sub
        End If
        If TipNar = "D" Then
            Dim MojNovaNarDev As BazaDevNar
            MojNovaNarDev = New BazaDevNar

            ' The item list is rebuilt from empty for each column, and AddRedica records whether
            ' the column held any non-zero quantity.
            For j = 1 To 5
                AddRedica = False
                DaliGenerira = False
                Dim NewMatDevNarStavki() As DevFraStavki
                ReDim NewMatDevNarStavki(-1)
                Dim l As Integer = -1
                For i = 0 To UBound(MojNaracDev.MatDevNarStavki)
                    ' Grid row i+1 holds item i, as filled by ZemiPodatoci. If three items have 0,
                    ' 5 and 0 in column 2, the new order gets only item 1, at quantity 5. A column
                    ' that is all zeros or blanks creates no order, while negative values are
                    ' taken because they are non-zero.
                    NovaKolic = Konv.ObjVoDec(lstStavki.Pole("Kolic" & CStr(j), i + 1))
                    If NovaKolic <> 0 Then
                        AddRedica = True
                        l = l + 1
                        ReDim Preserve NewMatDevNarStavki(l)
                        NewMatDevNarStavki(l) = MojNaracDev.MatDevNarStavki(i)
                        NewMatDevNarStavki(l).StKolic = NovaKolic

                    End If
                Next
                If AddRedica = True Then
                    With MojNovaNarDev
                        .Odnovo()
                        .Sifra_oe = MojNaracDev.Sifra_oe
                        ' New orders take their type code from wOrigSiraOtkaz, not from txtSifNar,
                        ' and their number from SledenBroj; their date is today.
                        .Sifra_Nar = OrigSiraOtkaz
                        .Broj_DevN = .SledenBroj(cn)
                        .ForsNov = True
                        .Sifra_Kup = MojNaracDev.Sifra_Kup
                        .Datum_Nar = Now.Today
                        .Rok_Dosp = MojNaracDev.Rok_Dosp
                        .Identif_Br = MojNaracDev.Identif_Br
                        .Opis = MojNaracDev.Opis
                        .TekstPosle = MojNaracDev.TekstPosle
                        .TekstPred = MojNaracDev.TekstPred
                        .VlIzl = MojNaracDev.VlIzl
                        .KojaVal = MojNaracDev.KojaVal
                        .Kurs = MojNaracDev.Kurs
                        .ECD = MojNaracDev.ECD
                        .Vozilo = MojNaracDev.Vozilo
                        .Paritet = MojNaracDev.Paritet
                        .Swift = MojNaracDev.Swift

                        .MatDevNarStavki = NewMatDevNarStavki
                        ' Totals are recomputed from the new item list before the save.
                        .MojaBazaNarac.NajdiSmestiZbirovi(.MojaBazaNarac.DanDokCena, .MojaBazaNarac.DanMagCena, "")

                        Dim sqlTrans As SqlTransaction
                        sqlTrans = cn.BeginTransaction

                        ' After the header and items are saved, each later step sets DaliGenerira
                        ' if it fails. These steps are the link record, PostaviNalog and, for
                        ' column 1 only, the warehouse steps. Any failure rolls back the whole new
                        ' order.
                        If .Zacuvaj(Grsk, sqlTrans) Then
                            With MojNovaNarDev
                                ' Links the new order to the original order wOrigNar as a split
                                ' ("P") and records the loaded order as the one it came from.
                                If Not ZacuvajNarPodelnar(TipPodNaracka.Podelba, bNaracSakaMaterijalenDokument, wOrigNar, .MojaBazaNarac.NarID, MojNaracDev.MojaBazaNarac.NarID, sqlTrans) Then
                                    DaliGenerira = True
                                End If

                                If Not ObrZbMarkPrevNalog.PostaviNalog(.Sifra_oe, .Sifra_Nar, .Broj_DevN, MojNaracDev.MojaBazaNarac.Sifra_Za_Dok, MojNaracDev.MojaBazaNarac.Sifra_Za_Org, _
                                        MojNaracDev.MojaBazaNarac.Dat_Isporaka, "", MojNaracDev.MojaBazaNarac.Sifra_Za_Prim, "", "", sqlTrans, Nothing) Then
                                    DaliGenerira = True
                                End If

                                ' Only the first column's new order is tied to the warehouse
                                ' document, and only when warehouse items exist. The order is
                                ' closed against wDokrID, scanned data is moved over from the
                                ' loaded order, and the carrier is copied.
                                If j = 1 Then
                                    If wDaliMagStvar = True Then
                                        If Not UnvNarForm.ZatvNaracka(wDokrID, .MojaBazaNarac.NarID, "", sqlTrans) Then
                                            DaliGenerira = True
                                        End If
                                        If Not UnvNarForm.PrefliSkeniranoVoNaracka(MojNaracDev.MojaBazaNarac.NarID, .MojaBazaNarac.NarID, sqlTrans) Then
                                            DaliGenerira = True
                                        End If

                                        If Not ObrZbMarkPrevNarac.PostaviPrevoznik(.Sifra_oe.ToString, .Sifra_Nar.ToString, .Broj_DevN, MojNaracDev.MojaBazaNarac.Sifra_Prev.ToString, MojNaracDev.MojaBazaNarac.Opis, MojNaracDev.MojaBazaNarac.Smena, sqlTrans) Then
                                            DaliGenerira = True
                                        End If
                                    End If
                                End If
                                If Not DaliGenerira Then
                                    sqlTrans.Commit()
                                    TekstPoraki.Text = TekstPoraki.Text & "Vnesena nova nara~ka " & .Sifra_oe & "-" & .Sifra_Nar & "/" & .Broj_DevN & vbCrLf
                                Else
                                    sqlTrans.Rollback()
                                    TekstPoraki.Text = TekstPoraki.Text & "Ne e vneseno" & vbCrLf
                                End If
                            End With
                        Else
                            DaliGenerira = True
                            sqlTrans.Rollback()
                            TekstPoraki.Text = TekstPoraki.Text & "Ne e vneseno" & vbCrLf
                        End If

                    End With
                End If
            Next
        Else

            ' Same flow as above for BazaNaracki, which also copies the customer site and the
            ' price, cash and transport fields.
            Dim MojaNar As BazaNaracki
            MojaNar = New BazaNaracki

            For j = 1 To 5
                AddRedica = False
                DaliGenerira = False
                Dim NewStavki() As StaNaracki
                ReDim NewStavki(-1)
                Dim l As Integer = -1
                For i = 0 To UBound(MojNarac.Stavki)
                    NovaKolic = Konv.ObjVoDec(lstStavki.Pole("Kolic" & CStr(j), i + 1))
                    If NovaKolic <> 0 Then
                        AddRedica = True
                        l = l + 1
                        ReDim Preserve NewStavki(l)
                        NewStavki(l) = MojNarac.Stavki(i)
                        NewStavki(l).STKolic = NovaKolic
                    End If
                Next
                If AddRedica = True Then
                    With MojaNar
                        .Odnovo()
                        .Sifra_oe = MojNarac.Sifra_oe
                        .Sifra_Nar = OrigSiraOtkaz
                        .Broj_Nar = .SledenBroj()
                        .ForsNov = True
                        .Sifra_Kup = MojNarac.Sifra_Kup
                        .Sifra_Obj = MojNarac.Sifra_Obj
                        .Datum_dok = Now.Today
                        .Rok = MojNarac.Rok
                        .Identif_Br = MojNarac.Identif_Br
                        .Opis = MojNarac.Opis
                        .TekstPosle = MojNarac.TekstPosle
                        .TekstPred = MojNarac.TekstPred
                        .VlIzl = MojNarac.VlIzl
                        .DanDokCena = MojNarac.DanDokCena
                        .DanMagCena = MojNarac.DanMagCena
                        .CenaIznos = MojNarac.CenaIznos
                        .Kasa = MojNarac.Kasa
                        .KojaVal = MojNarac.KojaVal
                        .Kurs = MojNarac.Kurs
                        .Prevoz = MojNarac.Prevoz
                        .Stavki = NewStavki
                        .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
                        Dim sqlTrans As SqlTransaction
                        sqlTrans = cn.BeginTransaction

                        If .Zacuvaj(Grsk, sqlTrans) Then
                            If Not ZacuvajNarPodelnar(TipPodNaracka.Podelba, bNaracSakaMaterijalenDokument, wOrigNar, .NarID, MojNarac.NarID, sqlTrans) Then
                                DaliGenerira = True
                            End If

                            If Not ObrZbMarkPrevNalog.PostaviNalog(.Sifra_oe, .Sifra_Nar, .Broj_Nar, MojNarac.Sifra_Za_Dok, MojNarac.Sifra_Za_Org, _
                                    MojNarac.Dat_Isporaka, "", MojNarac.Sifra_Za_Prim, "", "", sqlTrans, Nothing) Then
                                DaliGenerira = True
                            End If
                            If j = 1 Then
                                If wDaliMagStvar = True Then
                                    If Not UnvNarForm.ZatvNaracka(wDokrID, .NarID, "", sqlTrans) Then
                                        DaliGenerira = True
                                    End If
                                    If Not UnvNarForm.PrefliSkeniranoVoNaracka(MojNarac.NarID, .NarID, sqlTrans) Then
                                        DaliGenerira = True
                                    End If
                                    If Not ObrZbMarkPrevNarac.PostaviPrevoznik(.Sifra_oe.ToString, .Sifra_Nar.ToString, .Broj_Nar, MojNarac.Sifra_Prev.ToString, MojNarac.Opis, MojNarac.Smena, sqlTrans) Then
                                        DaliGenerira = True
                                    End If
                                End If
                            End If
                            If Not DaliGenerira Then
                                sqlTrans.Commit()
                                TekstPoraki.Text = TekstPoraki.Text & "Vnesena nova nara~ka " & .Sifra_oe & "-" & .Sifra_Nar & "/" & .Broj_Nar & vbCrLf
                            Else
                                sqlTrans.Rollback()
                                TekstPoraki.Text = TekstPoraki.Text & "Ne e vneseno" & vbCrLf
                            End If
                        Else
                            sqlTrans.Rollback()
                            TekstPoraki.Text = TekstPoraki.Text & "Ne e vneseno" & vbCrLf
                        End If

                    End With
                End If
            Next
        End If
    End Sub

    Public Shared Function ZacuvajNarPodelnar(ByVal tipPodnar As TipPodNaracka, ByVal wDaliMat As String, ByVal wNarID As Integer, ByVal wNarIdPodnar As Integer, ByVal sqlTrans As SqlTransaction) As Boolean
        Return ZacuvajNarPodelnar(tipPodnar, wDaliMat, wNarID, wNarIdPodnar, wNarID, sqlTrans)
    End Function

    ''' <summary>
    ''' Overload without a transaction; the command then runs on cn outside any transaction.
    ''' </summary>
    Public Shared Function ZacuvajNarPodelnar(ByVal tipPodnar As TipPodNaracka, ByVal wDaliMat As String, ByVal wNarID As Integer, ByVal wNarIdPodnar As Integer, ByVal wNarIdOdKoja As Integer) As Boolean
        Return ZacuvajNarPodelnar(tipPodnar, wDaliMat, wNarID, wNarIdPodnar, wNarIdOdKoja, Nothing)
    End Function

    ''' <summary>
    ''' Writes the link between the original order and the sub-order through sp_ZacuvajNarPodnar.
    ''' TipPodNaracka maps to "D", "P" or "F", and any other value sends an empty string. Errors are
    ''' caught and reported only as False, with no message, so callers must check the result;
    ''' NapraviDok rolls back on it.
    ''' </summary>
    Public Shared Function ZacuvajNarPodelnar(ByVal tipPodnar As TipPodNaracka, ByVal wDaliMat As String, ByVal wNarID As Integer, ByVal wNarIdPodnar As Integer, ByVal wNarIdOdKoja As Integer, ByVal sqlTrans As SqlTransaction) As Boolean
        Dim Uspeal As Boolean = True
        Dim sqlCom As New System.Data.SqlClient.SqlCommand
        Dim PomTipPodnar As String = ""
        Try
            With sqlCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                If Not sqlTrans Is Nothing Then
                    .Transaction = sqlTrans
                End If
                .CommandText = "sp_ZacuvajNarPodnar"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@NarID_Orig", wNarID))
                .Parameters.Add(New SqlParameter("@NarID_Podnar", wNarIdPodnar))
                If tipPodnar = TipPodNaracka.Dopolna Then
                    PomTipPodnar = "D"
                ElseIf tipPodnar = TipPodNaracka.Podelba Then
                    PomTipPodnar = "P"
                ElseIf tipPodnar = TipPodNaracka.Povratnica Then
                    PomTipPodnar = "F"
                End If
                ' @NarId_OdKoja is sent only when it differs from the original order id.
                If Not wNarIdOdKoja = wNarID Then
                    .Parameters.Add(New SqlParameter("@NarId_OdKoja", wNarIdOdKoja))
                End If
                .Parameters.Add(New SqlParameter("@TipPodNar", PomTipPodnar))
                .Parameters.Add(New SqlParameter("@DaliMat", wDaliMat))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            Uspeal = False
        End Try
        Return Uspeal
    End Function

    ''' <summary>
    ''' Closing always proceeds; the split mark is released first, without messages.
    ''' </summary>
    Protected Overrides Function MozeDaZatvoriForma() As Boolean
        OslobodiProcesPodelba(False)
        Return True
    End Function

    Public Shared Function IzmeniPodelenaNar(ByVal wNarID_Orig As Integer, ByVal wNarID_Podnar As Integer, ByVal wNarID_OdKoja As Integer, ByVal Aktiven As String, ByVal sqlTrans As SqlTransaction) As Boolean
        Dim sqlCom As New System.Data.SqlClient.SqlCommand
        Try
            With sqlCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniNarPodnar"
                If Not sqlTrans Is Nothing Then
                    .Transaction = sqlTrans
                End If
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@NarID_Orig", wNarID_Orig))
                .Parameters.Add(New SqlParameter("@NarID_Podnar", wNarID_Podnar))
                If wNarID_OdKoja > 0 Then
                    .Parameters.Add(New SqlParameter("@NarID_OdKoja", wNarID_OdKoja))
                End If
                .Parameters.Add(New SqlParameter("@Aktiven", Aktiven))
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The order counts as approved when sp_DaliOdobrenaNar returns at least one row with a
    ''' non-empty NarID. No rows, or an error (shown in a message box), means not approved.
    ''' </summary>
    Private Function DaliOdobrenaNaracka(ByVal wNarID As Integer) As Boolean
        Dim sqlDr As SqlClient.SqlDataReader
        Dim sqlCom As New System.Data.SqlClient.SqlCommand
        Dim wNarIDOdobr As String
        DaliOdobrenaNaracka = False
        Try
            With sqlCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DaliOdobrenaNar"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@NarID", wNarID))
                sqlDr = .ExecuteReader
            End With
            While sqlDr.Read
                wNarIDOdobr = Konv.ObjVoStr(sqlDr("NarID"))

                If Not wNarIDOdobr = "" Then
                    DaliOdobrenaNaracka = True
                End If
            End While
            sqlDr.Close()
        Catch ex As Exception
            ' The reader is closed inside its own Try, because it is still Nothing if
            ' ExecuteReader failed.
            Try
                sqlDr.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
            DaliOdobrenaNaracka = False
        End Try

    End Function

    ''' <summary>
    ''' The keys '+', '.' and space never reach the text. They set this column to the remaining
    ''' quantity from PritisnavPlus and move to the next row. The four handlers below do the same
    ''' for columns 2 to 5.
    ''' </summary>
    Private Sub txtNovaKolic1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNovaKolic1.KeyPress
        Dim pom As String

        pom = e.KeyChar
        If pom = "+" Or pom = "." Or pom = " " Then
            e.Handled = True
            txtNovaKolic1.Text = PritisnavPlus(1)
            lstStavki.OdiVoNarednaRedica()
        End If
    End Sub
    Private Sub txtNovaKolic2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNovaKolic2.KeyPress
        Dim pom As String

        pom = e.KeyChar
        If pom = "+" Or pom = "." Or pom = " " Then
            e.Handled = True
            txtNovaKolic2.Text = PritisnavPlus(2)
            lstStavki.OdiVoNarednaRedica()
        End If
    End Sub
    Private Sub txtNovaKolic3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNovaKolic3.KeyPress
        Dim pom As String

        pom = e.KeyChar
        If pom = "+" Or pom = "." Or pom = " " Then
            e.Handled = True
            txtNovaKolic3.Text = PritisnavPlus(3)
            lstStavki.OdiVoNarednaRedica()
        End If
    End Sub
    Private Sub txtNovaKolic4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNovaKolic4.KeyPress
        Dim pom As String

        pom = e.KeyChar
        If pom = "+" Or pom = "." Or pom = " " Then
            e.Handled = True
            txtNovaKolic4.Text = PritisnavPlus(4)
            lstStavki.OdiVoNarednaRedica()
        End If
    End Sub
    Private Sub txtNovaKolic5_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNovaKolic5.KeyPress
        Dim pom As String

        pom = e.KeyChar
        If pom = "+" Or pom = "." Or pom = " " Then
            e.Handled = True
            txtNovaKolic5.Text = PritisnavPlus(5)
            lstStavki.OdiVoNarednaRedica()
        End If
    End Sub

    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Also runs from ZemiPodatoci when a load is refused. It clears the grid to one empty row,
    ''' unlocks and clears the key fields, and releases the split mark, reporting a failure. Both
    ''' order objects are then emptied.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        OvozmoziKontroli(True)
        OslobodiProcesPodelba(True)
        MojNarac.Odnovo()
        MojNaracDev.Odnovo()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Releases the split mark on whichever order is loaded: MojNarac when it has a NarID,
    ''' otherwise MojNaracDev. Kazi decides whether a failure is reported to the user.
    ''' </summary>
    Private Sub OslobodiProcesPodelba(ByVal Kazi As Boolean)
        If Not MojNarac Is Nothing AndAlso MojNarac.NarID > 0 Then
            If MojNarac.NarID > 0 Then
                If Not UnvNarForm.OslobodiProcesPodelbaNaracka(MojNarac.NarID) Then
                    If Kazi = True Then Msg.Por("nar-brsPodel-ne")
                End If
            End If
        ElseIf Not MojNaracDev Is Nothing Then
            If MojNaracDev.MojaBazaNarac.NarID > 0 Then
                If Not UnvNarForm.OslobodiProcesPodelbaNaracka(MojNaracDev.MojaBazaNarac.NarID) Then
                    If Kazi = True Then Msg.Por("nar-brsPodel-ne")
                End If
            End If
        End If
    End Sub
End Class
