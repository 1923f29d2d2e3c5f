''' <summary>
''' Edits norm definitions in a BazaDefNormi record: a machine code and an operation code in a
''' header group, plus a grid of articles, each with a brivalin count. MojDefNormi_DodeliOdObj
''' copies the record's items into Stavki and rebuilds the grid from them, always leaving one empty
''' row at the end. On accept, DrugoProveriAkc calls ProveriStavki, which rebuilds Stavki from the
''' grid rows that have an article code and hands that array back to the record. Enter handlers
''' track whether a header field or a grid editor has focus, and preview navigation is refused while
''' a grid editor does. Repeated article codes are rejected when the user leaves the article cell.
''' </summary>
Public Class MaskDefNormi
    Inherits MaskOpst
    ''' <summary>
    ''' True while a grid editor has focus and false while a header code field has it; only
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblMasina As New System.Windows.Forms.Label
    Dim lblOper As New System.Windows.Forms.Label
    Dim lblImeMasina As New System.Windows.Forms.Label 'se cita kako Ime
    Dim lblImeOper As New System.Windows.Forms.Label
    Dim WithEvents txtSifMasina As New TugaSifra("Masini", 15, lblImeMasina, True, GreskaProv, False)
    Dim WithEvents txtSifOperacija As New TugaSifra("OperaciiNaMasini", 20, lblImeOper, True, GreskaProv, False)
    Dim txtImeArt As New OpstTextBox
    Dim WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Dim WithEvents lstDefNormi As NasLstEd
    Dim WithEvents txtBrivalin As New NumTextBox
    Dim grboxOsn As New GroupBox
    ''' <summary>
    ''' Working copy of the items, filled from the record in MojDefNormi_DodeliOdObj and from the
    ''' grid in ProveriStavki.
    ''' </summary>
    Dim Stavki() As BazaDefNormi.DefNormi
    Dim sPoraka As String = ""

    Dim bImaDaOdisNaLin As Integer = 0
    Dim WithEvents MojDefNormi As BazaDefNormi

    Public Sub New(ByVal LokObj As BazaDefNormi, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        MojDefNormi = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontLista As New Font(TekProm.fontTekNum, 10)
        Dim fontGrid As New Font(TekProm.fontTek, 10)


        'Dodadeno za error provider
        GreskaProv.ContainerControl = Me
        'Operacii za osnovnata forma
        OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        'Operacii za osnovniot GroupBox
        NovGroup(grboxOsn)
        DodPoleOpis("masina", 6, lblMasina, txtSifMasina, lblImeMasina, 30)
        DodPoleOpis("operacija", 6, lblOper, txtSifOperacija, lblImeOper, 30)
        ZavrsiGroup(500)

        ' The column keys sifArt, imeArt and brivalin are read back through Pole in ProveriStavki and
        ' ProvIstiArt, so renaming one here means renaming it there too.
        lstDefNormi = New NasLstEd("lpop", 12, 120, 600, 400, Nothing, True, _
                                   fontLista, fontGrid)
        lstDefNormi.MozeBrisenjeRed = True
        With lstDefNormi
            .PocniCrtanje()
            ' Leaving the article cell runs txtSifraArt_Izlez, which rejects a code already used
            ' on another row.
            .DodajKolona("sifArt", modPrv.resTek.GetStrRob("p-sif_art"), _
                            txtSifArt, 130, False, AddressOf txtSifraArt_Izlez)
            .DodajKolona("imeArt", modPrv.resTek.GetStrRob("m-imeart"), _
                            txtImeArt, 300, True, Nothing)
            .DodajKolona("brivalin", modPrv.resTek.GetStrRob("brivalin"), txtBrivalin, 130, False, Nothing)
            ' Adds one empty row so the grid is ready for typing a first item.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed always returns True, so moving to a new row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Enter handlers are attached after the columns exist and before the grid is started.
            DodajHandleri()
            .Pocni()
        End With
        ' The grid's cell editors are added to the form's controls next to the grid itself.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstDefNormi, txtSifArt, txtImeArt, txtBrivalin})
        txtSifMasina.DelOdKluc = True
        txtSifOperacija.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        ' Header code fields clear bGridAktiven and grid editors set it, which switches
        ' MozePreviewNavig.
        AddHandler txtSifMasina.Enter, AddressOf Pole_Enter
        AddHandler txtSifOperacija.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtBrivalin.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        OdiVoNovRed = True
    End Function

    Protected Overrides Sub DrugoLoad()
        'Postavuvam da MI go fokusira prviot kopce(ova pred ErrorProo
        'zatoa sto predhodno go setira naredniot kopce)
        Me.ActiveControl = txtSifMasina
        ' After load the form is widened to 650 and made 50 taller than its base height to fit the
        ' grid.
        Me.Width = 650
        Me.Height = Me.Height + 50
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' Acceptance can fail only through ProveriStavki, which always returns True, so this step
        ' only gathers the grid rows into the record.
        DrugoProveriAkc = ProveriStavki()
    End Function

    Private Function ProveriStavki() As Boolean
        Dim StukiNaGrid As Integer = lstDefNormi.BrojNaRedici
        Dim i, j As Integer
        GreskaProv.SetError(lstDefNormi, "")
        oForm.staPrv.Panels(0).Text = ""
        ' Starts from an empty array. If the grid has no rows, StavkiDefNormi is not assigned and
        ' the record keeps its earlier items.
        ReDim Stavki(-1)
        If StukiNaGrid > 0 Then
            ' Sized to one more slot than there are rows; j counts the rows kept, starting at -1.
            ' Example: with 3 rows and a blank code on row 2, j ends at 1 and the ReDim Preserve
            ' below keeps two items. With every code blank, j stays -1 and the array ends up
            ' empty.
            ReDim Stavki(StukiNaGrid)
            j = -1
            For i = 0 To StukiNaGrid - 1

                ' Pole takes 1-based row numbers, so the 0-based loop index is shifted by one.
                If Not lstDefNormi.Pole("sifArt", i + 1).Trim = "" Then
                    j = j + 1
                    Stavki(j).sifra_Art = lstDefNormi.Pole("sifArt", i + 1).Trim
                    Stavki(j).ime_Art = lstDefNormi.Pole("imeArt", i + 1).Trim
                    ' The count cell is converted to a 64-bit integer through Konv.ObjVoInt64.
                    Stavki(j).brivalin = Konv.ObjVoInt64(lstDefNormi.Pole("brivalin", i + 1))
                End If
            Next
            ReDim Preserve Stavki(j)
            MojDefNormi.StavkiDefNormi = Stavki
        End If

        Return True
    End Function

    Protected Overrides Sub OdPocetok()
        MojDefNormi.Odnovo()
        MojDefNormi_DodeliOdObj()
        If txtSifMasina.Visible And txtSifOperacija.Enabled Then Me.ActiveControl = txtSifMasina
    End Sub

    Private Sub MojDefNormi_DodeliOdObj() Handles MojDefNormi.DodeliOdObj
        txtSifMasina.Text = MojDefNormi.Sifra_Mas
        txtSifOperacija.Text = MojDefNormi.Sifra_OP
        Dim i, MaxStav As Integer


        With MojDefNormi
            ' When the record has no items, UBound gives -1, nothing is copied, and the loop below
            ' adds no rows.
            MaxStav = UBound(.StavkiDefNormi)
            ReDim Stavki(MaxStav)
            Dim Sifra As String = .Sifra_OP

            Array.Copy(.StavkiDefNormi, Stavki, MaxStav + 1)
        End With

        ' The grid is cleared and refilled between PocniCrtanje and the closing calls below.
        lstDefNormi.PocniCrtanje()
        lstDefNormi.BrisiLista()

        For i = 0 To MaxStav
            ' Cell values follow the column order: article code, article name, brivalin.
            Dim Stavka(2) As String

            Stavka(0) = Stavki(i).sifra_Art
            Stavka(1) = Stavki(i).ime_Art
            Stavka(2) = Stavki(i).brivalin.ToString


            lstDefNormi.DodajRedica(Stavka)
        Next i
        ' Trailing empty row for new entries after the loaded items.
        lstDefNormi.DodajRedica()
        ' Both calls finish without taking focus, so focus stays where DrugoLoad or OdPocetok put
        ' it.
        lstDefNormi.ZavrsiCrtanjeBezFokus()
        lstDefNormi.PocniBezFokus()
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        ' Record navigation buttons are turned off for this form, while the overview button stays
        ' on.
        MozeKopceNavig = False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        MozeKopcePregled = True
    End Function


    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid editor has focus.
        If bGridAktiven Then
            MozePreviewNavig = False
        Else
            MozePreviewNavig = True
        End If
    End Function

    Private Sub txtSifMasina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifMasina.Validated
        MojDefNormi.Sifra_Mas = txtSifMasina.Text
    End Sub
    Private Sub txtSifOperacija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOperacija.Validated
        MojDefNormi.Sifra_OP = txtSifOperacija.Text

    End Sub
    ''' <summary>
    ''' Printing the current record does nothing for this form.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PregDefNormi("G")
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' Menu keys listed on the form's left side.
        Dim sPom As String() = {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
        Return sPom
    End Function

    Private Function txtSifraArt_Izlez() As Boolean
        Dim KadeDupla As Integer
        ' The current row is passed so that it is not counted as a duplicate of itself. On a
        ' duplicate the user is shown the other row's number, the code is cleared, and leaving the
        ' cell is refused.
        If ProvIstiArt(txtSifArt.Text.Trim(), lstDefNormi.TekovnaRedica, KadeDupla) = True Then
            Msg.Kazi("art-poveke-stv", ". # " & KadeDupla.ToString)
            txtSifArt.Text = ""
            Return False
        End If
        Return True
    End Function

    Private Function ProvIstiArt(ByVal wSifArt As String, _
                                ByVal NaKojaRedica As Integer, _
                                ByRef KadeDupla As Integer) As Boolean
        ProvIstiArt = False
        Dim s_sif_art As String
        Dim i As Integer
        ' An empty code is never treated as a duplicate, so several blank rows can exist together.
        If wSifArt = "" Then Exit Function
        With lstDefNormi

            ' The first other row whose stored code equals the given trimmed code wins. Example:
            ' with the same code on rows 1 and 3, editing row 3 gives KadeDupla = 1.
            For i = 1 To .BrojNaRedici
                s_sif_art = .Pole("sifArt", i)
                If s_sif_art = wSifArt Then
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next
        End With
    End Function


End Class
