''' <summary>
''' Edits quantity-discount ranges for one code, which is a division when TekParam.PodelArtZaRabat
''' is "V" and an article category otherwise. The ranges are edited in a NasLstEd grid with
''' from-quantity, to-quantity and discount columns. On load, DodeliOdObj copies the object's Stavki
''' and refills the grid, leaving one blank row at the end. On acceptance, ProveriStavki rejects
''' duplicate ranges, collects the complete rows and hands them to the object. Entering the code
''' field or a grid editor sets bGridAktiven, and preview navigation is refused while the grid is
''' active.
''' </summary>
Public Class MaskUslKolRabArt

    Private WithEvents MojUslKolRabArt As BazaUslKolRabArt

    Private WithEvents txtSifra_Podelba As TugaSifra
    Private WithEvents lstSostav As NasLstEd

    Dim bGridAktiven As Boolean = False

    Dim GreskaProv As New ErrorProvider
    Dim lblSifra_Podelba As New Label
    Dim lblImePodelba As New Label
    Dim grboxOsn As New GroupBox
    Dim grboxGrid As New GroupBox


    ''' <summary>
    ''' Local copy of the rows, filled from the object on load and rebuilt from the grid on
    ''' acceptance.
    ''' </summary>
    Dim Stavki() As BazaUslKolRabArt.StrUslKolRabArt

    Dim txtOd_Kolic As New OpstTextBox
    Dim txtDo_Kolic As New OpstTextBox
    Dim txtRabat As New OpstTextBox

    Dim sPoraka As String = ""
    Dim OpisKod As String = ""

    Sub New(ByVal LokObj As BazaUslKolRabArt, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        MojUslKolRabArt = LokObj

        ' Any value other than "V", including an empty one, selects the article-category lookup.
        ' NacrtajEkran reads both OpisKod and txtSifra_Podelba.
        If TekParam.PodelArtZaRabat = "V" Then
            txtSifra_Podelba = New TugaSifra("Divizii", 6, lblImePodelba, GreskaProv, False)
            OpisKod = "p-divizija"
        Else
            txtSifra_Podelba = New TugaSifra("KatArt", 6, lblImePodelba, GreskaProv, False)
            OpisKod = "p-art"
        End If

    End Sub


    Protected Overrides Sub NacrtajEkran()
        Dim IzmFont As Integer = 10
        Dim Font1 As New Font(TekProm.fontTekNum, IzmFont)
        Dim Font2 As New Font(TekProm.fontTek, IzmFont)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 500, TekProm.fontTekNum, 9, 590)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)     'Gusta maska

        NovGroup(grboxOsn)
        DodPoleOpis(OpisKod, 6, lblSifra_Podelba, txtSifra_Podelba, lblImePodelba, 20)

        lstSostav = New NasLstEd("sostav", 30, 120, 360, 200, Nothing, True, Font1, Font2)
        With lstSostav
            .PocniCrtanje()
            ' The column keys "odkolic", "dokolic" and "rabat" must match the names ProveriStavki
            ' passes to Pole.
            .DodajKolona("odkolic", resTek.GetStrRob("m-kolicina_od"), txtOd_Kolic, 100, False, Nothing)
            .DodajKolona("dokolic", resTek.GetStrRob("m-kolicina_do"), txtDo_Kolic, 100, False, Nothing)
            .DodajKolona("rabat", resTek.GetStrRob("m-rabat"), txtRabat, 100, False, Nothing)
            ' With no values this adds an empty row for new entry.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()

            'Prv start ...
            .MozeBrisenjeRed = True
            .Pocni()

        End With

        ZavrsiGroup(550)

        ' The editor text boxes are added to the form next to the grid.
        Controls.AddRange(New Control() {lstSostav, txtOd_Kolic, txtDo_Kolic, txtRabat})

    End Sub

    Private Sub DodajHandleri()

        AddHandler txtSifra_Podelba.Enter, AddressOf Pole_Enter

        AddHandler txtOd_Kolic.Enter, AddressOf Pole_Enter1
        AddHandler txtDo_Kolic.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat.Enter, AddressOf Pole_Enter1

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
        Me.ActiveControl = txtSifra_Podelba
    End Sub

    Protected Overrides Sub OdPocetok()

        MojUslKolRabArt.Odnovo()
        MojUslKolRabArt_DodeliOdObj()

        Me.ActiveControl = txtSifra_Podelba
    End Sub


    Private Sub MojUslKolRabArt_DodeliOdObj() Handles MojUslKolRabArt.DodeliOdObj
        Dim I As Integer
        Dim iUB As Integer

        With MojUslKolRabArt

            txtSifra_Podelba.Text = .Sifra_Art

            ' Example: an object with three rows gives iUB 2, so three elements are copied. An
            ' empty array gives -1, and then only the blank row is shown.
            iUB = UBound(.Stavki)
            ReDim Stavki(iUB)
            Array.Copy(.Stavki, Stavki, iUB + 1)
        End With
        With lstSostav
            .PocniCrtanje()
            .BrisiLista()

            For I = 0 To iUB
                Dim oStavki() As String = {Stavki(I).Od_Kolic, Stavki(I).Do_Kolic, Stavki(I).Rabat}

                .DodajRedica(oStavki)

            Next I

            ' The trailing empty row leaves room to type a new range.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim bOK As Boolean

        bOK = ProveriStavki()

        DrugoProveriAkc = bOK

    End Function

    Private Function ProveriStavki() As Boolean

        ' Grid rows are numbered from 1 up to BrojNaRedici.
        Dim MaxRedica As Integer = lstSostav.BrojNaRedici
        Dim W As Integer = 1
        Dim I, J As Integer
        Dim OdKolTek, DoKolTek, OdKolRed, DoKolRed As String

        'Test za ako ima isti redovi ...
        For I = W To MaxRedica

            OdKolTek = lstSostav.Pole("odkolic", I).Trim
            DoKolTek = lstSostav.Pole("dokolic", I).Trim

            ' A row whose from-quantity is empty is never used as the first of a compared pair.
            If OdKolTek <> "" Then
                For J = I + 1 To MaxRedica

                    OdKolRed = lstSostav.Pole("odkolic", J).Trim
                    DoKolRed = lstSostav.Pole("dokolic", J).Trim

                    ' Only the trimmed texts of both bounds are compared and the discount is
                    ' ignored. Example: rows 2 and 4 both set to 10 and 20 report "r. 2, 4", and
                    ' the object is left unchanged.
                    If OdKolTek = OdKolRed AndAlso DoKolTek = DoKolRed Then
                        Msg.Por("IstiRedovi", "r. " & I.ToString & ", " & J.ToString)
                        Return False
                    End If

                Next
            End If

        Next

        ' With no grid rows, the object receives an empty array.
        ReDim Stavki(-1)
        If MaxRedica > 0 Then

            ' MaxRedica+1 slots are more than enough, since at most MaxRedica rows qualify.
            ReDim Stavki(MaxRedica)
            J = -1

            For I = 1 To MaxRedica

                ' A row is kept only if all three cells are filled. Partial rows, including the
                ' trailing blank, are dropped without a message.
                If lstSostav.Pole("odkolic", I).Trim <> "" AndAlso _
                    lstSostav.Pole("dokolic", I).Trim <> "" AndAlso _
                    lstSostav.Pole("rabat", I).Trim <> "" Then
                    J += 1
                    With Stavki(J)
                        .Od_Kolic = lstSostav.Pole("odkolic", I).Trim
                        .Do_Kolic = lstSostav.Pole("dokolic", I).Trim
                        .Rabat = lstSostav.Pole("rabat", I).Trim

                        ' An empty parameter is stored as "A".
                        If TekParam.PodelArtZaRabat <> "" Then
                            .Tip_Podelba = TekParam.PodelArtZaRabat
                        Else
                            .Tip_Podelba = "A"
                        End If

                    End With
                End If
            Next I

            ' Example: three rows with row 2 incomplete leave J at 1, so two elements remain. If
            ' no row qualifies, J stays -1 and the array is empty.
            ReDim Preserve Stavki(J)
        End If

        MojUslKolRabArt.Stavki = Stavki

        Return True


    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return {"a-avtkont", "a-ktoan"}
    End Function

    Private Sub txtSifra_Podelba_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Podelba.Validated
        ' The code is stored as typed, without trimming.
        MojUslKolRabArt.Sifra_Art = txtSifra_Podelba.Text
    End Sub



End Class
