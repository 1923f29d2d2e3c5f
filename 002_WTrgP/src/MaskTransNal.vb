' Edits one transport order held in a BazaTransNal object and picks which documents it covers. The
' object's DodeliOdObj event fills the header fields and the document grid. Each Validated handler
' writes one field back as soon as it is left. The "predlozi" button and a freshly loaded order
' query the sp_DajDokBezTransNal procedure for candidate documents in an org unit and date range,
' and these are added unticked. On save, DrugoProveriAkc keeps only the ticked rows with a
' positive document id as the order's Stavki, and printing hands the current order to
' IzvNal.PreglTranspNal.
Imports System.Data.SqlClient
Public Class MaskTransNal
    ''' <summary>
    ''' True while the cursor is in the grid's "ok" column, false after any header field is entered;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Working array of document items: filled from MojTransNal.Stavki when loading and rebuilt
    ''' from the grid when saving.
    ''' </summary>
    Private DokStavki() As BazaTransNal.StavkiTransNal
    Const SirinaForma As Integer = 820
    Const VisinaForma As Integer = 625
    Private bSifGradGlaven As String = TekParam.ZemiStr("sif_grad_glaven")

    Dim lblBroj_Trans As New Label
    Dim lblSifra_Prev As New Label
    Dim lblSifOe As New Label
    Dim lblVozilo As New Label
    Dim lblVidVozilo As New Label
    Dim lblVozac As New Label
    Dim lblKrajna_Dest As New Label
    Dim lblDatum_TransNal As New Label
    Dim lblOddalecenost As New Label
    Dim lblBr_istov_Mesta As New Label
    Dim lblImePrev As New Label
    Dim lblImeOrg As New Label
    Dim lblImeVozilo As New Label
    Private WithEvents txtBroj_Trans As New NumTextBox
    Private WithEvents txtSifra_Prev As New TugaSifra("Prevoznik", 6, lblImePrev, GreskaProv)
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, True)
    Private WithEvents txtVidVozilo As New TugaSifra("VidVozila", 20, lblImeVozilo, True, GreskaProv)
    Public WithEvents txtOddalecenost As New NumTextBox
    Public WithEvents txtBr_Istov_Mesta As New NumTextBox
    Public WithEvents txtDatum_TransNal As New DatumTextBox
    Private WithEvents txtVozilo As New OpstTextBox
    Private WithEvents txtVozac As New OpstTextBox
    Private WithEvents txtKrajna_Dest As New OpstTextBox
    Private lblKurs As New Label
    ''' <summary>
    ''' The exchange rate box shows zero as blank; PecatiTekObjekt treats zero as rate 1.
    ''' </summary>
    Private WithEvents txtKurs As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblSifDok As New Label
    Private lblImeDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, Nothing)
    Private lblDatOd As New Label
    Private lblDatDo As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private WithEvents cmdPredl As New Button

    Private grboxOsn As New GroupBox
    Private grboxEkst As New GroupBox
    Private grboxPod As New GroupBox

    'staven lev kraj za dokument
    Private txtDokrID As New OpstTextBox
    Private txtOEDok As New OpstTextBox
    Private txtTipDokDok As New OpstTextBox
    Private txtBrojDok As New OpstTextBox
    Private txtDatDok As New OpstTextBox
    Private txtIznDok As New OpstTextBox
    Private txtImeKupDok As New OpstTextBox
    Private txtStar As New OpstTextBox
    Private WithEvents txtOK As New OpstTextBox
    Private WithEvents txtOpis As New OpstTextBox

    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' WithEvents lets this form receive the object's DodeliOdObj and SmenetBroj events; assigning
    ''' it in the constructor is what hooks those handlers.
    ''' </summary>
    Friend WithEvents MojTransNal As BazaTransNal

    Sub New(ByVal LokObj As BazaTransNal, ByVal AktMoznost As String)
        ' The base form receives the order as its generic BazaOpstObj; this form keeps the typed
        ' reference in MojTransNal.
        MyBase.New(DirectCast(LokObj, BazaOpstObj), True, AktMoznost)
        InitializeComponent()
        MojTransNal = LokObj
    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while the grid's tick column has focus.
        If bGridAktiven Then Return False
        Return True
    End Function
    Protected Overrides Sub NacrtajEkran()
        Dim MojFontGrid As New Font(TekProm.fontTekNum, 10)
        Dim MojFont As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        ' Lays the form out in three groups (key, search range, carrier data) followed by the
        ' document grid.
        OpstiPodatociForma("meni-kompenz", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifOe, txtSifOE, lblImeOrg, 30)
        DodPole("m-brdok", 6, lblBroj_Trans, txtBroj_Trans)

        ZavrsiGroup(670)


        NovGroup(grboxEkst)

        DodPole("m-datod", 8, lblDatOd, txtDatOd)
        DodPoleDesno("m-datdo", 8, lblDatDo, txtDatDo)

        DodPoleOpis("m-TipDok", 3, lblSifDok, txtSifDok, lblImeDok, 15)
        ' The suggest button sits to the right of the document type field, aligned with its label.
        DodPoleDesnoBezLbl(10, cmdPredl, lblSifDok, 25)
        cmdPredl.Text = resTek.GetStrRob("cmd-predlozi")
        ZavrsiGroup(670)

        NovGroup(grboxPod)
        DodPoleOpis("prevoznik", 6, lblSifra_Prev, txtSifra_Prev, lblImePrev, 30)
        DodPole("mp-vozilo", 12, lblVozilo, txtVozilo)
        DodPoleOpis("p-tipvozilo", 8, lblVidVozilo, txtVidVozilo, lblImeVozilo, 24)
        DodPole("m-vozac", 12, lblVozac, txtVozac)
        DodPole("m-krdest", 12, lblKrajna_Dest, txtKrajna_Dest)
        DodPole("datum", 8, lblDatum_TransNal, txtDatum_TransNal)
        DodPole("m-kurs", 6, lblKurs, txtKurs)


        ZavrsiGroup(670)

        NovBezGroup()
        lstStavki = New NasLstEd("stav", 5, 365, 670, 190, Nothing, True, MojFontGrid, MojFont)
        ' The column order here must match the 10-element string arrays built in
        ' MojTransNal_DodeliOdObj and PredloziNovi: tick, document id, org unit, type, number,
        ' date, amount, buyer, note, and a hidden marker.
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("ok", "", txtOK, 20, False, Nothing)
            ' Width 0 hides the document id; DrugoProveriAkc still reads it through Pole("dokrid",
            ' i).
            .DodajKolona("dokrid", "", txtDokrID, 0, True, Nothing)
            .DodajKolona("sifoe", resTek.GetStrRob("m-oe"), txtOEDok, 50, True, Nothing)
            .DodajKolona("sifdok", resTek.GetStrRob("m-tip"), txtTipDokDok, 50, True, Nothing)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok-glk"), txtBrojDok, 60, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatDok, 75, True, Nothing)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznDok, 75, True, Nothing)
            .DodajKolona("komint", resTek.GetStrRob("m-kupuvac"), txtImeKupDok, 160, True, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 110, True, Nothing)
            ' Hidden marker column: "D" for items already stored on the order, empty for suggested
            ' documents.
            .DodajKolona("star", "", txtStar, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(Nothing)
            ' Handlers are attached before Pocni so that focus tracking in bGridAktiven works from
            ' the first entry.
            DodajHandleri()
            .Pocni()
        End With


        ' The tick cell holds a single character, "+" or a space, set through txtOk_KeyPress.
        txtOK.MaxLength = 1

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtOK, txtOEDok, txtTipDokDok, txtBrojDok, txtDatDok, txtIznDok, _
            txtImeKupDok, txtStar})

        txtSifOE.DelOdKluc = True
        txtBroj_Trans.DelOdKluc = True
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE
        ' The exchange rate starts at 61 on every load of the form.
        txtKurs.Text = "61"
    End Sub
    Protected Overrides Sub OdPocetok()
        ' Resets the order object and then refills the screen from it, so the form shows an empty
        ' order.
        MojTransNal.Odnovo()
        MojTransNal_DodeliOdObj()
        If txtSifOE.Visible And txtSifOE.Enabled Then Me.ActiveControl = txtSifOE

    End Sub

    Private Sub MojTransNal_DodeliOdObj() Handles MojTransNal.DodeliOdObj
        Dim i As Integer
        With MojTransNal
            txtSifOE.Text = .Sifra_OE
            txtBroj_Trans.Text = .Broj_Trans
            txtSifra_Prev.Text = .Sifra_Prev
            txtVozilo.Text = .Vozilo
            txtVidVozilo.Text = .SifraVidVoz
            txtVozac.Text = .Vozac
            txtKrajna_Dest.Text = .Krajna_Dest
            txtOddalecenost.Text = .Oddalecenost.ToString
            txtBr_Istov_Mesta.Text = .Br_istov_Mesta.ToString
            txtDatum_TransNal.Value = .Datum_TransNal

        End With
        ' The carrier name label is cleared rather than refilled here.
        lblImePrev.Text = ""

        Dim ArrStavTransNal() As String
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        ' With no items the grid gets only the empty entry row added below.
        If MojTransNal.Stavki Is Nothing Then
            'Pocetok Punenje postoecko vo grid'
        Else
            Dim nn As Integer = UBound(MojTransNal.Stavki)
            ReDim DokStavki(nn)
            ' DokStavki now refers to the object's own array; the ReDim just above is replaced by
            ' this assignment.
            DokStavki = MojTransNal.Stavki

            For i = 0 To UBound(DokStavki)
                ' Stored items come in ticked ("+") and marked "D", with dates shown as dd/MM/yy.
                ArrStavTransNal = New String() {"+", DokStavki(i).DokrID.ToString, DokStavki(i).Sifra_oe, DokStavki(i).Sifra_Dok, DokStavki(i).Broj_Dok, _
                    Format(DokStavki(i).Datum_Dok, "dd/MM/yy").ToString, DokStavki(i).Iznos.ToString, DokStavki(i).ImeKomint, DokStavki(i).Opis, "D"}
                lstStavki.DodajRedica(ArrStavTransNal)
            Next
            ' For an order loaded from the database, candidate documents are appended after its
            ' stored items, so the user can add more.
            If MojTransNal.SostObj = SostDataObj.DefiniranOdBaza Then
                PredloziNovi()
            End If
        End If

        ' A trailing empty row gives the grid a place for new input.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        lstStavki.MozeBrisenjeRed = True

    End Sub

    Private Sub txtBroj_Trans_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Trans.Enter
        ' A blank or non-positive number is replaced with the object's next free number when the
        ' field is entered.
        If Konv.TxtVoInt(txtBroj_Trans.Text) <= 0 Then
            txtBroj_Trans.Text = MojTransNal.SledenBroj()
        End If
    End Sub

    Private Sub MojTransNal_SmenetBroj() Handles MojTransNal.SmenetBroj
        txtBroj_Trans.Text = MojTransNal.Broj_Trans
    End Sub

    Private Sub txtBroj_Trans_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Trans.Validated
        ' The value is written to the object and read back, so the box shows the number as the
        ' object stores it.
        MojTransNal.Broj_Trans = txtBroj_Trans.Text
        txtBroj_Trans.Text = MojTransNal.Broj_Trans
    End Sub

    Private Sub txtSifra_Prev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Prev.Validated
        MojTransNal.Sifra_Prev = txtSifra_Prev.Text
    End Sub

    Private Sub txtDatum_TransNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_TransNal.Validated
        MojTransNal.Datum_TransNal = txtDatum_TransNal.Value
    End Sub

    Private Sub txtOddalecenost_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOddalecenost.Validated
        ' Non-numeric text goes through Konv.TxtVoInt before it is stored as an integer.
        MojTransNal.Oddalecenost = Konv.TxtVoInt(txtOddalecenost.Text)
    End Sub

    Private Sub txtBr_istov_Mesta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Istov_Mesta.Validated
        MojTransNal.Br_istov_Mesta = Konv.TxtVoInt(txtBr_Istov_Mesta.Text)
    End Sub

    Private Sub txtVozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVozilo.Validated
        MojTransNal.Vozilo = txtVozilo.Text
    End Sub

    Private Sub DodajHandleri()
        ' Only OpstTextBox controls in the key and search range groups, plus the two date boxes,
        ' clear the grid flag on entry.
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grboxEkst)

        AddHandler txtDatOd.Enter, AddressOf Pole_Enter
        AddHandler txtDatDo.Enter, AddressOf Pole_Enter
        ' Entering the tick cell is what marks the grid as active.
        AddHandler txtOK.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        For Each MojKont As Control In MojBlok.Controls
            If TypeOf MojKont Is OpstTextBox Then
                AddHandler MojKont.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' A carrier is required; saving stops here with a message when it is blank.
        If txtSifra_Prev.Text = "" Then
            MessageBox.Show("Vnesete prevoznik")
            Return False
        End If

        ' Room for one slot per grid row plus one; the array is trimmed to the used count at the
        ' end.
        ReDim DokStavki(lstStavki.BrojNaRedici)
        Dim i As Integer

        Dim jj As Integer = -1
        Dim PomBroj As Integer

        ' Grid rows are read from 1 to BrojNaRedici, while the packed array starts at index 0 (jj
        ' begins at -1).
        For i = 1 To lstStavki.BrojNaRedici
            If lstStavki.Pole("ok", i) = "+" Then
                PomBroj = Konv.TxtVoInt(lstStavki.Pole("dokrid", i))

                ' Ticked rows without a positive document id, such as the empty entry row, are
                ' skipped. Example: 4 rows, rows 1 and 3 ticked with ids 15 and 0, gives jj = 0
                ' and one item with id 15.
                If PomBroj > 0 Then
                    jj += 1
                    DokStavki(jj).DokrID = PomBroj
                    DokStavki(jj).Opis = lstStavki.Pole("opis", i)

                End If

            End If
        Next

        ' When nothing qualifies, jj stays -1 and the order receives an empty array.
        ReDim Preserve DokStavki(jj)
        MojTransNal.Stavki = DokStavki
        Return True
    End Function

    Protected Overrides Sub PecatiTekObjekt()
        ' brrap starts at 1, so the non-zero test passes and the print options dialog is always
        ' shown.
        Dim brrap As Integer = 1
        Dim Kurs As Decimal = 1D
        Kurs = Konv.ObjVoDec(txtKurs.Text)
        ' A blank or zero rate falls back to 1.
        If Kurs = 0 Then Kurs = 1D

        If brrap <> 0 AndAlso Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", brrap) Then
            ' Lets the form finish repainting after the options dialog closes and before the
            ' report runs.
            Application.DoEvents()

            ' Both ends of the date range and of the number range are the current order's values,
            ' so the report covers only this order.
            Call IzvNal.PreglTranspNal("P", txtDatum_TransNal.Value.ToString(), txtDatum_TransNal.Value.ToString, _
   txtBroj_Trans.Text, txtBroj_Trans.Text, txtSifOE.Text, "", "", DaNe.Ne, txtVidVozilo.Text.Trim(), bSifGradGlaven.Trim(), _
   DaNe.Da, DaNe.Ne, Kurs, DaNe.Ne)

        End If

    End Sub

    Private Sub cmdPredl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredl.Click
        PredloziNovi()
    End Sub


    Private Sub PredloziNovi()
        Dim MyDataReader As SqlClient.SqlDataReader
        Dim MySqlCommand As New SqlClient.SqlCommand
        Dim inStrSQL As String = "sp_DajDokBezTransNal"
        Dim ArrStavDokAng() As String


        Try

            ' Only a new order clears the grid first; for a stored order, the rows are appended to
            ' the grid that MojTransNal_DodeliOdObj has already begun drawing.
            If MojTransNal.SostObj = SostDataObj.DefiniranNov Then
                lstStavki.PocniCrtanje()
                lstStavki.BrisiLista()
            End If
            With MySqlCommand
                .Connection = cn
                .CommandTimeout = 100
                .CommandType = CommandType.StoredProcedure
                .CommandText = inStrSQL
                .Parameters.Clear()
                ' An empty org unit is sent as DBNull and not as an empty string.
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtSifOE.Text = "", DBNull.Value, txtSifOE.Text)))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                MyDataReader = .ExecuteReader()

            End With
            With MyDataReader

                While .Read()
                    ' Suggested rows come in unticked with an empty marker; the buyer cell joins
                    ' the code and name with a space, and the Toc200 column fills the amount.
                    ArrStavDokAng = New String() {"", Convert.ToString(.Item("DokrID")), Convert.ToString(.Item("OEDok")), _
        Convert.ToString(.Item("Sifra_Dok")), Convert.ToString(.Item("Broj_Dok")), Format(Convert.ToDateTime(.Item("Datum_Dok")), "dd/MM/yy").ToString, _
        Convert.ToString(.Item("Toc200")), Konv.ObjVoStr(.Item("Sifra_Kup")) & " " & Konv.ObjVoStr(.Item("ImeKup")), "", ""}

                    lstStavki.DodajRedica(ArrStavDokAng)

                End While
                .Close()
            End With

            lstStavki.DodajRedica()

            ' Drawing ends without moving focus into the grid, so the cursor stays where the user
            ' left it.
            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
        Catch exp As Exception
            Try
                ' Closes the reader if it was opened; a failure while closing is ignored so the
                ' original error message is still shown.
                MyDataReader.Close()
            Catch exp2 As Exception
            End Try
            MessageBox.Show(exp.Message)
        End Try
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

        ' The left-hand menu for this form has no entries.
        Dim mn As String() = New String() {}

        Return mn

    End Function

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojTransNal.Sifra_OE = txtSifOE.Text

    End Sub


    Private Sub txtKrajna_Dest_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKrajna_Dest.Validated
        MojTransNal.Krajna_Dest = txtKrajna_Dest.Text

    End Sub

    Private Sub txtVozac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVozac.Validated
        MojTransNal.Vozac = txtVozac.Text

    End Sub

    Private Sub txtVidVozilo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVidVozilo.Validated
        MojTransNal.SifraVidVoz = txtVidVozilo.Text
    End Sub

    Private Sub txtOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOK.KeyPress
        Dim st As String = e.KeyChar
        ' "+", "." or a space ticks the row, and "-" clears it with a space; in either case the
        ' key is consumed and the cursor moves to the next row, while any other key goes on to
        ' normal handling.
        If st = "+" Or st = "." Or st = " " Then
            txtOK.Text = "+"
            e.Handled = True
            lstStavki.OdiVoNarednaRedica()
        ElseIf st = "-" Then
            txtOK.Text = " "
            e.Handled = True
            lstStavki.OdiVoNarednaRedica()

        End If
    End Sub

End Class
