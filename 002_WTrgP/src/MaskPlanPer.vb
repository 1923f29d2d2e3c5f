' A data-entry form for one customer's plan: a customer code, an optional object chosen from a
' list, and a grid of article rows with seven numeric columns. The screen is built in
' NacrtajEkran. Loading goes through OdPocetok, which calls MojPlanPer.Odnovo and then
' MojPlanPer_DodeliOdObj to copy MojPlanPer.StavkiArt into Stavki and redraw the grid. When the
' customer code is validated, ZemiListaObjIDrugo fills lstObj from a stored procedure and decides
' whether the object field is shown. Before accepting, DrugoProveriAkc calls ProveriStavki, which
' rejects duplicate article codes and writes the non-blank grid rows back to MojPlanPer.StavkiArt.
Partial Public Class MaskPlanPer
    Inherits MaskOpst

    ''' <summary>
    ''' Set to True by Pole_Enter1 when any grid editor gets focus and to False by Pole_Enter when a
    ''' header field does; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Dim GreskaProv As New ErrorProvider
    Dim lblSifKup As New Label
    Dim lblImeKup As New Label
    Dim lblSifra_Obj As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim grboxOsn As New GroupBox
    ''' <summary>
    ''' Working copy of the plan rows: filled from MojPlanPer.StavkiArt on load, then rebuilt from
    ''' the grid in ProveriStavki and handed back to MojPlanPer.StavkiArt.
    ''' </summary>
    Dim Stavki() As PlanPer

    Dim txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, GreskaProv)
    Private WithEvents txtDen1 As New NumTextBox
    Private WithEvents txtDen2 As New NumTextBox
    Private WithEvents txtDen3 As New NumTextBox
    Private WithEvents txtDen4 As New NumTextBox
    Private WithEvents txtDen5 As New NumTextBox
    Private WithEvents txtDen6 As New NumTextBox
    Private WithEvents txtDen7 As New NumTextBox
    Dim sPoraka As String = ""
    ''' <summary>
    ''' Customer code passed to the constructor; DrugoLoad puts it into txtSifKup when it is not
    ''' Nothing.
    ''' </summary>
    Private bPocKomint As String
    Private WithEvents MojPlanPer As BazaPlanPer
    Private WithEvents lstPlanPer As NasLstEd

    Public Sub New(ByVal LokObj As BazaPlanPer, ByVal AktMoznost As String, ByVal PocKomint As String)
        MyBase.New(LokObj, False, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        MojPlanPer = LokObj
        bPocKomint = PocKomint
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fon As New Font(TekProm.fontTekNum, 10)
        Dim font As New Font(TekProm.fontTek, 10)

        ' Error icons raised through GreskaProv by both code lookups are drawn on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("m-naracki", 570, TekProm.fontTek, 9, 800)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 15)
        DodPole("m-obj", 30, lblSifra_Obj, lstObj)
        ZavrsiGroup(624)

        NovBezGroup()
        lstPlanPer = New NasLstEd("planper", 8, 100, 700, 286, Nothing, True, fon, font)

        With lstPlanPer
            .PocniCrtanje()
            ' The column keys "art", "imeart" and "den1" to "den7" are the names ProveriStavki
            ' reads back through Pole, so a renamed key must be changed in both places.
            .DodajKolona("art", modPrv.resTek.GetStrRob("p-art"), txtSifArt, 70, False, Nothing)
            .DodajKolona("imeart", modPrv.resTek.GetStrRob("Ime"), txtImeArt, 130, True, Nothing)
            .DodajKolona("den1", modPrv.resTek.GetStrRob("m-ponedelnik"), txtDen1, 75, False, Nothing)
            .DodajKolona("den2", modPrv.resTek.GetStrRob("m-vtornik"), txtDen2, 70, False, Nothing)
            .DodajKolona("den3", modPrv.resTek.GetStrRob("m-sreda"), txtDen3, 70, False, Nothing)
            .DodajKolona("den4", modPrv.resTek.GetStrRob("m-cetvrtok"), txtDen4, 70, False, Nothing)
            .DodajKolona("den5", modPrv.resTek.GetStrRob("m-petok"), txtDen5, 70, False, Nothing)
            .DodajKolona("den6", modPrv.resTek.GetStrRob("m-sabota"), txtDen6, 70, False, Nothing)
            .DodajKolona("den7", modPrv.resTek.GetStrRob("m-nedela"), txtDen7, 70, False, Nothing)
            ' Called without values, DodajRedica adds one empty row for entering a new article.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so moving to a new row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Focus handlers are attached after the columns exist and before the grid is started
            ' with Pocni.
            DodajHandleri()
            .Pocni()
        End With
        ' The shared editor controls are added to the form itself as well as being bound to grid
        ' columns.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstPlanPer, txtSifArt, txtImeArt, txtDen1, txtDen2, txtDen3, txtDen4, txtDen5, txtDen6, txtDen7})

        txtSifKup.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifKup.Enter, AddressOf Me.Pole_Enter
        AddHandler lstObj.Enter, AddressOf Me.Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDen1.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDen2.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDen3.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDen4.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDen5.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDen6.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDen7.Enter, AddressOf Me.Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub


    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        lstPlanPer.MozeBrisenjeRed = True
        ' Only a Nothing value is skipped, so an empty string is still written into the field.
        If Not bPocKomint Is Nothing Then txtSifKup.Text = bPocKomint

        Me.ActiveControl = txtSifKup
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Citanje na podatoci
        MojPlanPer.Odnovo()
        MojPlanPer_DodeliOdObj()
        If txtSifKup.Visible And txtSifKup.Enabled Then
            Me.ActiveControl = txtSifKup
        End If

    End Sub

    Private Sub MojPlanPer_DodeliOdObj() Handles MojPlanPer.DodeliOdObj
        Dim i, UBStavki As Integer
        With MojPlanPer
            txtSifKup.Text = .Sifra_Kup
            ' The object list is cleared only when the state is Nedefiniran; in every other state
            ' the current entries are kept.
            If MojPlanPer.SostObj = SostDataObj.Nedefiniran Then
                lstObj.BrisiCelaLista()
            End If

            If .StavkiArt Is Nothing Then
                UBStavki = -1
                Stavki = Nothing
            Else
                ' UBound gives the last index, so Array.Copy moves UBStavki + 1 elements; with
                ' three items UBound is 2 and three items are copied.
                UBStavki = UBound(.StavkiArt)
                ReDim Stavki(UBStavki)
                System.Array.Copy(.StavkiArt, Stavki, UBStavki + 1)
            End If
        End With

        lstPlanPer.PocniCrtanje()
        lstPlanPer.BrisiLista()
        For i = 0 To UBStavki
            ' The values are added in the same order as the columns in NacrtajEkran: article,
            ' name, then Den1 to Den7 as text.
            Dim pom() As String = New String() {Stavki(i).Sifra_Art, Stavki(i).ImeArt, Stavki(i).Den1.ToString, Stavki(i).Den2.ToString, Stavki(i).Den3.ToString, Stavki(i).Den4.ToString, Stavki(i).Den5.ToString, Stavki(i).Den6.ToString, Stavki(i).Den7.ToString}
            lstPlanPer.DodajRedica(pom)
        Next
        ' A blank row always follows the loaded items, so there is room for a new entry even when
        ' StavkiArt was Nothing.
        lstPlanPer.DodajRedica()
        lstPlanPer.ZavrsiCrtanjeBezFokus()
        lstPlanPer.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    Private Function ProveriStavki() As Boolean
        Dim j, i, PBrZap As Integer
        ' Grid rows are addressed through Pole from 1 to BrojNaRedici.
        PBrZap = lstPlanPer.BrojNaRedici

        'vo slucaj da dodadam ist artikal vo LStakenii
        GreskaProv.SetError(lstPlanPer, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""
        ' Every non-blank trimmed code is compared with each later row. Rows 1 "A1" and 3 " A1 "
        ' report IstiArt with " (A1)" and return False before StavkiArt is touched.
        For i = 1 To PBrZap
            Dim sArtOd As String = lstPlanPer.Pole("art", i).Trim
            If sArtOd <> "" Then
                For j = i + 1 To PBrZap
                    If lstPlanPer.Pole("art", j).Trim = sArtOd Then
                        Msg.Por("IstiArt", " (" + sArtOd + ")")
                        Return False
                    End If
                Next
            End If
        Next
        ReDim Stavki(-1)
        ' When the grid has no rows, MojPlanPer.StavkiArt is not assigned and keeps its earlier
        ' value.
        If PBrZap > 0 Then
            ' The array gets PBrZap + 1 slots, and j counts only the rows that have a code. Rows
            ' "A1", "", "B2" give PBrZap 3 and j ending at 1.
            ReDim Stavki(PBrZap)
            j = -1
            For i = 0 To PBrZap - 1
                If lstPlanPer.Pole("art", i + 1).Trim <> "" Then
                    j = j + 1
                    Stavki(j).Sifra_Art = lstPlanPer.Pole("art", i + 1).Trim
                    Stavki(j).ImeArt = lstPlanPer.Pole("imeart", i + 1)
                    ' Konv.TxtVoDec converts each column's text to a decimal; Den8 to Den10 are
                    ' not in the grid and are always set to 0.
                    Stavki(j).Den1 = Konv.TxtVoDec(lstPlanPer.Pole("den1", i + 1))
                    Stavki(j).Den2 = Konv.TxtVoDec(lstPlanPer.Pole("den2", i + 1))
                    Stavki(j).Den3 = Konv.TxtVoDec(lstPlanPer.Pole("den3", i + 1))
                    Stavki(j).Den4 = Konv.TxtVoDec(lstPlanPer.Pole("den4", i + 1))
                    Stavki(j).Den5 = Konv.TxtVoDec(lstPlanPer.Pole("den5", i + 1))
                    Stavki(j).Den6 = Konv.TxtVoDec(lstPlanPer.Pole("den6", i + 1))
                    Stavki(j).Den7 = Konv.TxtVoDec(lstPlanPer.Pole("den7", i + 1))
                    Stavki(j).Den8 = 0
                    Stavki(j).Den9 = 0
                    Stavki(j).Den10 = 0
                End If
            Next
            ' The array is trimmed to the rows actually filled; two filled rows leave indices 0 to
            ' 1, and all-blank rows leave j at -1 and an empty array.
            ReDim Preserve Stavki(j)
            MojPlanPer.StavkiArt = Stavki
        End If
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is off while an editor inside the grid has focus.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Shows the object field again each time the customer code is entered, since
    ''' ZemiListaObjIDrugo may have hidden it.
    ''' </summary>
    Private Sub txtSifKup_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifKup.Enter
        lblSifra_Obj.Visible = True
        lstObj.Visible = True
    End Sub

    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifKup.Validated
        With MojPlanPer
            ' The code is stored even when blank, but the object list is reloaded only for a
            ' non-blank trimmed code, and the current Sifra_Obj is passed so it can be selected
            ' again.
            .Sifra_Kup = txtSifKup.Text
            Dim SifKup As String = .Sifra_Kup.Trim
            If SifKup <> "" Then
                ZemiListaObjIDrugo(.Sifra_Kup, .Sifra_Obj)
            End If
        End With
    End Sub

    Private Sub lstObj_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles lstObj.Validated
        MojPlanPer.Sifra_Obj = lstObj.SelektiranaSifra()
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim StrMeni() As String = {"", "a-nar-skr", "a-planper", "a-plan_pvo", "a-plan_isp", "a-pregl_nednar"}
        Return StrMeni
    End Function

    ''' <summary>
    ''' Rebuilds lstObj for a customer and sets MojPlanPer.Sifra_Obj. The stored procedure is
    ''' queried only when the customer record loads and its ImaObj is "D".
    ''' </summary>
    Private Sub ZemiListaObjIDrugo(ByVal SifKup As String, ByVal SifObj As String)
        Dim SifraObj As String
        Dim SoobjektRab As New BazaKomint
        Dim grObj, d As Decimal

        Dim MakPod As Boolean
        Dim tmpErrFatal As Greski

        d = 0
        lstObj.BrisiCelaLista()

        MakPod = SoobjektRab.Podigni(SifKup, PodigniOpcii.Postoecki, tmpErrFatal)
        ' A customer that cannot be loaded is treated the same as one with ImaObj "N".
        If MakPod Then SifraObj = SoobjektRab.ImaObj Else SifraObj = "N"
        If SifraObj = "D" Then  'klientot ima objekti

            Dim Nas As String
            Dim SifObjTek As String
            Dim OKkom As Boolean
            Dim CmdObj As New SqlClient.SqlCommand
            Dim myReader As SqlClient.SqlDataReader

            Dim Sifra As String = "SP_PregledKObjekti"
            Dim MyCmd As SqlClient.SqlCommand
            Dim SqlEx As System.Exception
            Try
                MyCmd = CmdObj
                With MyCmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = Sifra
                    .Connection = modPrv.cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters.Item("@Greska").Direction = ParameterDirection.InputOutput
                    myReader = .ExecuteReader(CommandBehavior.Default)
                    ' Rows are read only when the @Greska parameter comes back as 0.
                    If Convert.ToInt32(.Parameters.Item("@Greska").Value) = 0 Then OKkom = True Else OKkom = False
                    If OKkom Then
                        Do While myReader.Read
                            SifObjTek = myReader("Sifra_Obj").ToString
                            Nas = myReader("ImeObj").ToString
                            lstObj.Dodaj(SifObjTek, Nas)
                            ' d counts the objects whose code is not "0", so a list holding only
                            ' code "0" counts as empty and is hidden.
                            If SifObjTek <> "0" Then d += 1
                        Loop
                        lstObj.OdberiZapis(SifObj, False)
                    End If
                    myReader.Close()
                End With
            Catch SqlEx
                OKkom = False
                MessageBox.Show(SqlEx.GetBaseException.ToString & " " & SqlEx.Message)
                If Not myReader Is Nothing AndAlso Not myReader.IsClosed Then myReader.Close()
            End Try
        End If

        ' With at least one real object, the selected code is stored and the field is shown.
        ' Otherwise Sifra_Obj is cleared and the field is hidden, with a Tab sent first if lstObj
        ' has focus so that focus does not stay on a hidden control.
        If d > 0 Then
            MojPlanPer.Sifra_Obj = lstObj.SelektiranaSifra()
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MojPlanPer.Sifra_Obj = ""
            If Me.ActiveControl Is lstObj Then SendKeys.Send(vbTab)
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Copies Den1's text into Den2 to Den5 only where those convert to 0; Den6 and Den7 are left
    ''' alone. With Den1 "10" and Den3 "4", Den2, Den4 and Den5 become "10".
    ''' </summary>
    Private Sub txtDen1_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDen1.Validated
        If Konv.TxtVoDec(txtDen2.Text) = 0 Then txtDen2.Text = txtDen1.Text
        If Konv.TxtVoDec(txtDen3.Text) = 0 Then txtDen3.Text = txtDen1.Text
        If Konv.TxtVoDec(txtDen4.Text) = 0 Then txtDen4.Text = txtDen1.Text
        If Konv.TxtVoDec(txtDen5.Text) = 0 Then txtDen5.Text = txtDen1.Text
        MojPlanPer.ForsCepnat()
    End Sub

    Public Overrides Sub CloseIscisti()
        ' The grid is disposed explicitly when the form is cleaned up.
        lstPlanPer.Dispose()
    End Sub
End Class
