' Loads an existing document from three numeric key fields, shows its partner, total and date, and
' on confirmation creates a new document of the counter type named on the original's document
' type. Validating a key field calls PodigniDok to display the document. IzvrsiObrabotka loads it
' again, resolves the counter type and passes control to CistoStorno. CistoStorno builds a copy
' and then either hands it to StornirajProizvodstvo, when an open linked work order exists, or
' saves it in one transaction with a link record and an optional extra document from
' NapraviDokrPoProd. A successful save is offered for printing through ProbajPecati and can also
' be posted to finance, closing the original's open balance. Two settings read when the form is
' created decide whether the warehouse checkbox is shown and whether the extra document is built.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient

Public Class ObrStorno
    Inherits WTrgP.ObrOpst

    Private bGridAktiven As Boolean = False
    Protected PorakaCekajPredl As JaviPor

    ''' <summary>
    ''' Read and trimmed once per form instance. Only the exact value "D" places the warehouse
    ''' checkbox in NacrtajEkran and pre-checks it in DrugoLoad.
    ''' </summary>
    Dim WHMStornoDok As String = TekParam.ZemiStr("WHMStornoDok").Trim
    ''' <summary>
    ''' Not trimmed, so it must be exactly "D". CistoStorno checks it together with the original's
    ''' document code "192" before building the extra document.
    ''' </summary>
    Private ObrStornoNaprDokPoProd As String = TekParam.ZemiStr("ObrStornoNaprDokPoProd")
    ''' <summary>
    ''' The base class receives an empty string as its first argument, and InitializeComponent runs
    ''' only after the base constructor has finished.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' These three overrides answer the base form's queries: an empty title for the process, no
    ''' extra options, and a cancel action that is available.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Controls are stacked in the order they are added, so moving a DodPole call moves the field
    ''' on screen. NadoluTekMe(0.3) adds a small gap between the key group, the loaded-data group
    ''' and the input group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        DodLabelaMe("form-storno-dok", lblObjasni)
        lblObjasni.Height = 100
        DodPoleOpisMe("p-OE", 3, lblSifOe, txtSifOe, lblImeOe, 30)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleMe("m-brdok", 8, lblBrDok, txtBrDok)

        NadoluTekMe(0.3)

        DodPoleMe("komint", 35, lblKomint, lblOpisKomint)
        DodPoleMe("m-iznos", 15, lblIznos, lblOpisIznos)
        DodPoleMe("datum", 8, lblDatum, txtOpisDatum)
        DodPoleMeDesno("datum-storno", 8, lblNovDatum, txtNovDatum)

        NadoluTekMe(0.3)

        DodPoleMe("m-opis", 15, lblEksteren, txtEksteren)
        DodPoleMe("p-zabel", 30, lblZabel, txtZabel)
        DodPoleMe("m-stornofindok", 1, lblStornoFinDok, chStornoFinDok)
        ' The checkbox control exists even when it is not placed here, because DrugoLoad and
        ' NaknPoPotv set it and CistoStorno reads its Checked state whatever the setting.
        If WHMStornoDok = "D" Then DodPoleMeDesno("m-stornoWHMdok", 1, lblStornoMagDokument, chStornoMagDokument)

    End Sub
    ''' <summary>
    ''' Widens the form by 180 so the fields added with DodPoleMeDesno fit. The counter document's
    ''' date defaults to today. The original date field stays disabled because it only displays the
    ''' loaded value.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Width += 180

        txtNovDatum.Value = Date.Today

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        txtOpisDatum.Enabled = False
        chStornoFinDok.Text = resTek.GetStrRob("m-stornofindok")
        chStornoMagDokument.Text = resTek.GetStrRob("m-stornoWHMdok")
        If WHMStornoDok = "D" Then chStornoMagDokument.Checked = True
        DefKontrola()
    End Sub

    ''' <summary>
    ''' Runs after a confirmation and clears the key and input fields for the next document. The
    ''' warehouse checkbox is cleared whatever WHMStornoDok says, so the pre-check from DrugoLoad
    ''' lasts only until the first confirmation. chStornoFinDok keeps its state.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        txtSifOe.Text = ""
        lblImeOe.Text = ""
        txtSifDok.Text = ""
        lblImeDok.Text = ""
        txtBrDok.Text = ""

        lblOpisKomint.Text = ""
        lblOpisIznos.Text = ""
        txtEksteren.Text = ""
        txtZabel.Text = ""

        txtNovDatum.Value = Date.Today

        chStornoMagDokument.Checked = False
    End Sub
    Private Sub DefKontrola()
        Me.ActiveControl = txtSifOe
    End Sub
    ''' <summary>
    ''' The left menu gets one entry, the separator text "-".
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim niza() As String
        Dim vr(0) As String
        vr(0) = "-"
        niza = vr
        Return niza
    End Function
    ''' <summary>
    ''' Any keystroke in one of the three key fields clears the message line, so an earlier result
    ''' or error does not stay beside a different key.
    ''' </summary>
    Private Sub Me_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles txtBrDok.KeyPress, txtSifDok.KeyPress, txtSifOe.KeyPress
        TekstPoraki.Text = ""
    End Sub
    ''' <summary>
    ''' PodigniDok with False first fills txtEksteren with the document's own external number. On
    ''' success that text is then replaced with "Po dok: " and the formatted key of the original,
    ''' which becomes the default external reference of the counter document.
    ''' </summary>
    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtSifOe.Validated, txtSifDok.Validated, txtBrDok.Validated
        Dim MojDokr As BazaDokr
        If PodigniDok(MojDokr, False) Then
            txtEksteren.Text = "Po dok: " & UnvFormat.OeDokBroj(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok)
        End If
    End Sub
    ''' <summary>
    ''' Clears only the loaded-data and input fields and leaves the key fields alone, so the user
    ''' can correct the key without retyping it.
    ''' </summary>
    Private Sub BlankoOpis()
        lblOpisKomint.Text = ""
        lblOpisIznos.Text = ""
        txtOpisDatum.Value = Date.Today
        txtOpisDatum.Enabled = False
        txtEksteren.Text = ""
        txtZabel.Text = ""
    End Sub
    ''' <summary>
    ''' Returns True only when all three key texts convert through Konv.TxtVoInt to a value above
    ''' zero and the document loads. On the early return MojDokr is left unassigned, and callers
    ''' must check the result before using it. The raw texts, not the converted numbers, are passed
    ''' to Podigni. IzvrsiObrab True keeps whatever the user typed into the external-number and
    ''' remark fields.
    ''' </summary>
    Private Function PodigniDok(ByRef MojDokr As BazaDokr, ByVal IzvrsiObrab As Boolean) As Boolean
        Dim JavlGreska As Greski
        Dim JavlGreskaKomint As Greski
        Dim wSifDok As String
        Dim wBrDok As String
        Dim nresult As Boolean
        Dim SifOe As String

        SifOe = txtSifOe.Text
        wSifDok = txtSifDok.Text
        wBrDok = txtBrDok.Text

        If Konv.TxtVoInt(SifOe) <= 0 OrElse _
            Konv.TxtVoInt(wSifDok) <= 0 OrElse _
            Konv.TxtVoInt(wBrDok) <= 0 Then
            BlankoOpis()
            Return False
        End If

        nresult = False

        MojDokr = New BazaDokr
        If MojDokr.Podigni(txtSifOe.Text, _
                         txtSifDok.Text, _
                         txtBrDok.Text, _
                         "", _
                         "", _
                         PodigniOpcii.Postoecki, _
                         JavlGreska) Then

            lblOpisKomint.Text = ""
            ' With no partner code the partner label stays empty. If the partner code does not
            ' load, only the code is shown instead of "code name".
            If MojDokr.Sifra_Kup <> "" Then
                Dim MojKomint As New BazaKomint
                If MojKomint.Podigni(MojDokr.Sifra_Kup, _
                                     PodigniOpcii.Postoecki, _
                                     JavlGreskaKomint) Then
                    lblOpisKomint.Text = MojDokr.Sifra_Kup & " " & MojKomint.ImeKup
                Else
                    lblOpisKomint.Text = MojDokr.Sifra_Kup
                End If
            End If
            ' The total is shown with a plain ToString, with no number formatting.
            lblOpisIznos.Text = MojDokr.Toc200.ToString
            txtOpisDatum.Value = MojDokr.Datum_dok
            txtOpisDatum.Enabled = False

            If Not IzvrsiObrab Then
                txtEksteren.Text = MojDokr.Identif_Br.Trim
                txtZabel.Text = MojDokr.Opis.Trim
            End If
            nresult = True
        Else
            BlankoOpis()
        End If

        Return nresult
    End Function

    ''' <summary>
    ''' Each check below writes a message and returns before anything is written, in this order: the
    ''' document loads, its type loads, the type names a counter code above zero, and that counter
    ''' type exists. TipDokStorno is loaded only to prove the code exists.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        DefKontrola()

        Dim MojDokr As BazaDokr
        Dim Greska, Greska2 As Greski
        Dim wSifOe As String
        Dim wSifDokOrig As String
        Dim wBrDok As String
        Dim MojTipDok, TipDokStorno As BazaTipDok
        Dim SifraDokStorno As String

        ' True is passed here so the external number and remark the user may have edited are not
        ' overwritten by the stored values.
        If Not PodigniDok(MojDokr, True) Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
            Exit Sub
        End If

        wSifOe = txtSifOe.Text
        wSifDokOrig = txtSifDok.Text
        wBrDok = txtBrDok.Text

        MojTipDok = New BazaTipDok
        If Not MojTipDok.Podigni(wSifDokOrig, _
                                 PodigniOpcii.Postoecki, _
                                 Greska) Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
            Exit Sub
        End If

        SifraDokStorno = MojTipDok.SifraDokStorno
        If Konv.TxtVoInt(SifraDokStorno) <= 0 Then
            TekstPoraki.Text = resTek.GetStrRob("nema-storno-dok") & ": " & SifraDokStorno
            Exit Sub
        End If

        TipDokStorno = New BazaTipDok
        If Not TipDokStorno.Podigni(SifraDokStorno, _
                                    PodigniOpcii.Postoecki, _
                                    Greska2) Then
            TekstPoraki.Text = resTek.GetStrRob("nema-storno-dok") & ": " & SifraDokStorno
            Exit Sub
        End If

        CistoStorno(MojDokr, SifraDokStorno, txtNovDatum.Value)
    End Sub
    ''' <summary>
    ''' Builds the counter document in memory first and touches the database only after the user
    ''' confirms. DaNe.Ne is passed to the confirmation together with the message key. Declining
    ''' leaves the form unchanged apart from the cleared message line.
    ''' </summary>
    Private Sub CistoStorno(ByVal MojDokrOrig As BazaDokr, _
                            ByVal wSifDokStorno As String, _
                            ByVal wNovDatum As Date)

        Dim JavlGreska As Greski
        Dim Greska2 As Greski
        Dim ZacuvajDokStav As BazaMagStavr.MagStavrStav()
        TekstPoraki.Text = ""

        If Not Msg.Norrelor("kreir-storno-dok", DaNe.Ne, True) Then
            Exit Sub
        End If

        Dim DokrPoProd As New BazaDokr
        Dim DokrMagStav As BazaDokr
        DokrMagStav = New BazaDokr
        With DokrMagStav
            ' Sifra_oe and Sifra_dok are assigned before SledenBroj is called. Keep that order
            ' when changing these lines.
            .ForsNov = True

            'Generira nov ID za nov dokument
            .Sifra_oe = MojDokrOrig.Sifra_oe
            .Sifra_dok = wSifDokStorno
            .Broj_dok = .SledenBroj()
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            'Zemam i stavki od orginaliot
            If TekParam.WHMNov10 = False OrElse (TekParam.WHMNov10 = True AndAlso chStornoMagDokument.Checked) Then
                If BazaMagStavr.UnvPodigniMagStavr(cn, MojDokrOrig.DokrID, ZacuvajDokStav) AndAlso ZacuvajDokStav.Length > 0 Then
                    MojDokrOrig.DokrMagStavr = ZacuvajDokStav
                    DokrMagStav.DokrAzMagStavr = "D"
                End If
            End If
            .KopirajOdDrugObj(MojDokrOrig, True, True, True, False, True, True, "D", True, True)

            .Sifra_Div = MojDokrOrig.Sifra_Div

            'Setiram storno
            Dim i As Int32
            Dim iBrStavr As Integer

            ' Each copied line takes the header's two price-basis flags. When the original's tax
            ' code is "C", STPOsnPren is also set to zero on every line.
            If Not .Stavki Is Nothing Then

                iBrStavr = .Stavki.Length

                For i = 0 To iBrStavr - 1
                    .Stavki(i).STDanDokCena = .DanDokCena
                    .Stavki(i).STDanMagCena = .DanMagCena
                    If MojDokrOrig.Kod_Danok = "C" Then
                        .Stavki(i).STPOsnPren = 0
                    End If
                Next

            End If

            ' The remark and external number come from the form, and the date comes from
            ' txtNovDatum. Kod_Danok is set again from the original after the copy, and then
            ' totals are recomputed so the header matches the changed lines.
            .Opis = txtZabel.Text.Trim
            .Identif_Br = txtEksteren.Text.Trim

            .Datum_dok = wNovDatum
            .Kod_Danok = MojDokrOrig.Kod_Danok
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)
        End With

        ' Becomes True only when the extra document was built. Later it decides whether that
        ' document is saved in the same transaction.
        Dim IzmenotoProizvodstvo As Boolean = False

        ' If building the extra document fails, the whole process stops here and nothing has been
        ' saved yet.
        If ObrStornoNaprDokPoProd = "D" AndAlso MojDokrOrig.Sifra_dok = "192" Then
            IzmenotoProizvodstvo = NapraviDokrPoProd(DokrPoProd, MojDokrOrig)
            If Not IzmenotoProizvodstvo Then Exit Sub
        End If

        ' Through short-circuit AndAlso, the work order is loaded only when the setting is "D" and
        ' the linked record for the original's five-part key loads. StornirajProizvodstvo runs
        ' only when the order loads and its DaliZatvoren is not "D". On that path DokrMagStav and
        ' DokrPoProd are dropped, and the financial posting below does not run.
        Dim DokRabNal As New WTrgP.BazaDokRabNal
        Dim RabNal As New WTrgP.BazaRabN
        If TekParam.ZemiStr("DaliStornoProizvodstvo") = "D" AndAlso DokRabNal.Podigni(MojDokrOrig.Sifra_oe, _
                                                                                MojDokrOrig.Sifra_dok, _
                                                                                MojDokrOrig.Broj_dok, _
                                                                                MojDokrOrig.Sifra_prim, _
                                                                                MojDokrOrig.Imadodatna, _
                                                                                PodigniOpcii.PostoiNepostoi, _
                                                                                JavlGreska) AndAlso _
            RabNal.PodigniSoID(DokRabNal.RabNalId, PodigniOpcii.PostoiNepostoi, JavlGreska) AndAlso _
            Not RabNal.DaliZatvoren = "D" Then
            StornirajProizvodstvo(DokRabNal, MojDokrOrig, wSifDokStorno, wNovDatum)
        Else

            ' The counter document, the optional extra document and the link between the
            ' original's DokrID and the new DokrID share one transaction. A False from any step
            ' skips the later steps, and Commit happens only when all three succeed. The link
            ' reads DokrMagStav.DokrID after Zacuvaj has run.
            Dim WriteSucces As Boolean = False
            Dim MyTransaction As SqlTransaction
            MyTransaction = cn.BeginTransaction
            Try
                WriteSucces = DokrMagStav.Zacuvaj(JavlGreska, MyTransaction)
                If IzmenotoProizvodstvo AndAlso WriteSucces Then
                    WriteSucces = DokrPoProd.Zacuvaj(JavlGreska, MyTransaction)
                End If
                If WriteSucces Then

                    WriteSucces = UnvStorno.DodajDokrStorno(MojDokrOrig.DokrID, _
                                                            DokrMagStav.DokrID, _
                                                            MyTransaction)
                End If

                If WriteSucces Then
                    MyTransaction.Commit()
                    TekstPoraki.Text = resTek.GetStrRob("m-vnesendok") & " " & _
                    UnvFormat.OeDokBroj(DokrMagStav.Sifra_oe, _
                                        DokrMagStav.Sifra_dok, _
                                        DokrMagStav.Broj_dok)
                    ' Printing comes after Commit, so an error while printing cannot undo the
                    ' saved document.
                    ProbajPecati(DokrMagStav)
                Else
                    MyTransaction.Rollback()
                    TekstPoraki.Text = resTek.GetStrRob("nevneseno")
                End If
            Catch ex As Exception
                WriteSucces = False
                Try
                    MyTransaction.Rollback()
                Catch ex2 As Exception
                End Try
                TekstPoraki.Text = resTek.GetStrRob("nevneseno") & ": " & ex.Message
            End Try

            ' Financial posting runs after the transaction and outside it, and only when the
            ' checkbox is ticked and the save succeeded. The new document's number and date are
            ' given as both ends of the range, so exactly this one document is posted.
            If chStornoFinDok.Checked Then
                If WriteSucces Then
                    obrKniz.AzurDokumenti(DokrMagStav.Sifra_oe, _
                                                     DokrMagStav.Sifra_dok, _
                                                     DokrMagStav.Broj_dok, _
                                                     DokrMagStav.Broj_dok, _
                                                     DokrMagStav.Datum_dok, _
                                                     DokrMagStav.Datum_dok, _
                                                     "", _
                                                     TekstPoraki, _
                                                     Nothing, _
                                                     "", False, False, 0, "", "")

                    ' The original's open balance is Dolzi minus PlatDolzi. Example: 1000 owed and
                    ' 400 paid gives 600. If the new total is -1000, then |600| <= 1000 and a
                    ' single closing line of 600 against the original's AnID is saved on the
                    ' counter document's financial record. A fully paid original gives 0 and
                    ' nothing is closed.
                    Dim StavkiZatv() As FinZatv = {}
                    Dim FinZatvore As BazaFinDok = New BazaFinDok
                    FinZatvore.Sifra_Dok = MojDokrOrig.Sifra_dok
                    If FinZatvore.Podigni(MojDokrOrig.Sifra_oe, _
                                          MojDokrOrig.Sifra_dok, _
                                          MojDokrOrig.Broj_dok, _
                                          PodigniOpcii.Postoecki, _
                                          Greska2) Then
                        Dim SostOrg As Decimal
                        SostOrg = FinZatvore.Dolzi - FinZatvore.PlatDolzi
                        If Math.Abs(SostOrg) <= Math.Abs(DokrMagStav.Toc200) AndAlso _
                            SostOrg <> 0 Then
                            ' Vo orginalniot da zatvorime sostojba
                            ' a vo stornoto dokumentot da pocne od 0
                            Dim FinZatvStorno As BazaFinDok = New BazaFinDok
                            FinZatvStorno.Sifra_Dok = DokrMagStav.Sifra_dok
                            If FinZatvStorno.Podigni(DokrMagStav.Sifra_oe, _
                                                  DokrMagStav.Sifra_dok, _
                                                  DokrMagStav.Broj_dok, _
                                                  PodigniOpcii.Postoecki, _
                                                  Greska2) Then
                                ReDim StavkiZatv(0)
                                StavkiZatv(0).AnID = FinZatvore.AnID
                                StavkiZatv(0).IznZaZatv = SostOrg
                                FinZatvStorno.StavkiZatv = StavkiZatv
                                FinZatvStorno.Zacuvaj(Greska2)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the BazaDokr passed in, which CistoStorno saves later, as a document with code "196"
    ''' built from sp_ZbirniDokumenti rows for the original's unit and document date. Every row with
    ''' a non-zero quantity becomes one line. Line prices are then spread from the original's lines,
    ''' and the result is scaled to the original's net total. It returns False when no line was
    ''' produced or when any exception occurs, and the exception text is shown in a message box.
    ''' </summary>
    Private Function NapraviDokrPoProd(ByVal MojDokrPoProd As BazaDokr, ByVal MojDokrOrig As BazaDokr) As Boolean
        Try
            ' RedenBr starts at -1 so the first row gets index 0. The array grows by one slot per
            ' kept row, and STRBr numbers the lines from 1.
            Dim RedenBr As Integer = -1
            Dim MyCommand As New SqlCommand()
            Dim Procitaj As SqlDataReader
            With MyCommand
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZbirniDokumenti"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@OdKade", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", MojDokrOrig.Sifra_oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok_lista", "100,101"))
                .Parameters.Add(New SqlClient.SqlParameter("@datum_od", MojDokrOrig.Datum_dok))
                .Parameters.Add(New SqlClient.SqlParameter("@datum_do", MojDokrOrig.Datum_dok))
                .Parameters.Add(New SqlClient.SqlParameter("@podr", "S"))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_kup", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", "001"))
                .Parameters.Add(New SqlClient.SqlParameter("@DajCenaOdOE", MojDokrOrig.Sifra_oe))
                Procitaj = .ExecuteReader(CommandBehavior.Default)
            End With
            Dim MyStavr() As WTrgP.Stavr
            Dim redenBrStavr As Integer
            Dim MyStavrSifraArt As String
            Dim MyStavrKolicina As Decimal
            Dim MyStavrMagCena As Decimal
            Dim MyStavrDanMagCena As String
            Dim MyStavprProcOsn As Decimal
            Dim iKolicinskoIzmeneto As Integer = 0
            Dim MojePromeniKolicini As Boolean = False
            Do While Procitaj.Read
                MyStavrSifraArt = Procitaj("Sifra_art").ToString
                MyStavrKolicina = WTrgP.Konv.ObjVoDec(Procitaj.Item("Kolicina"))
                MyStavrMagCena = WTrgP.Konv.ObjVoDec(Procitaj.Item("Cena"))
                MyStavrDanMagCena = WTrgP.Konv.ObjVoStr(Procitaj.Item("DanCena"))
                MyStavprProcOsn = WTrgP.Konv.ObjVoDec(Procitaj.Item("ProcOsn"))
                ' Rows with zero quantity are skipped. The first non-zero quantity fixes the
                ' expected sign in iKolicinskoIzmeneto, and a later row with the opposite sign
                ' sets MojePromeniKolicini.
                If MyStavrKolicina <> 0 Then
                    If iKolicinskoIzmeneto = 0 Then
                        'Prasag dali se radi za izmeneto na storno
                        If MyStavrKolicina > 0 Then
                            iKolicinskoIzmeneto = 1
                        ElseIf MyStavrKolicina < 0 Then
                            iKolicinskoIzmeneto = -1
                        End If
                    ElseIf iKolicinskoIzmeneto > 0 AndAlso MyStavrKolicina < 0 Then
                        MojePromeniKolicini = True
                    ElseIf iKolicinskoIzmeneto < 0 AndAlso MyStavrKolicina > 0 Then
                        MojePromeniKolicini = True
                    End If
                    RedenBr += 1
                    If RedenBr = 0 Then
                        ReDim MyStavr(0)
                    Else
                        ReDim Preserve MyStavr(RedenBr)
                    End If
                    redenBrStavr = RedenBr
                    MyStavr(redenBrStavr).STRBr = RedenBr + 1
                    MyStavr(redenBrStavr).STSifra_Art = MyStavrSifraArt
                    MyStavr(redenBrStavr).STVlIzl = MojDokrOrig.VlIzl
                    MyStavr(redenBrStavr).STKolic = MyStavrKolicina
                    MyStavr(redenBrStavr).STUces = 0
                    MyStavr(redenBrStavr).STDokCena = 0
                    MyStavr(redenBrStavr).STMagCena = MyStavrMagCena

                    ' The price is converted only when the row's price-basis flag differs from the
                    ' original's DanMagCena. Otherwise Cena is kept as read.
                    If Not MyStavrDanMagCena = MojDokrOrig.DanMagCena Then
                        If MyStavrDanMagCena = "D" Then
                            ' Converts the summary price between the two price bases using the
                            ' item's rate. For example, 118 at 18 becomes 100.00, and 100 at 18
                            ' becomes 118.00 in the other direction.
                            MyStavr(redenBrStavr).STMagCena = Math.Round(MyStavrMagCena / (1 + (MyStavprProcOsn / 100)), 2)
                        Else
                            MyStavr(redenBrStavr).STMagCena = Math.Round(MyStavrMagCena * (1 + (MyStavprProcOsn / 100)), 2)
                        End If
                    End If

                    MyStavr(redenBrStavr).STNabCena = 0
                    MyStavr(redenBrStavr).STDanDokCena = MojDokrOrig.DanDokCena
                    MyStavr(redenBrStavr).STDanMagCena = MojDokrOrig.DanMagCena
                    MyStavr(redenBrStavr).STAlt_Kolic = 0
                    ' The tax code and rate come from the row. STDokCena stays 0 here and is
                    ' filled in by the matching loop after the reader is closed.
                    MyStavr(redenBrStavr).STPTar = WTrgP.Konv.ObjVoStr(Procitaj.Item("Sifra_Tar"))
                    MyStavr(redenBrStavr).STPOsn = MyStavprProcOsn
                    MyStavr(redenBrStavr).STPOsnPren = MyStavprProcOsn
                    MyStavr(redenBrStavr).STDobav = ""
                    MyStavr(redenBrStavr).STTros = ""
                    MyStavr(redenBrStavr).STUcesOsn = 0
                    MyStavr(redenBrStavr).STUcesKol = 0
                    MyStavr(redenBrStavr).STUcesDod = 0
                    MyStavr(redenBrStavr).STCenaIznos = "N"
                    MyStavr(redenBrStavr).STKod_Danok = "D"
                    MyStavr(redenBrStavr).STKontrSer = ""
                    MyStavr(redenBrStavr).STImeMat = ""
                    MyStavr(redenBrStavr).STEdMera = ""
                    MyStavr(redenBrStavr).STCrr = ""
                    MyStavr(redenBrStavr).STKaloProc = 0
                    MyStavr(redenBrStavr).STProc_Rand = 0
                    MyStavr(redenBrStavr).STTrsCena = 0
                    MyStavr(redenBrStavr).STBrAmbal = 0
                    MyStavr(redenBrStavr).STImeArt = ""
                    MyStavr(redenBrStavr).STSEdmera = ""
                    MyStavr(redenBrStavr).STSMatUsl = ""
                    MyStavr(redenBrStavr).STTezina = 0
                    MyStavr(redenBrStavr).STSifBoja = ""
                    MyStavr(redenBrStavr).STimeBoja = ""
                    MyStavr(redenBrStavr).STSifVelic = ""
                    MyStavr(redenBrStavr).StImeVelic = ""
                End If
            Loop
            Procitaj.Close()

            Dim redenStorno As Integer
            Dim redenKf As Integer
            ' Each new line takes its document price from the first original line with the same
            ' article, so that line values match. Example: an original line of 10 × 5.00 = 50 and
            ' a summary quantity of 4 give 50 / 4 = 12.50. Lines with no matching article keep 0.
            ' STKolic is never zero here because zero rows were skipped.
            If Not MyStavr Is Nothing Then
                For redenStorno = 0 To UBound(MyStavr)
                    For redenKf = 0 To UBound(MojDokrOrig.Stavki)
                        If MyStavr(redenStorno).STSifra_Art = MojDokrOrig.Stavki(redenKf).STSifra_Art Then
                            MyStavr(redenStorno).STDokCena = MojDokrOrig.Stavki(redenKf).STDokCena * MojDokrOrig.Stavki(redenKf).STKolic / MyStavr(redenStorno).STKolic
                            Exit For
                        End If
                    Next
                Next
            Else
                Msg.Por("p-nemaStavr")
                Return False
            End If

            ' Partner, remark and external number are cleared, and Blokiran is set to "D". Unit,
            ' currency, rate, account and the other reference fields are taken from the original.
            With MojDokrPoProd
                .ForsNov = True

                'Generira nov ID za nov dokument
                .Sifra_oe = MojDokrOrig.Sifra_oe
                .Sifra_dok = "196"
                .Broj_dok = .SledenBroj()
                .Sifra_prim = ""
                .Imadodatna = ""
                .Broj_nal = 0

                .Sifra_Div = MojDokrOrig.Sifra_Div

                .Datum_dok = MojDokrOrig.Datum_dok

                .Kod_Danok = MojDokrOrig.Kod_Danok
                .Blokiran = "D"
                .DanDokCena = MojDokrOrig.DanDokCena
                .DanMagCena = MojDokrOrig.DanMagCena
                .Identif_Br = ""
                .Ispratnica = ""
                .Uces = 0
                .Kasa = 0
                .KasaPoDDV = 0
                .Kto = MojDokrOrig.Kto
                .Kurs = MojDokrOrig.Kurs
                .Sifra_Pat = ""
                .Sifra_Kup = ""
                .Sifra_Obj = ""
                .Opis = ""
                .Sifra_Mest = ""
                .Rok = 0
                .SerBr = ""
                .KojaSmetka = ""
                .KojaVal = MojDokrOrig.KojaVal
                .Sifra_Nivo = MojDokrOrig.Sifra_Nivo

                .DogBr = MojDokrOrig.DogBr
                .Sifra_Kor = MojDokrOrig.Sifra_Kor
                .Sifra_Prev = MojDokrOrig.Sifra_Prev
                .Broj_Proekt = MojDokrOrig.Broj_Proekt
                .Datum_Ispor = MojDokrOrig.Datum_Ispor
                .CenaIznos = ""
                .ProcMarza = 0
                .TekstPosle = ""
                .TekstPred = ""
                .TekstPosle = MojDokrOrig.TekstPosle
                .TekstPred = MojDokrOrig.TekstPred
                .ImaDanokTipD = "D"

                .Stavki = MyStavr
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)

                ' The ratio of the original's net total to the first computed net total, where net
                ' means Toc200 less Danok1 and Danok2. Example: original net 1000 and new net 800
                ' give 1.25, which brings the lines back to about 1000. An original net of zero
                ' throws here, and the Catch returns False.
                Dim FaktorMnozPoDanok As Decimal = (.Toc200 - .Danok1 - .Danok2) / (MojDokrOrig.Toc200 - MojDokrOrig.Danok1 - MojDokrOrig.Danok2)

                For redenStorno = 0 To UBound(MojDokrPoProd.Stavki)
                    .Stavki(redenStorno).STDokCena = .Stavki(redenStorno).STDokCena * FaktorMnozPoDanok
                    ' When DanDokCena is "D", the cost price has the tax rate removed, for example
                    ' 105 at 5 gives 100. Otherwise it equals the document price. The second
                    ' NajdiSmestiZbirovi recomputes totals after the scaling.
                    If MojDokrPoProd.DanDokCena = "D" Then
                        .Stavki(redenStorno).STNabCena = .Stavki(redenStorno).STDokCena / (1 + .Stavki(redenStorno).STPOsn / 100)
                    Else
                        .Stavki(redenStorno).STNabCena = .Stavki(redenStorno).STDokCena
                    End If
                Next

                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, .Kod_Danok)
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Creates the counter document together with the original's work-order data and saves it with
    ''' its link in one transaction. There is no extra document and no financial posting on this
    ''' path. Warehouse lines are read when WHMNov10 is True and LotoviEvid is not "X", whatever the
    ''' checkbox says.
    ''' </summary>
    Private Sub StornirajProizvodstvo(ByVal MojDokRabNal As BazaDokRabNal, _
                                        ByVal MojDokrOrig As BazaDokr, _
                                        ByVal wSifDokStorno As String, _
                                        ByVal wNovDatum As Date)

        Dim JavlGreska As Greski

        Dim DokRabNalStorno As New BazaDokRabNal
        Dim ZacuvajDokStav As BazaMagStavr.MagStavrStav()
        If TekParam.WHMNov10 = True AndAlso _
            Not MojDokrOrig.LotoviEvid = "X" Then
            'citam stavki od mslot
            If BazaMagStavr.UnvPodigniMagStavr(cn, MojDokrOrig.DokrID, ZacuvajDokStav) Then
                If ZacuvajDokStav.Length > 0 Then
                    MojDokrOrig.DokrMagStavr = ZacuvajDokStav
                    DokRabNalStorno.DokrAzMagStavr = "D"
                End If
            End If
        End If
        With DokRabNalStorno
            .ForsNov = True

            .Sifra_oe = MojDokrOrig.Sifra_oe
            .Sifra_dok = wSifDokStorno
            .Broj_dok = .SledenBroj()
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0

            .KopirajOdDrugObj(MojDokrOrig, True, True, True, False, True, True, "D", True, True)

            .Sifra_Div = MojDokrOrig.Sifra_Div

            Dim i As Int32
            Dim iBrStavr As Integer

            ' Unlike CistoStorno, STPOsnPren is never zeroed here, and totals are computed with an
            ' empty tax-code argument instead of Kod_Danok.
            If Not .Stavki Is Nothing Then

                iBrStavr = .Stavki.Length

                For i = 0 To iBrStavr - 1
                    .Stavki(i).STDanDokCena = .DanDokCena
                    .Stavki(i).STDanMagCena = .DanMagCena
                Next

            End If

            .Opis = txtZabel.Text.Trim
            .Identif_Br = txtEksteren.Text.Trim

            .Datum_dok = wNovDatum
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

            'Dodadeni podatoci za dokr
            .RabNalId = MojDokRabNal.RabNalId
            .BrojRabN = MojDokRabNal.BrojRabN
            .SifraSmena = MojDokRabNal.SifraSmena
            .Spremil = MojDokRabNal.Spremil
            .SifraRab = MojDokRabNal.SifraRab
            .TipRabStav = MojDokRabNal.TipRabStav
            .GrupaDokRab = MojDokRabNal.GrupaDokRab
            .StavkiEvProizvod = MojDokRabNal.StavkiEvProizvod
        End With
        Dim WriteSucces As Boolean = False
        Dim MyTransaction As SqlTransaction
        MyTransaction = cn.BeginTransaction
        Try
            WriteSucces = DokRabNalStorno.Zacuvaj(JavlGreska, MyTransaction)
            If WriteSucces Then

                WriteSucces = UnvStorno.DodajDokrStorno(MojDokrOrig.DokrID, _
                                                        DokRabNalStorno.DokrID, _
                                                            MyTransaction)
            End If

            ' Commit happens only when both the save and the link succeed, and printing follows
            ' the commit just as it does in CistoStorno.
            If WriteSucces Then
                MyTransaction.Commit()
                TekstPoraki.Text = resTek.GetStrRob("m-vnesendok") & " " & _
                                   UnvFormat.OeDokBroj(DokRabNalStorno.Sifra_oe, _
                                                       DokRabNalStorno.Sifra_dok, _
                                                       DokRabNalStorno.Broj_dok)
                ProbajPecati(DokRabNalStorno)
            Else
                MyTransaction.Rollback()
                TekstPoraki.Text = resTek.GetStrRob("nevneseno")
            End If
        Catch ex As Exception
            WriteSucces = False
            Try
                MyTransaction.Rollback()
            Catch ex2 As Exception
            End Try
            TekstPoraki.Text = resTek.GetStrRob("nevneseno") & ": " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Sifra_Za "2" uses the inbound form and "1" the outbound form, and any other value prints
    ''' nothing. Only the inbound branch skips printing when zero copies are chosen. After an
    ''' ArithmeticException the same call is made once more. An exception from that retry is not
    ''' caught by the sibling Catch, so it reaches the caller.
    ''' </summary>
    Private Sub ProbajPecati(ByVal MojDokr As BazaDokr)
        Dim KolkuKopii As Int32
        Dim TipObr As TipObrazec
        If MojDokr.Sifra_Za = "2" Then
            PrasajKopii_Vlez(MojDokr, KolkuKopii, TipObr)
            If KolkuKopii > 0 Then
                Try
                    IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObr, False, DaNe.Ne, KolkuKopii, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As System.ArithmeticException
                    IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObr, False, DaNe.Ne, KolkuKopii, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-vlez")
                End Try
            End If
        ElseIf MojDokr.Sifra_Za = "1" Then
            PrasajKopii_Izlez(MojDokr, KolkuKopii, TipObr)
            Try
                IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObr, False, DaNe.Ne, KolkuKopii, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            Catch ex As System.ArithmeticException
                IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObr, False, DaNe.Ne, KolkuKopii, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The form defaults to Faktura. A form code set on the document is converted, and Priemnica is
    ''' turned into Trebuvanje. The prompt starts at 1 copy, and cancelling returns 0.
    ''' </summary>
    Private Sub PrasajKopii_Izlez(ByVal MojDokr As BazaDokr, _
                                  ByRef KolkuKopii As Int32, _
                                  ByRef TipObr As TipObrazec)
        Dim nKopii As Int32
        Dim nrezult As Boolean
        TipObr = TipObrazec.Faktura
        If MojDokr.TipObr <> "" Then
            TipObr = UnvMater.ObrazecVoKod(MojDokr.TipObr)
            If TipObr = TipObrazec.Priemnica Then TipObr = TipObrazec.Trebuvanje
        End If

        Dim sTekst As String
        If TipObr = TipObrazec.Trebuvanje Then
            sTekst = "kolku-trebuv"
        Else
            sTekst = "kolku-fakturi"
        End If

        nKopii = 1
        nrezult = Izbor.Opcii("pec-dokumenti", sTekst, nKopii)
        If nrezult Then
            KolkuKopii = nKopii
        Else
            KolkuKopii = 0
        End If
    End Sub
    ''' <summary>
    ''' The form code is chosen in rising priority: "KAL", then Zemi.DefObrazecPriem, then
    ''' TekParam.DefObrazecPriem, then the document's own TipObr with "TRE" read as "PRI". Example:
    ''' a document with "TRE" gives Priemnica and the "kolku-pri" prompt.
    ''' </summary>
    Private Sub PrasajKopii_Vlez(ByVal MojDokr As BazaDokr, _
                                ByRef KolkuKopii As Int32, _
                                ByRef TipObr As TipObrazec)
        Dim nKopii As Int32
        Dim nrezult As Boolean
        Dim Tekst As String = "KAL"
        If Zemi.DefObrazecPriem <> "" Then
            Tekst = Zemi.DefObrazecPriem
        End If
        If TekParam.DefObrazecPriem <> "" Then
            Tekst = TekParam.DefObrazecPriem
        End If
        If MojDokr.TipObr <> "" Then
            Tekst = MojDokr.TipObr
            If Tekst = "TRE" Then Tekst = "PRI"
        End If
        nKopii = 1

        ' Any code other than PLT, KAL or PRI falls through to PList, and PList uses the
        ' "kolku-kalkulacii" prompt, as KAL does.
        If Tekst = "PLT" Then TipObr = TipObrazec.PLT _
           Else If Tekst = "KAL" Then TipObr = TipObrazec.Kalkulacija _
           Else If Tekst = "PRI" Then TipObr = TipObrazec.Priemnica _
           Else TipObr = TipObrazec.PList

        Dim sTekst As String
        If TipObr = TipObrazec.PLT Then
            sTekst = "kolku-plt"
        ElseIf TipObr = TipObrazec.Priemnica Then
            sTekst = "kolku-pri"
        Else
            sTekst = "kolku-kalkulacii"
        End If

        nKopii = 1
        nrezult = Izbor.Opcii("pec-dokumenti", sTekst, nKopii)
        If nrezult Then
            KolkuKopii = nKopii
        Else
            KolkuKopii = 0
        End If
    End Sub

End Class
