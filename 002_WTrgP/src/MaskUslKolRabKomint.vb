' Two data-entry forms, both built on MaskOpst, edit the Stavki array of a bound data object
' through an editable grid. MaskUslKolRabKomint edits one Rabat per division or article-category
' code for a single partner code, and MaskUslKolRabFra edits one Rabat per Od_Kolic/Do_Kolic
' range. In both forms, OdPocetok resets the object and then runs the DodeliOdObj handler, which
' copies the object's Stavki into the grid and adds one blank row. On accept, DrugoProveriAkc
' calls ProveriStavki, which rebuilds Stavki from the filled rows and assigns it back to the
' object. The Enter handlers keep bGridAktiven current, and MozePreviewNavig uses it to block
' preview navigation while a grid editor has focus.
Option Strict Off
Option Explicit On 
Partial Public Class MaskUslKolRabKomint
    Inherits MaskOpst

#Region "Objekti"
    ''' <summary>
    ''' Assigned in the constructor rather than here, because its lookup source depends on
    ''' TekParam.PodelArtZaRabat; NacrtajEkran then uses it as the editor of the "sif-podel" column.
    ''' </summary>
    Private WithEvents txtSifra_Podelba As TugaSifra
    Private WithEvents MojUslKolRabKomint As BazaUslKolRabKomint
    Private WithEvents lstSostav As NasLstEd
#End Region

#Region "Dekl"
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    'Labeli i textboxovi
    Private lblSifra_Komint As New System.Windows.Forms.Label
    Private lblImeKomint As New System.Windows.Forms.Label
    ''' <summary>
    ''' Looks up a 6-character code in "Komint", writes the matching name into lblImeKomint and
    ''' reports problems through GreskaProv.
    ''' </summary>
    Private WithEvents txtSifra_Komint As New TugaSifra("Komint", 6, lblImeKomint, GreskaProv, False)
    Private txtImePodelba As New OpstTextBox

    Private grboxOsn As New GroupBox
    Private grboxGrid As New GroupBox

    ''' <summary>
    ''' Local copy of the rows; ProveriStavki rebuilds it from the grid and hands it to
    ''' MojUslKolRabKomint.Stavki.
    ''' </summary>
    Private Stavki() As BazaUslKolRabKomint.StrUslKolRabKomint
    ''' <summary>
    ''' Resource key for the header of the name column, chosen in the constructor.
    ''' </summary>
    Private OpisKod As String = ""

    Private txtRabat As New OpstTextBox

    Private sPoraka As String = ""

#End Region

    Public Sub New(ByVal LokObj As BazaUslKolRabKomint, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojUslKolRabKomint = LokObj

        ' "V" selects division codes with the header "p-divizija". Every other value, including
        ' empty, selects article categories with "p-art".
        If TekParam.PodelArtZaRabat = "V" Then
            txtSifra_Podelba = New TugaSifra("Divizii", 6, txtImePodelba, GreskaProv, False)
            OpisKod = "p-divizija"
        Else
            txtSifra_Podelba = New TugaSifra("KatArt", 6, txtImePodelba, GreskaProv, False)
            OpisKod = "p-art"
        End If

    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim iPoz As Integer = 10
        Dim fontListNum As New Font(TekProm.fontTekNum, iPoz)
        Dim fontList As New Font(TekProm.fontTek, iPoz)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 500, TekProm.fontTekNum, 9, 590)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovGroup(grboxOsn)
        DodPoleOpis("komint", 6, lblSifra_Komint, txtSifra_Komint, lblImeKomint, 20)


        lstSostav = New NasLstEd("sostav", 30, 120, 360, 200, Nothing, True, fontListNum, fontList)
        With lstSostav
            .PocniCrtanje()

            ' Izlez_SifPodel is given as the exit check of the code column, so a code already
            ' present in another row is flagged while the user is still editing.
            .DodajKolona("sif-podel", resTek.GetStrRob("Sifra"), txtSifra_Podelba, 100, False, AddressOf Izlez_SifPodel)
            .DodajKolona("ime-podel", resTek.GetStrRob(OpisKod), txtImePodelba, 100, True, Nothing)

            .DodajKolona("rabat", resTek.GetStrRob("m-rabat"), txtRabat, 100, False, Nothing)

            ' With no arguments, DodajRedica appends one empty row for new entries.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        ZavrsiGroup(550)

        ' The editor textboxes are added to the form's own Controls next to the grid that uses
        ' them.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstSostav, txtSifra_Podelba, txtImePodelba, txtRabat})
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra_Komint.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Podelba.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Entering the partner field marks the grid as inactive; entering the grid editors
        ' (Pole_Enter1) marks it active, and MozePreviewNavig reads this flag.
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Leaving a row is never refused here.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Komint
    End Sub

    ''' <summary>
    ''' The object is reset first and then copied into the screen. Sifra_Kup is cleared only after
    ''' that refill has already copied it into txtSifra_Komint.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojUslKolRabKomint.Odnovo()
        MojUslKolRabKomint_DodeliOdObj()
        Me.ActiveControl = txtSifra_Komint

        MojUslKolRabKomint.Sifra_Kup = ""
    End Sub

    ''' <summary>
    ''' Also called directly from OdPocetok. If the object holds 3 items, UBound is 2, so 3 items
    ''' are copied, 3 rows are added and one blank row follows. An empty array gives UBound -1, so
    ''' the loop is skipped and only the blank row appears.
    ''' </summary>
    Private Sub MojUslKolRabKomint_DodeliOdObj() Handles MojUslKolRabKomint.DodeliOdObj
        Dim MaxRed As Integer
        With MojUslKolRabKomint
            txtSifra_Komint.Text = .Sifra_Kup
            MaxRed = UBound(.Stavki)
            ReDim Stavki(MaxRed)

            Array.Copy(.Stavki, Stavki, MaxRed + 1)
        End With

        lstSostav.PocniCrtanje()
        lstSostav.BrisiLista()

        Dim Stav As String()

        Dim iRed As Integer
        For iRed = 0 To MaxRed
            ' Rabat goes into a String array; with Option Strict Off the value is converted
            ' implicitly.
            Stav = New String() {Stavki(iRed).Sifra_Podelba, Stavki(iRed).ImePodelba, Stavki(iRed).Rabat}
            lstSostav.DodajRedica(Stav)
        Next
        lstSostav.DodajRedica()
        lstSostav.ZavrsiCrtanjeBezFokus()
        lstSostav.PocniBezFokus()

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bIspr As Boolean = ProveriStavki()

        DrugoProveriAkc = bIspr
    End Function


    ''' <summary>
    ''' An empty code always passes and clears the error.
    ''' </summary>
    Private Function Izlez_SifPodel() As Boolean
        'Ova mora da dojde zatoa sto ne ke prodje pred snimanje
        If txtSifra_Podelba.Text.Trim <> "" AndAlso DaliPostoiSifra(txtSifra_Podelba.Text.Trim) Then
            GreskaProv.SetError(txtSifra_Podelba, resTek.GetStrRob("postoi"))
            Izlez_SifPodel = False
        Else
            GreskaProv.SetError(txtSifra_Podelba, "")
            Izlez_SifPodel = True
        End If
    End Function

    ''' <summary>
    ''' Grid rows are numbered from 1. Only rows with both a code and a Rabat are kept, packed from
    ''' index 0. For example, with 4 rows where row 2 is blank, iBrStav ends at 2 and Stavki holds 3
    ''' items. The function always returns True, and when the grid has no rows the object's Stavki
    ''' is left as it was.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim MaxRed As Integer
        Dim iRed As Integer

        MaxRed = lstSostav.BrojNaRedici
        ReDim Stavki(-1)

        If MaxRed > 0 Then
            Dim iBrStav As Integer
            ' Sized one larger than the row count and trimmed after the loop by the ReDim
            ' Preserve.
            ReDim Stavki(MaxRed)
            iBrStav = -1


            For iRed = 1 To MaxRed
                If lstSostav.Pole("sif-podel", iRed).Trim <> "" AndAlso lstSostav.Pole("rabat", iRed).Trim <> "" Then
                    Dim iPok As Integer
                    iBrStav += 1

                    With Stavki(iBrStav)
                        iPok = iBrStav
                        .Sifra_Podelba = lstSostav.Pole("sif-podel", iRed).Trim
                        ' Rabat is converted to a number through Konv.ObjVoDec, while the code is
                        ' stored trimmed.
                        .Rabat = Konv.ObjVoDec(lstSostav.Pole("rabat", iRed))

                        ' Tip_Podelba takes the parameter value, or "A" when the parameter is
                        ' empty.
                        If TekParam.PodelArtZaRabat <> "" Then
                            .Tip_Podelba = TekParam.PodelArtZaRabat
                        Else
                            .Tip_Podelba = "A"
                        End If
                    End With
                End If
            Next

            ReDim Preserve Stavki(iBrStav)

            MojUslKolRabKomint.Stavki = Stavki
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
        ' Preview navigation is allowed only while focus is outside the grid editors.
        If bGridAktiven Then Return False Else Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-avtkont", "a-ktoan"}
    End Function

    ''' <summary>
    ''' Compares each row's untrimmed value with the given code and skips the row being edited. A
    ''' code " 12" in another row does not match "12".
    ''' </summary>
    Private Function DaliPostoiSifra(ByVal Sifra As String) As Boolean
        Dim iRed As Integer
        For iRed = 1 To lstSostav.BrojNaRedici
            If lstSostav.Pole("sif-podel", iRed) = Sifra AndAlso iRed <> lstSostav.TekovnaRedica Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Each validated partner code is pushed into the object straight away, so it is already set
    ''' when the rows are saved.
    ''' </summary>
    Private Sub txtSifra_Kup_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifra_Komint.Validated
        MojUslKolRabKomint.Sifra_Kup = txtSifra_Komint.Text
    End Sub
End Class

Partial Public Class MaskUslKolRabFra
    Inherits MaskOpst


    Private WithEvents lstSostav As NasLstEd
    Private WithEvents MojUslKolRabFra As BazaUslKolRabFra

    Private bGridAktiven As Boolean = False
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Private grboxOsn As New GroupBox
    ''' <summary>
    ''' Rebuilt by ProveriStavki and always assigned to MojUslKolRabFra.Stavki, even when it ends up
    ''' empty.
    ''' </summary>
    Private Stavki() As BazaUslKolRabFra.StrUslKolRabFra
    Private txtOd_Kolic As New OpstTextBox
    Private txtDo_Kolic As New OpstTextBox
    Private txtRabat As New OpstTextBox

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaUslKolRabFra, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojUslKolRabFra = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim iPoz As Integer = 10
        Dim fontListNum As New Font(TekProm.fontTekNum, iPoz)
        Dim fontList As New Font(TekProm.fontTek, iPoz)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Unlike the partner form, this grid has no group box and no header fields.
        NovBezGroup()


        lstSostav = New NasLstEd("sostav", 30, 120, 550, 370, Nothing, True, fontListNum, fontList)
        With lstSostav
            .PocniCrtanje()

            .DodajKolona("odkolic", resTek.GetStrRob("m-kolicina_od"), txtOd_Kolic, 100, False, Nothing)
            .DodajKolona("dokolic", resTek.GetStrRob("m-kolicina_do"), txtDo_Kolic, 100, False, Nothing)

            .DodajKolona("rabat", resTek.GetStrRob("m-rabat"), txtRabat, 100, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstSostav, txtOd_Kolic, txtDo_Kolic, txtRabat})
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtOd_Kolic.Enter, AddressOf Pole_Enter1
        AddHandler txtDo_Kolic.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' ForsCepnat is called on the object before each move to another row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojUslKolRabFra.ForsCepnat()
        Return True
    End Function

    ''' <summary>
    ''' Focus starts in the first range column, after which SebePodigni is called on the object.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd_Kolic
        MojUslKolRabFra.SebePodigni()
    End Sub

    ''' <summary>
    ''' Unlike the partner form, focus is not moved here.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojUslKolRabFra.Odnovo()
        MojUslKolRabFra_DodeliOdObj()
    End Sub

    Private Sub MojUslKolRabFra_DodeliOdObj() Handles MojUslKolRabFra.DodeliOdObj
        Dim MaxRed As Integer
        With MojUslKolRabFra
            MaxRed = UBound(.Stavki)
            ReDim Stavki(MaxRed)

            Array.Copy(.Stavki, Stavki, MaxRed + 1)
        End With

        lstSostav.PocniCrtanje()
        lstSostav.BrisiLista()

        Dim Stav As String()

        Dim iRed As Integer
        For iRed = 0 To MaxRed
            Stav = New String() {Stavki(iRed).Od_Kolic, Stavki(iRed).Do_Kolic, Stavki(iRed).Rabat}
            lstSostav.DodajRedica(Stav)
        Next
        lstSostav.DodajRedica()
        lstSostav.ZavrsiCrtanjeBezFokus()
        lstSostav.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bIspr As Boolean = ProveriStavki()

        DrugoProveriAkc = bIspr
    End Function

    ''' <summary>
    ''' The first pass compares each row that has an Od_Kolic against every later row, using trimmed
    ''' text, so "5" and "5.0" count as different values. If rows 2 and 5 both hold 10 to 20, the
    ''' message gets "r. 2, 5" and the function returns False without touching Stavki or the object.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iRed As Integer
        Dim iBRed As Integer

        'Prvo ja proveruvame sostavnianata za istoimeni vkol

        Dim MaxRed As Integer = lstSostav.BrojNaRedici
        Dim OdKolR1 As String
        Dim DoKolR1 As String

        Dim OdKolR2 As String
        Dim DoKolR2 As String
        For iRed = 1 To MaxRed
            OdKolR1 = lstSostav.Pole("odkolic", iRed).Trim
            DoKolR1 = lstSostav.Pole("dokolic", iRed).Trim
            If OdKolR1 <> "" Then
                For iBRed = iRed + 1 To MaxRed
                    OdKolR2 = lstSostav.Pole("odkolic", iBRed).Trim
                    DoKolR2 = lstSostav.Pole("dokolic", iBRed).Trim

                    If OdKolR1 = OdKolR2 AndAlso DoKolR1 = DoKolR2 Then
                        Msg.Por("IstiRedovi", "r. " & iRed.ToString & ", " & iBRed.ToString)
                        Return False
                    End If
                Next
            End If
        Next

        'Sega go pominuvame kulturniot gridot
        ReDim Stavki(-1)
        Dim iBrStav As Integer

        If MaxRed > 0 Then

            ReDim Stavki(MaxRed)
            iBrStav = -1

            For iRed = 1 To MaxRed
                ' A row is kept only if Od_Kolic, Do_Kolic and Rabat are all filled; rows missing
                ' any of them are dropped without a message.
                If lstSostav.Pole("odkolic", iRed).Trim <> "" AndAlso lstSostav.Pole("dokolic", iRed).Trim <> "" AndAlso lstSostav.Pole("rabat", iRed).Trim <> "" Then
                    Dim iPok As Integer
                    iBrStav += 1

                    With Stavki(iBrStav)
                        iPok = iBrStav


                        .Od_Kolic = lstSostav.Pole("odkolic", iRed).Trim
                        .Do_Kolic = lstSostav.Pole("dokolic", iRed).Trim
                        ' Unlike the partner form, Rabat is stored as trimmed text with no numeric
                        ' conversion.
                        .Rabat = lstSostav.Pole("rabat", iRed).Trim

                    End With
                End If
            Next
            ReDim Preserve Stavki(iBrStav)
        End If
        ' Runs even when the grid has no rows, in which case the object receives the empty array
        ' from the ReDim above.
        MojUslKolRabFra.Stavki = Stavki
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Both forms return the same two keys for the left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-avtkont", "a-ktoan"}
    End Function

End Class
