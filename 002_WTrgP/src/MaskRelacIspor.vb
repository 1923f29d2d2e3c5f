' Edits a BazaRelacIspor record made of a code, a name and a list of city rows, each with a code,
' a name and a visit priority. NacrtajEkran builds the header fields and an editable NasLstEd
' grid. When the record raises DodeliOdObj, its StavkiRelacIspor array is copied into Stavki and
' shown as grid rows. On acceptance, DrugoProveriAkc calls ProveriStavki, which rebuilds Stavki
' from the grid and assigns it back to the record. Enter handlers keep bGridAktiven up to date so
' that preview navigation can be refused while the grid has focus.
Option Strict On
Option Explicit On 

Public Class MaskRelacIspor
    Inherits MaskOpst

    Private WithEvents MojRelacIspor As BazaRelacIspor
    Friend bGridAktiven As Boolean = False

    Private Stavki() As RelacIsporStav
    Private sPoraka As String = ""

    '////////////////////////////////
    'Overrides
    '////////////////////////////////
    Public Sub New(ByVal LokObj As BazaRelacIspor, ByVal AktMoznost As String)
        'Objektot se prenesuva od menito
        'znaci od lokalniot (baza) vo Basic...

        MyBase.New(LokObj, True, AktMoznost)

        'Ova zadolzitelno mora da go napravi vo partial class-ata na Maskata
        InitializeComponent()
        MojRelacIspor = LokObj
        ' The key length 6 matches the width given to the code field in NacrtajEkran.
        txtSifra = New Kluc("RelacIspor", 6, MojRelacIspor, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()

        Dim golema As Integer = 11
        ' Both grid fonts use size 11, while the form itself uses size 9.
        Dim NumFont As New System.Drawing.Font(TekProm.fontTekNum, CType(golema, Single))
        Dim RobFont As New System.Drawing.Font(TekProm.fontTek, CType(golema, Single))

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 650)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-sifrelisp", 6, lblSifra, txtSifra)
        DodPole("m-imerelisp", 25, lblIme, txtIme)
        ZavrsiGroup(624)

        NovBezGroup()

        With cmdVmetniRed
            .Location = New System.Drawing.Point(80, 90)
            .Size = New System.Drawing.Size(120, 22)
            .Text = resTek.GetStrRob("cmd-vmetni-red")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = System.Windows.Forms.FlatStyle.Flat
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdVmetniRed)

        lslRelacIspor = New NasLstEd("relacispor", 30, 120, 550, 370, Nothing, True, NumFont, RobFont)
        With lslRelacIspor
            'Priemi koordinati na lstEdOpst
            .PocniCrtanje()

            'Prvo go dodavas Id-to !!! Id-to treba da odgovara na polinjata vo lista
            .DodajKolona("grad", resTek.GetStrRob("p-sif_grad"), txtSifGrad, 85, False, Nothing)
            .DodajKolona("imegrad", resTek.GetStrRob("p-ime_grad"), txtImeGrad, 280, True, Nothing)
            .DodajKolona("priorposeta", resTek.GetStrRob("m-priorpos"), txtPrior_Poseta, 85, False, Nothing)
            ' The grid starts with one empty row for input.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Only txtSifra, txtIme, txtSifGrad and txtPrior_Poseta get Enter handlers, so
            ' entering txtImeGrad leaves bGridAktiven unchanged.
            Me.DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lslRelacIspor, txtSifGrad, txtImeGrad, txtPrior_Poseta})


    End Sub
    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Me.Pole_Enter
        AddHandler txtIme.Enter, AddressOf Me.Pole_Enter
        AddHandler txtSifGrad.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtPrior_Poseta.Enter, AddressOf Me.Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        ' This callback is registered with PostaviCallBackRutini and always returns True after
        ' calling ForsCepnat on the record.
        MojRelacIspor.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub


    Protected Overrides Sub OdPocetok()
        'znaci ova za prv tekoven, pri Alt+9
        MojRelacIspor.Odnovo()
        ' The argument is ignored by the handler, so an empty string is enough.
        MojRelacIspor_DodeliOdObj("")
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = Me.txtSifra
    End Sub
    Private Sub MojRelacIspor_DodeliOdObj(ByVal ImeRel As String) Handles MojRelacIspor.DodeliOdObj

        Dim iMax As Integer
        Dim i As Integer
        Dim ListRed As String()

        With MojRelacIspor
            iMax = UBound(.StavkiRelacIspor)
            ReDim Stavki(iMax)
            ' An empty StavkiRelacIspor gives iMax = -1, so Stavki becomes empty, nothing is
            ' copied and the fill loop below does not run.
            Array.Copy(.StavkiRelacIspor, Stavki, iMax + 1)
        End With

        txtIme.Text = MojRelacIspor.Ime_RelIspor

        lslRelacIspor.PocniCrtanje()
        lslRelacIspor.BrisiLista()
        For i = 0 To iMax
            ' Priority is converted to text with Konv.ObjVoStr, while the city code and name are
            ' shown as stored.
            ListRed = New String() {Stavki(i).Sifra_Grad, Stavki(i).Ime_Grad, Konv.ObjVoStr(Stavki(i).Prior_Poseta)}
            lslRelacIspor.DodajRedica(ListRed)
        Next i
        ' The trailing empty row lets the user add a new city.
        lslRelacIspor.DodajRedica()
        lslRelacIspor.ZavrsiCrtanjeBezFokus()
        lslRelacIspor.PocniBezFokus()

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        DrugoProveriAkc = ProveriStavki()
        Exit Function
    End Function
    Private Function ProveriStavki() As Boolean
        Dim iMax As Integer
        Dim i As Integer
        Dim brojac As Integer
        Dim pom As String
        ' Grid rows are read with indices 1 to BrojNaRedici.
        iMax = lslRelacIspor.BrojNaRedici
        ' The earlier grid error and the first status panel text are cleared before the check.
        GreskaProv.SetError(lslRelacIspor, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Stavki(-1)

        If iMax > 0 Then

            ' Stavki is sized for every row, then trimmed to the count actually filled.
            ReDim Stavki(iMax)

            brojac = -1
            For i = 1 To iMax
                pom = lslRelacIspor.Pole("grad", i).Trim
                ' Rows with a blank city code are skipped and Rbr stays continuous; for example,
                ' codes "A", "", "B" give two items with Rbr 1 and 2. The city name is not read
                ' back.
                If pom <> "" Then
                    brojac = brojac + 1
                    With Stavki(brojac)
                        .Rbr = brojac + 1
                        .Sifra_Grad = pom
                        .Prior_Poseta = Konv.TxtVoInt(lslRelacIspor.Pole("priorposeta", i))
                    End With
                End If
            Next i

            ' If every row is blank, brojac stays -1 and Stavki ends up empty.
            ReDim Preserve Stavki(brojac)

        End If

        ' Because ProveriStavki always returns True, DrugoProveriAkc never rejects acceptance on
        ' account of the rows.
        MojRelacIspor.StavkiRelacIspor = Stavki
        ProveriStavki = True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid field last received focus.
        If bGridAktiven Then Return False
        Return True
    End Function


    '/////////////////////////////////////
    Private Sub txtSifra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra.Validated
        MojRelacIspor.Sifra_RelIspor = txtSifra.Text.Trim
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojRelacIspor.Ime_RelIspor = txtIme.Text.Trim
    End Sub

    Protected Overrides Sub PecatiTekObjekt()
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-grad", "a-preg_grad"}
    End Function


    Private Sub cmdVmetniRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVmetniRed.Click
        '  ovde vo lista vmetni red
        lslRelacIspor.InsertRedica(lslRelacIspor.TekovnaRedica)
        '  osvezi ja listata
        lslRelacIspor.OsveziOdLista()
        Me.ActiveControl = txtSifGrad

    End Sub


End Class
