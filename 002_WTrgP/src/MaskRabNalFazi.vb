' Edits one record held in MojRabNalFazi: five header code and date fields plus a grid of item
' rows with sifart, boja, vel and kolic columns. Values flow from the object to the controls when
' it raises DodeliOdObj, and back one field at a time through the header Validated handlers. Grid
' rows reach the object only when the base class calls DrugoProveriAkc. NacrtajEkran builds the
' grid once through OtvoriLista, which also attaches the Enter and KeyDown handlers. Those
' handlers keep bGridAktiven current, and that flag gates the F4 and F7 shortcuts and the preview.
Imports ADODB
Imports tables = System.Collections.Hashtable
Imports System.Math
Imports System.Drawing.Text.TextRenderingHint
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.ControlChars

Partial Public Class MaskRabNalFazi
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Not a constant because both constructors may add 200 to it. OtvoriLista sizes the grid and
    ''' panel from its value at the time it runs.
    ''' </summary>
    Private SirinaForma As Integer = 840

    Private Const VisinaForma As Integer = 620

    ''' <summary>
    ''' Shared with txtSifOE, the only lookup box given an error provider. NacrtajEkran attaches it
    ''' to this form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' True while focus is in a grid editor (set by Pole_Enter1) and false after a header field is
    ''' entered (Pole_Enter).
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Dim resMat As ResN = ResNasi.ResMatDaj

    Private bPakuvFormat As String
    Private KonfSirPakuv As Integer = 50
    Private bTekFaktor2 As Decimal = 0
    Private lblSifOE As New Label
    Private lblImeOrg As New Label
    Private lblBrRabNal As New Label
    Private lblDatDok As New Label
    Private lblDatZatv As New Label
    Private lblOpis As New Label
    Private lblZabel As New Label
    Private lblDatOcekZatv As New Label
    Private lblSemaFix As New Label
    Private lblSemaSurovGotov As New Label
    Private lblSemaSurovGotovOpis As New Label

    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtBrRabNal As New NumTextBox(True)

    Private lblSifra_Faza As New Label
    Private lblImeFaza As New Label
    Private WithEvents txtSifra_Faza As New TugaSifra("Fazi", 6, lblImeFaza, Nothing)

    Private WithEvents txtDatDok As New DatumTextBox
    Private lblSifSmena As New Label
    Private lblImeSmena As New Label
    Private WithEvents txtSifSmena As New TugaSifra("Smeni", 3, lblImeSmena, Nothing)
    Private grboxOsn As New GroupBox
    Private grboxDrugo As New GroupBox
    ''' <summary>
    ''' These editors are hosted by the grid columns registered in OtvoriLista and are added to
    ''' pnlStavki rather than to the group boxes.
    ''' </summary>
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)

    Private lblImeBoja As New OpstTextBox
    Private lblImeVel As New OpstTextBox

    Private WithEvents txtSifBoja As New TugaSifra("Boja", 4, lblImeBoja, Nothing)
    Private WithEvents txtSifVel As New TugaSifra("Velicina", 4, lblImeVel, Nothing)

    Private WithEvents txtKolic As New NumTextBox

    Private grboxDodStavki As New GroupBox

    ''' <summary>
    ''' Working copy of the item array: DodeliMatStavki fills it from the object, and ProveriStavki
    ''' rebuilds it from the grid and hands it back.
    ''' </summary>
    Private RabNalFaziStavki() As BazaRabNalFazi.RabNalFaziStavki

    Public WithEvents MojRabNalFazi As BazaRabNalFazi

    Private pnlStavki As New Panel

#Region "Konstruktori"
    Public Sub New(ByVal LokObj As BazaRabNalFazi, ByVal AktMoznost As String)

        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        CistNov(LokObj)

        ' The same DaliPelveLin flag makes txtSifArt_Izlez also compare boja and vel when it looks
        ' for repeated articles.
        If TekParam.DaliPelveLin = "D" Then
            SirinaForma = SirinaForma + 200
        End If

    End Sub

    ''' <summary>
    ''' Behaves like the first constructor except that it also sets IgnResServicePack to True.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaRabNalFazi, ByVal AktMoznost As String, ByVal wSifOeRabN As String, _
                       ByVal wBrojRabN As String, ByVal wPovikanOdForm As Form)

        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        IgnResServicePack = True

        CistNov(LokObj)

        If TekParam.DaliPelveLin = "D" Then
            SirinaForma = SirinaForma + 200
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Assigning to the WithEvents field connects MojRabNal_DodeliOdObj to the new object's
    ''' DodeliOdObj event.
    ''' </summary>
    Private Sub CistNov(ByVal LokObj As BazaRabNalFazi)

        MojRabNalFazi = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()

        Dim toolTip As New ToolTip
        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("p-OE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPole("m-brnal", 6, lblBrRabNal, txtBrRabNal)
        ZavrsiGroup(600)

        NovGroup(grboxDrugo)

        DodPoleOpis("m-sifFaza", 3, lblSifra_Faza, txtSifra_Faza, lblImeFaza, 10)
        DodPole("m-dat-otv", 8, lblDatDok, txtDatDok)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("m-sifSmena"), 3, lblSifSmena, txtSifSmena, lblImeSmena, 10)

        ZavrsiGroup(600)

        ' OtvoriLista fills pnlStavki with the grid and its editors and sets the panel's location
        ' and size, so the panel is added only afterwards.
        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)

        ' DelOdKluc is set on the five header fields only, not on the grid editors.
        txtSifOE.DelOdKluc = True
        txtBrRabNal.DelOdKluc = True
        txtSifra_Faza.DelOdKluc = True
        txtSifSmena.DelOdKluc = True
        txtDatDok.DelOdKluc = True

    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifOE
    End Sub

    ''' <summary>
    ''' Resets the object, then calls the DodeliOdObj handler directly so the controls show the
    ''' reset values. Focus moves to txtSifOE only if it can take focus.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojRabNalFazi.Odnovo()
        MojRabNal_DodeliOdObj()

        If txtSifOE.Visible And txtSifOE.Enabled Then
            ActiveControl = txtSifOE
        End If

    End Sub
#End Region

#Region "Vo lista"

    ''' <summary>
    ''' Sifra_Smena and Sifra_Faza go through Konv.ObjVoStr here; their Validated handlers convert
    ''' them back with Konv.
    ''' </summary>
    Private Sub MojRabNal_DodeliOdObj() Handles MojRabNalFazi.DodeliOdObj
        With MojRabNalFazi
            txtSifOE.Text = .Sifra_Oe
            txtBrRabNal.Text = .BrojRabN
            txtDatDok.Value = .Datum_Dok
            txtSifSmena.Text = Konv.ObjVoStr(.Sifra_Smena)
            txtSifra_Faza.Text = Konv.ObjVoStr(.Sifra_Faza)
        End With
        DodeliMatStavki()
    End Sub

    ''' <summary>
    ''' UBound gives the last index, so Redovi + 1 elements are copied. An empty array (UBound -1)
    ''' leaves the grid with only the trailing blank row. Rows with an empty StSifra_Art are not
    ''' shown: an array of three whose middle entry has no article produces two filled grid rows
    ''' plus the blank one.
    ''' </summary>
    Private Sub DodeliMatStavki()

        Dim Redovi, i, j As Integer
        Dim RedRow() As String
        Dim sQuery As String = ""

        'Utvrduvanje na BrojRedica
        With MojRabNalFazi
            Redovi = UBound(.RabNalFaziStav)
            ReDim Me.RabNalFaziStavki(Redovi)
            Array.Copy(.RabNalFaziStav, RabNalFaziStavki, Redovi + 1)
        End With

        With lstStavki

            .PocniCrtanje()
            .BrisiLista()

            For i = 0 To Redovi
                j = i
                If Me.RabNalFaziStavki(j).StSifra_Art <> "" Then
                    RedRow = New String() {Me.RabNalFaziStavki(j).StSifra_Art, _
                                            Me.RabNalFaziStavki(j).StImeArt, _
                                            Me.RabNalFaziStavki(j).StSifra_Boja, _
                                            Me.RabNalFaziStavki(j).StImeBoja, _
                                            Me.RabNalFaziStavki(j).StSifra_Velic, _
                                            Me.RabNalFaziStavki(j).StImeVelic, _
                                            Me.RabNalFaziStavki(j).StKolic.ToString}

                    .DodajRedica(RedRow)

                End If
            Next
            ' Adds the trailing blank row that the user types new items into.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

    End Sub

#End Region

#Region "Defaultni Meni"

    Protected Overrides Function DefMeniLevo() As String()

        Dim MeniLevo() As String = _
        {"a-otv-rabnal", "a-zpand", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", "a-pec_rabnal", "a-potr_sur", _
              "-", "a-sostav", "a-pr_sostav", "a-semi_fix", "a-proizv_votek", "h-F12", "h-MF7", "h-MF6", "h-MF4"}

        Return MeniLevo

    End Function
#End Region

#Region "Validacija"

    ''' <summary>
    ''' Each header field is written back to the object as soon as it validates, so the object
    ''' tracks the controls without waiting for a save.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojRabNalFazi.Sifra_Oe = txtSifOE.Text
    End Sub

    Private Sub txtBrRabNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRabNal.Validated
        ' The number is trimmed before storing, while Sifra_Oe is stored as typed.
        MojRabNalFazi.BrojRabN = txtBrRabNal.Text.Trim
    End Sub

    Private Sub txtSifra_Faza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Faza.Validated
        MojRabNalFazi.Sifra_Faza = Konv.ObjVoInt(txtSifra_Faza.Text)
    End Sub

    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojRabNalFazi.Datum_Dok = txtDatDok.Value
    End Sub

    Private Sub txtSifSmena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifSmena.Validated
        MojRabNalFazi.Sifra_Smena = Konv.TxtVoInt(txtSifSmena.Text)
    End Sub

#End Region

#Region "Pecatenje"

    ''' <summary>
    ''' On an ArithmeticException the same report call is made once more. An exception from that
    ''' retry is raised inside the Catch block, so it is not handled by the next Catch and
    ''' propagates. Any other exception is shown in a message box. The document number comes from
    ''' the object, while the other arguments are read from the controls.
    ''' </summary>
    Protected Overloads Overrides Sub PecatiTekObjekt()

        Try
            IzvMater.PregRabNalPoFazi("E", txtSifOE.Text, MojRabNalFazi.BrojRabN, txtDatDok.Value.ToString, txtSifra_Faza.Text)
        Catch sm As ArithmeticException
            IzvMater.PregRabNalPoFazi("E", txtSifOE.Text, MojRabNalFazi.BrojRabN, txtDatDok.Value.ToString, txtSifra_Faza.Text)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
        End Try

    End Sub

#End Region

#Region "Kreiranje na lstAv"

    ''' <summary>
    ''' Builds the grid with 12-point fonts. lblImeVel uses the editing font while lblImeBoja uses
    ''' the text font. When P_KirLatImeArt is "L", txtImeArt switches to the number font family at
    ''' the same size.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)

        Dim Fonta As Integer = 12

        Dim fontNum As New Font(TekProm.fontTekNum, Fonta)
        Dim fontTxt As New Font(TekProm.fontTek, Fonta)
        Dim FontEd As New Font(TekProm.fontTekNum, Fonta)


        With Me.txtSifArt

            .VoForma = Me
            .Font = FontEd

        End With


        Me.txtImeArt.Font = fontTxt

        Me.txtKolic.Font = FontEd

        Me.txtSifBoja.Font = FontEd
        Me.lblImeBoja.Font = fontTxt

        Me.txtSifVel.Font = FontEd
        Me.lblImeVel.Font = FontEd

        If TekParam.P_KirLatImeArt = "L" Then
            Me.txtImeArt.Font = New Font(TekProm.fontTekNum, Me.txtImeArt.Font.Size)
        End If

        Dim VisinaList As Integer = 300

        ' With SirinaForma at 840, the grid is 815 wide and 300 high, inside an 820-wide panel
        ' placed at y = 200.
        lstStavki = New NasLstEd(resTek.GetStrRob("meni-art"), 0, 0, SirinaForma - 25, VisinaList, Nothing, True, fontNum, fontTxt)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki

            .PocniCrtanje()
            .SpecFontKoloni = True

            ' Column keys such as "sifart", "boja", "vel" and "kolic" are read through Pole and
            ' Stavi throughout the form, so renaming one breaks those lookups. Only sifart and
            ' boja get exit callbacks.
            .DodajKolona("sifart", resTek.GetStrRob("m-sifart"), txtSifArt, 70, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 290, True, Nothing)
            .DodajKolona("boja", resTek.GetStrRob("boja"), txtSifBoja, 85, False, AddressOf txtSifBoja_Izlez)
            .DodajKolona("imeboja", resTek.GetStrRob("m-ime"), lblImeBoja, 150, True, Nothing)
            .DodajKolona("vel", resTek.GetStrRob("m-velicina"), txtSifVel, 85, False, Nothing)
            .DodajKolona("imevel", resTek.GetStrRob("m-ime"), lblImeVel, 150, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 100, False, Nothing)

            .DodajRedica()

            .ZavrsiCrtanje()

            ' The row-change callback OdiVoNovRed always returns True.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))


            ' The Enter and KeyDown handlers are attached here, once the grid editors exist.
            ' Calling DodajHandleriGlavni again would attach every handler a second time.
            DodajHandleriGlavni()

            'Priklucuvanje
            .Pocni()

        End With


        ' The editors are placed in the same panel as the grid that positions them over its cells.
        VoPanel.Controls.AddRange(New Control() {Me.lstStavki, txtSifArt, Me.txtImeArt, txtSifBoja, Me.lblImeBoja, Me.txtSifVel, _
                                                 Me.lblImeVel, Me.txtKolic})
        Dim Y As Integer = 200
        Dim VisinaPanel As Integer = 300


        VoPanel.Location = New Point(0, Y)
        VoPanel.Size = New Size(Me.SirinaForma - 20, VisinaPanel)
    End Sub
#End Region

#Region "GridKontroli"

    ''' <summary>
    ''' Runs when the boja cell is left and always returns True. It only acts when the phase code
    ''' converts to 1 or less, and when no other row already has the same trimmed article and the
    ''' same boja. If the article has a size scale, the first size goes into the current row. When
    ''' further rows exist and the next one has no article, each remaining size fills the following
    ''' rows in turn. For example, a three-size scale at row 4 with row 5 empty puts size 0 in row 4
    ''' and sizes 1 and 2 in rows 5 and 6.
    ''' </summary>
    Private Function txtSifBoja_Izlez() As Boolean
        Dim wSifArt As String = txtSifArt.Text
        Dim wSifBoja As String = txtSifBoja.Text
        Dim i As Integer

        Dim SifFaza As Integer = Konv.TxtVoInt(txtSifra_Faza.Text)
        If SifFaza > 1 Then Return True

        Dim ProdKart As BazaArtikl

        Dim ProdObjR As Greski
        Dim bIstiArt As Boolean = True

        For i = 1 To lstStavki.BrojNaRedici
            ' OTkako napravil posledna niza prasuvam dali ima ist art na drgo mesto na lista
            If lstStavki.TekovnaRedica <> i AndAlso lstStavki.Pole("sifart", i).Trim <> "" AndAlso lstStavki.Pole("sifart", i).Trim = wSifArt AndAlso lstStavki.Pole("boja", i) = wSifBoja Then
                bIstiArt = False
                Exit For
            End If
        Next

        If bIstiArt = False Then
            Return True
        End If

        ProdKart = New BazaArtikl
        With ProdKart
            If .Podigni(wSifArt, PodigniOpcii.Postoecki, ProdObjR) = True Then
                If .Sifra_VelSkala <> "" Then
                    Dim VelSkala As New BazaVelicSkala()
                    Dim arrVelSkala() As BazaVelicSkala.StVelicSkalaStav
                    If VelSkala.Podigni(.Sifra_VelSkala, PodigniOpcii.Postoecki, ProdObjR) Then
                        arrVelSkala = VelSkala.StavkiVelicSkala
                    End If
                    ' arrVelSkala stays Nothing when the scale fails to load, so nothing is
                    ' filled.
                    If arrVelSkala Is Nothing = False Then
                        txtSifVel.Text = arrVelSkala(0).Sfra_Velic.ToString
                        lblImeVel.Text = arrVelSkala(0).ImeVelic

                        ' On the last row only the first size is used, and one blank row is
                        ' appended.
                        If lstStavki.TekovnaRedica = lstStavki.BrojNaRedici Then
                            lstStavki.DodajRedica()
                        Else

                            Dim NextSifart As String = lstStavki.Pole("sifart", lstStavki.TekovnaRedica + 1).Trim

                            If NextSifart = "" Then
                                For i = 1 To UBound(arrVelSkala)
                                    lstStavki.Stavi("sifart", lstStavki.TekovnaRedica + i, wSifArt)
                                    lstStavki.Stavi("imeart", lstStavki.TekovnaRedica + i, Me.txtImeArt.Text)
                                    lstStavki.Stavi("boja", lstStavki.TekovnaRedica + i, wSifBoja)
                                    lstStavki.Stavi("imeboja", lstStavki.TekovnaRedica + i, Me.lblImeBoja.Text)
                                    lstStavki.Stavi("vel", lstStavki.TekovnaRedica + i, arrVelSkala(i).Sfra_Velic.ToString)
                                    lstStavki.Stavi("imevel", lstStavki.TekovnaRedica + i, arrVelSkala(i).ImeVelic)
                                    lstStavki.DodajRedica()
                                Next
                            End If

                        End If

                    End If
                End If
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Only warns and never blocks, since it returns True in every case. The search starts at row 1
    ''' and reports the first match other than the current row.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean

        Dim KadeDupla As Integer

        If TekParam.DaliPelveLin = "D" Then
            If ProvIstiArtPelveLin(txtSifArt.Text.Trim, txtSifBoja.Text, txtSifVel.Text, lstStavki.TekovnaRedica, KadeDupla, 1) = True Then
                MsgBox("Artiklot go ima na poveke stavki: " & txtSifArt.Text & ": Linija " & KadeDupla.ToString)
            End If
        Else
            If ProvIstiArt(txtSifArt.Text.Trim, lstStavki.TekovnaRedica, KadeDupla, 1) = True Then
                MsgBox("Artiklot go ima na poveke stavki: " & txtSifArt.Text & ": Linija " & KadeDupla.ToString)
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns False for an empty article. The caller trims wSifArt but the grid values are
    ''' compared untrimmed. For example, if rows 2 and 5 both hold article A1 with equal boja and
    ''' vel and the current row is 5, KadeDupla becomes 2.
    ''' </summary>
    Private Function ProvIstiArtPelveLin(ByVal wSifArt As String, ByVal wBoja As String, ByVal wVel As String, ByVal NaKojaRedica As Integer, _
                                        ByRef KadeDupla As Integer, ByVal PocniOdRedica As Integer) As Boolean
        If wSifArt = "" Then
            Return False
        End If
        Dim iRed As Integer
        Dim tmpSifArt, tmpBoja, tmpVel As String

        With lstStavki

            For iRed = PocniOdRedica To .BrojNaRedici

                tmpSifArt = .Pole("sifart", iRed)
                tmpBoja = .Pole("boja", iRed)
                tmpVel = .Pole("vel", iRed)

                If tmpSifArt = wSifArt AndAlso _
                     iRed <> NaKojaRedica AndAlso _
                           wBoja = tmpBoja AndAlso _
                                wVel = tmpVel _
                                Then
                    KadeDupla = iRed
                    Return True
                End If

            Next
        End With

        Return False

    End Function

    ''' <summary>
    ''' Compares the article column only. KadeDupla is left unchanged when no match is found.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, _
                                        ByRef KadeDupla As Integer, ByVal PocniOdRedica As Integer) As Boolean
        If wSifArt = "" Then
            Return False
        End If
        Dim iRed As Integer

        With lstStavki

            For iRed = PocniOdRedica To .BrojNaRedici
                If .Pole("sifart", iRed) = wSifArt AndAlso iRed <> NaKojaRedica Then
                    KadeDupla = iRed
                    Return True
                End If
            Next
        End With

        Return False

    End Function

#End Region

#Region "Brzi Kopcinja"

    ''' <summary>
    ''' Handles the form's KeyDown. F4 without Alt and F7 without Alt act only while the grid is
    ''' active, but the key is marked handled either way. F5 opens the row chooser, and Alt+F7 opens
    ''' the stock report.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then

            If bGridAktiven = True Then
                PrikKartica(sender, Nothing)
            End If
            e.Handled = True

        ElseIf e.KeyCode = Keys.F5 Then

            OdiNaStavka(Nothing, Nothing)
            e.Handled = True

        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt Then

            PrikZaliha(Nothing, Nothing)
            e.Handled = True

        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt = False Then

            If bGridAktiven = True Then
                PrikSiteOeZaliha(sender, Nothing)
            End If
            e.Handled = True

        End If

    End Sub

#Region "Odi na red"
    ''' <summary>
    ''' The backward scan finds the last row with an article, or ends at 0 when every row is empty,
    ''' and that value is shown in the prompt. The accepted range is checked against the full row
    ''' count instead. For example, with 10 rows and row 7 the last filled one, the prompt shows "(1
    ''' - 7)", but 9 is still accepted.
    ''' </summary>
    Private Sub OdiNaStavka(ByVal sender As Object, ByVal e As EventArgs)

        Dim PoslSlobRed As Integer
        PoslSlobRed = lstStavki.BrojNaRedici
        Dim j As Integer

        For j = PoslSlobRed To 1 Step -1
            If lstStavki.Pole("sifart", j).Trim <> "" Then
                Exit For
            End If
        Next

        PoslSlobRed = j


        Dim NaRed As Integer
        Dim bVmetniRed As String = "N"

        If Izbor.Opcii("prebaraj", "odi-na-stavka", _
                                        NaRed, "(1 - " & PoslSlobRed.ToString & ")", _
                                        "cmd-vmetni-red", bVmetniRed) Then

            If NaRed > 0 AndAlso NaRed <= lstStavki.BrojNaRedici Then
                ' When the user answers "D", a row is inserted at the chosen position before
                ' moving to its sifart cell.
                If bVmetniRed.ToUpper = "D" Then
                    lstStavki.InsertRedica(NaRed)
                    lstStavki.OsveziOdLista()
                End If
                lstStavki.OdiNaRedicaKolona(NaRed, "sifart")
            Else
                MsgBox("Nepostoecki reden broj")
            End If
        End If

    End Sub

#End Region

#Region "Kartica na artikal"

    ''' <summary>
    ''' Asks for the OrgEd code, prefilled from the header, and falls back to the header code if the
    ''' answer is blank. The report type is "G" when EkranDef is "D" and "E" otherwise. The article
    ''' comes from the current grid editor.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As EventArgs)

        Dim SifOE As String

        SifOE = txtSifOE.Text.Trim

        If Izbor.Opcii("KartArt", "OrgEd", SifOE, "OrgEd", 3) Then

            If SifOE.Trim = "" Then SifOE = txtSifOE.Text.Trim
            Dim TipIzved As String

            If TekParam.EkranDef = "D" Then
                TipIzved = "G"

            Else
                TipIzved = "E"
            End If

            IzvMater.KarticaArt(TipIzved, SifOE, txtSifArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)

        End If

    End Sub

#End Region

#Region "ZalihaPrikaz"

    ''' <summary>
    ''' Beeps and does nothing when the current grid article is empty. The dialog is disposed by
    ''' Using when it closes.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As EventArgs)

        Dim SifArt, ImeArt As String
        SifArt = txtSifArt.Text.Trim
        If SifArt = "" Then
            Beep()
            Exit Sub
        End If

        ImeArt = txtImeArt.Text.Trim

        Using ZalSiteOe As New PrikZalSiteOe(SifArt, ImeArt)
            ZalSiteOe.ShowDialog()
        End Using


    End Sub

#End Region


#End Region

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean


        Return True
    End Function

#Region "handleri"

    ''' <summary>
    ''' Header fields mark the grid inactive on Enter, and grid editors mark it active. Only the
    ''' grid editors get the Escape handler.
    ''' </summary>
    Private Sub DodajHandleriGlavni()

        'Field enter
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtBrRabNal.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifSmena.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Faza.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1


        AddHandler Me.txtSifBoja.Enter, AddressOf Pole_Enter1


        AddHandler Me.txtSifVel.Enter, AddressOf Pole_Enter1

        'KeyDown event

        AddHandler Me.txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler Me.txtImeArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler Me.txtKolic.KeyDown, AddressOf Pole_KeyDown

        AddHandler Me.txtSifBoja.KeyDown, AddressOf Pole_KeyDown

        AddHandler Me.txtSifVel.KeyDown, AddressOf Pole_KeyDown

    End Sub

#End Region


#Region "Handler na Keydown"

    ''' <summary>
    ''' Escape returns the grid to its sifart cell and moves focus to txtDatDok. Entering that
    ''' header field then clears bGridAktiven through Pole_Enter.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Pritisnat ESC
        If e.KeyValue = Keys.Escape Then
            lstStavki.VratiSeVoKelija("sifart")
            ActiveControl = txtDatDok
        End If
    End Sub

#End Region

#Region "Handler zauzemanje selektirano"

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

#End Region

#Region "Zacistuvanje"

#Region "Proveri Eleme"

    ''' <summary>
    ''' ProveriStavki always returns True, so this check never rejects the record. Its effect is
    ''' copying the grid rows into the object.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Grid rows are numbered from 1 and are packed into the array from index 0. Rows with an empty
    ''' article or a zero quantity are dropped, and only codes and quantity are stored. For example,
    ''' with four rows where row 2 has no article and row 3 has a quantity of 0, the array ends up
    ''' with two entries taken from rows 1 and 4. When no row qualifies, PosBroj stays -1 and the
    ''' array becomes empty.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim lRedovi, i, PosBroj As Integer
        Dim tSifArt As String
        Dim tKolic As Decimal

        lRedovi = lstStavki.BrojNaRedici
        ReDim Me.RabNalFaziStavki(-1)

        If lRedovi > 0 Then
            ReDim Me.RabNalFaziStavki(lRedovi)
            PosBroj = -1
            For i = 0 To lRedovi - 1
                tSifArt = lstStavki.Pole("sifart", i + 1).Trim
                tKolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i + 1))
                If tSifArt <> "" AndAlso tKolic <> 0 Then
                    PosBroj = PosBroj + 1
                    Me.RabNalFaziStavki(PosBroj).StSifra_Art = tSifArt
                    Me.RabNalFaziStavki(PosBroj).StSifra_Boja = lstStavki.Pole("boja", i + 1)
                    Me.RabNalFaziStavki(PosBroj).StSifra_Velic = lstStavki.Pole("vel", i + 1)
                    Me.RabNalFaziStavki(PosBroj).StKolic = tKolic
                End If
            Next

            ReDim Preserve Me.RabNalFaziStavki(PosBroj)
        End If

        MojRabNalFazi.RabNalFaziStav = RabNalFaziStavki
        Return True

    End Function

#End Region

#End Region

#Region "PrikaziZaliha"
    ''' <summary>
    ''' Preview is refused while focus is in a grid editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Ne mozi preview shortcat dokolku grid nema selektirano
        If bGridAktiven Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Only the header code varies between calls. Every other argument to the stock report is
    ''' fixed.
    ''' </summary>
    Private Sub PrikZaliha(ByVal sender As System.Object, ByVal e As System.EventArgs)

        IzvMater.ZalihaTek("E", txtSifOE.Text.Trim, "", "", "", "", "", "", Podreduvanje.PoSifra, KojaZaliha.NeNula, DaNe.Da, DaNe.Ne, _
                           "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, KojaCena.Osnovna, DaNe.Ne, DaNe.Da, DaNe.Ne, "6", DaNe.Da, _
                           "", "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, GrupirajPo.PoNisto, _
                           "", "", "", "", "", "", "", DaNe.Ne, "", "", "", "", "")

    End Sub
#End Region

End Class
