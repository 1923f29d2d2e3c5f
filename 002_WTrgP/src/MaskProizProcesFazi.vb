' Edits the ordered list of phases of one production process through a BazaProizProcesFazi object
' whose fields and events it shares. NacrtajEkran builds the header fields and an editable grid
' whose columns depend on TekParam.Zemjod. Data flows from the object to the grid in
' MojProizProcesFazi_DodeliOdObj, which runs when the object raises DodeliOdObj or when OdPocetok
' calls it. Data flows back from the grid to the object in ProveriStavki during the acceptance
' check. Focus handlers keep bGridAktiven current, so preview navigation is refused while a grid
' field is being edited.
Partial Class MaskProizProcesFazi

    ''' <summary>
    ''' Working copy of the phase rows. It is filled from the object on load and from the grid on
    ''' check, then handed to the object.
    ''' </summary>
    Private Stavki() As BazaProizProcesFazi.ProcesFazi
    ''' <summary>
    ''' True while one of the grid's editor fields has focus; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private WithEvents MojProizProcesFazi As BazaProizProcesFazi

    Public Sub New(ByVal LokObj As BazaProizProcesFazi, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojProizProcesFazi = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-gr", 870, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Gusta)

        Dim LstFontB As New Font(fontTekNum, 10)
        Dim LstFontBN As New Font(fontTek, 10)

        NovGroup(grboxOsn)

        DodPoleOpis("p-proces", 6, lblSifra_PProces, txtSifra_PProces, lblImePProces, 10)

        NadoluTekMe(0.4!)

        ' With Zemjod "D" the receiving and requisition fields are not placed, but ProveriStavki
        ' still copies their text into every row.
        If TekParam.Zemjod <> "D" Then

            DodPoleOpis("faza-priem", 6, lblSifra_PFaza_Priem, txtSifra_PFaza_Priem, lblImeSifra_PFaza_Priem, 10)
            DodPoleOpis("faza-treb", 6, lblSifra_PFaza_Treb, txtSifra_PFaza_Treb, lblImeSifra_PFaza_Treb, 10)
        End If

        NadoluTekMe(0.2!)

        ZavrsiGroup(850)

        NovBezGroup()

        Dim bIV As Boolean = False
        If TekParam.Zemjod = "D" Then bIV = True

        lstProizProcesFazi = New NasLstEd("lstMarkPlanOpst", 18, 150, 800, 240, Nothing, True, LstFontB, LstFontBN)
        lstProizProcesFazi.MozeBrisenjeRed = True

        With lstProizProcesFazi
            .PocniCrtanje()

            .DodajKolona("RbrFaza", resTek.GetStrRob("m-rbr"), txtRbrFaza, 60, False, Nothing)
            .DodajKolona("Sifra_PFaza", resTek.GetStrRob("Sifra"), txtSifra_PFaza, 60, False, Nothing)
            .DodajKolona("Ime_PFaza", resTek.GetStrRob("p-faza"), txtIme_PFaza, 200, True, Nothing)
            .DodajKolona("DodOpisFaza", resTek.GetStrRob("m-opis"), txtDodOpisFaza, 250, False, Nothing)

            ' For Zemjod "D" the four kalo columns get width 0, and their editors are not added to
            ' the form below.
            .DodajKolona("Kalo1", resTek.GetStrRob("m-kalo1"), txtSifra_Faza_Kalo1, IIf(TekParam.Zemjod = "D", 0, 60), bIV, Nothing)
            .DodajKolona("ImeKalo1", resTek.GetStrRob("Ime"), txtImeKalo1, IIf(TekParam.Zemjod = "D", 0, 150), bIV, Nothing)
            .DodajKolona("Kalo2", resTek.GetStrRob("m-kalo2"), txtSifra_Faza_Kalo2, IIf(TekParam.Zemjod = "D", 0, 60), bIV, Nothing)
            .DodajKolona("ImeKalo2", resTek.GetStrRob("Ime"), txtImeKalo2, IIf(TekParam.Zemjod = "D", 0, 150), bIV, Nothing)
            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' The process code field clears bGridAktiven on Enter, and every grid editor sets it.
            DodajHandleri()

            .Pocni()
        End With

        If TekParam.Zemjod = "D" Then
            Me.Controls.AddRange(New Control() {lstProizProcesFazi, txtRbrFaza, txtSifra_PFaza, txtIme_PFaza, txtDodOpisFaza})


        Else
            Me.Controls.AddRange(New Control() {lstProizProcesFazi, txtRbrFaza, txtSifra_PFaza, txtIme_PFaza, txtDodOpisFaza, txtSifra_Faza_Kalo1, txtImeKalo1, txtSifra_Faza_Kalo2, txtImeKalo2})

        End If
        txtSifra_PProces.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra_PProces.Enter, AddressOf Pole_Enter
        AddHandler txtRbrFaza.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_PFaza.Enter, AddressOf Pole_Enter1
        AddHandler txtIme_PFaza.Enter, AddressOf Pole_Enter1
        AddHandler txtDodOpisFaza.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Faza_Kalo1.Enter, AddressOf Pole_Enter1
        AddHandler txtImeKalo1.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Faza_Kalo2.Enter, AddressOf Pole_Enter1
        AddHandler txtImeKalo2.Enter, AddressOf Pole_Enter1
    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_PProces


        ' After load, the header group is shifted 20 down and the form is widened.
        grboxOsn.Top += 20

        Me.Width = 1100


    End Sub


    Protected Overloads Overrides Function DrugoProveriAkc() As Boolean
        Dim Bese As Boolean = ProveriStavki()

        Return Bese
    End Function
    ''' <summary>
    ''' Always returns True, so acceptance never fails here; it only moves grid data into the
    ''' object.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer

        Dim BrojStavki As Integer = lstProizProcesFazi.BrojNaRedici

        GreskaProv.SetError(lstProizProcesFazi, "")
        oForm.staPrv.Panels(0).Text = ""
        ' Empties the working array first. When the grid has no rows, the object's Stavki is left
        ' untouched and the check still passes.
        ReDim Stavki(-1)

        If BrojStavki > 0 Then
            ' One slot is made per grid row, plus one spare. Rows with a blank phase code are
            ' skipped, and ReDim Preserve below trims the array to the filled count. Example: with
            ' three rows and row 2 blank, indices 0 and 1 are filled and Stavki ends with two
            ' items. If all rows are blank, imamStavka stays -1 and the array ends empty.
            ReDim Stavki(BrojStavki)
            Dim imamStavka As Integer = -1
            Dim TekstPoraka As String
            For i = 0 To BrojStavki - 1
                ' Grid rows are addressed from 1, hence i + 1.
                If lstProizProcesFazi.Pole("Sifra_PFaza", i + 1).Trim() <> "" Then
                    TekstPoraka = ""
                    imamStavka = imamStavka + 1
                    Stavki(imamStavka).RbrFaza = Konv.ObjVoStr(lstProizProcesFazi.Pole("RbrFaza", i + 1))
                    Stavki(imamStavka).Sifra_PFaza = Konv.ObjVoStr(lstProizProcesFazi.Pole("Sifra_PFaza", i + 1))
                    Stavki(imamStavka).Ime_PFaza = Konv.ObjVoStr(lstProizProcesFazi.Pole("Ime_PFaza", i + 1))
                    Stavki(imamStavka).DodOpisFaza = Konv.ObjVoStr(lstProizProcesFazi.Pole("DodOpisFaza", i + 1))
                    Stavki(imamStavka).Sifra_Faza_Kalo1 = Konv.ObjVoStr(lstProizProcesFazi.Pole("Kalo1", i + 1))
                    Stavki(imamStavka).ImeKalo1 = Konv.ObjVoStr(lstProizProcesFazi.Pole("ImeKalo1", i + 1))
                    Stavki(imamStavka).Sifra_Faza_Kalo2 = Konv.ObjVoStr(lstProizProcesFazi.Pole("Kalo2", i + 1))
                    Stavki(imamStavka).ImeKalo2 = Konv.ObjVoStr(lstProizProcesFazi.Pole("ImeKalo2", i + 1))
                    ' The header receiving and requisition codes are stored on every row.
                    ' DodeliOdObj reads them back from the first row only.
                    Stavki(imamStavka).Sifra_PFaza_Priem = txtSifra_PFaza_Priem.Text.Trim
                    Stavki(imamStavka).Sifra_PFaza_Treb = txtSifra_PFaza_Treb.Text.Trim

                End If
            Next
            ReDim Preserve Stavki(imamStavka)
            MojProizProcesFazi.Stavki = Stavki
        End If
        Return True
    End Function
    Private Sub Pole_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False

    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True

    End Sub

    ''' <summary>
    ''' Row-change callback for the grid; it returns True for any row index without checking it.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True


    End Function

    Protected Overloads Overrides Sub OdPocetok()
        ' Resets the object, then refills the grid from it by calling the handler directly, and
        ' finally clears the header fields, with focus on the process code.
        MojProizProcesFazi.Odnovo()
        MojProizProcesFazi_DodeliOdObj()

        Me.ActiveControl = txtSifra_PProces
        txtSifra_PProces.Text = ""
        txtSifra_PFaza_Priem.Text = ""
        txtSifra_PFaza_Treb.Text = ""
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid editor has focus.
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

    Private Sub MojProizProcesFazi_DodeliOdObj() Handles MojProizProcesFazi.DodeliOdObj
        Dim i As Integer
        Dim VidStavki As String()
        With MojProizProcesFazi

            ' UBound of an empty array is -1. The copy and the loop then do nothing, and the
            ' receiving and requisition fields are cleared.
            Dim BrStavki As Integer = UBound(.Stavki)


            ' The working array is rebuilt with the object's element count, so later grid edits
            ' reach the object only when ProveriStavki assigns them.
            ReDim Stavki(BrStavki)

            Array.Copy(.Stavki, Stavki, BrStavki + 1)
            If BrStavki >= 0 Then
                txtSifra_PFaza_Priem.Text = Konv.ObjVoStr(Stavki(0).Sifra_PFaza_Priem)
                txtSifra_PFaza_Treb.Text = Konv.ObjVoStr(Stavki(0).Sifra_PFaza_Treb)
            Else
                txtSifra_PFaza_Priem.Text = ""
                txtSifra_PFaza_Treb.Text = ""
            End If
            ' The grid is cleared and redrawn. The order of values in VidStavki must match the
            ' column order set in NacrtajEkran.
            lstProizProcesFazi.PocniCrtanje()
            lstProizProcesFazi.BrisiLista()
            For i = 0 To BrStavki

                VidStavki = {Stavki(i).RbrFaza, _
                        Stavki(i).Sifra_PFaza, _
                        Stavki(i).Ime_PFaza, _
                        Stavki(i).DodOpisFaza, _
                        Stavki(i).Sifra_Faza_Kalo1, _
                        Stavki(i).ImeKalo1, _
                        Stavki(i).Sifra_Faza_Kalo2, _
                        Stavki(i).ImeKalo2}

                lstProizProcesFazi.DodajRedica(VidStavki)
            Next
            ' An empty trailing row is appended for entering a new phase, as in NacrtajEkran.
            lstProizProcesFazi.DodajRedica()
            lstProizProcesFazi.ZavrsiCrtanjeBezFokus()
            lstProizProcesFazi.PocniBezFokus()

        End With
    End Sub

    ''' <summary>
    ''' Scans the grid rows and returns False at the first one whose phase code or ordinal equals
    ''' the editor fields, reporting its 1-based row number. It returns True when no row matches.
    ''' </summary>
    Private Function DuplaStavka() As Boolean
        Dim i As Integer
        Dim redBroj As Integer
        Dim BrojStavki As Integer = lstProizProcesFazi.BrojNaRedici
        For i = 0 To BrojStavki - 1
            Dim sifra_SKomint As String = lstProizProcesFazi.Pole("Sifra_PFaza", i + 1)
            redBroj = lstProizProcesFazi.Pole("RbrFaza", i + 1)
            If sifra_SKomint = txtSifra_PFaza.Text.Trim OrElse redBroj = Konv.ObjVoStr(txtRbrFaza.Text) Then
                Msg.Por("dupla-stavka", "#" & (i + 1).ToString)
                Return False
            End If
        Next
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return True
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function
    Protected Overrides Sub CistPregled()
        IzvMatic.PreglProizProcesFazi("G")


    End Sub

    ''' <summary>
    ''' Pushes the process code to the object once the field passes validation.
    ''' </summary>
    Private Sub txtSifra_PProces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_PProces.Validated
        MojProizProcesFazi.Sifra_PProces = txtSifra_PProces.Text
    End Sub

End Class
