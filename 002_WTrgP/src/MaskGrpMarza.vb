''' <summary>
''' Edits one margin-group record held in a BazaGrpMarza object. The form has two header fields and
''' a grid of item rows, each with a code, a name and a margin percentage. Data comes in through
''' MojGrpMarza_DodeliOdObj, which runs when the object raises DodeliOdObj and is also called
''' directly by OdPocetok after Odnovo. It copies StavkiMarzi into the local Stavki array and fills
''' the grid. On acceptance, DrugoProveriAkc calls ProveriStavki, which reads the grid back into
''' Stavki and hands the array to the object. The header fields are written to the object as each
''' one is validated. bGridAktiven records whether the header or the grid had focus last, and
''' MozePreviewNavig reads it.
''' </summary>
Public Class MaskGrpMarza

    Private bGridAktiven As Boolean = False

    Private WithEvents MojGrpMarza As BazaGrpMarza
    Private Stavki As BazaGrpMarza.Marzi()

    Public Sub New(ByVal LokObj As BazaGrpMarza, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        MojGrpMarza = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontLst As System.Drawing.Font
        Dim fontFLst As System.Drawing.Font

        fontLst = New System.Drawing.Font(TekProm.fontTekNum, 10)
        fontFLst = New System.Drawing.Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-GrpMarza", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-grpmarza", 6, lblGrupa_Marza, txtGrupa_Marza, lblImeGrpMarza, 30)
        DodPole("m-imegrpmarza", 30, lblIme_GrM, txtIme_GrM)
        ZavrsiGroup(624)


        NovBezGroup()


        ' The grid's column editors are the three text boxes passed to DodajKolona, so they must
        ' also be added to the form's Controls further down.
        lstMarzi = New NasLstEd("cengr", 10, 150, 550, 300, Nothing, True, fontLst, fontFLst)
        With lstMarzi
            .PocniCrtanje()
            ' Only the last flag of the code column depends on TekParam.UpMal; the column's key,
            ' width and editor are the same in both branches.
            If TekParam.UpMal Then
                .DodajKolona("grorg", resTek.GetStrRob("Sifra"), txtSifGrOrg, 80, False, Nothing)
            Else
                .DodajKolona("grorg", resTek.GetStrRob("Sifra"), txtSifGrOrg, 80, True, Nothing)
            End If

            .DodajKolona("imegr", resTek.GetStrRob("p-gr_orged"), txtImeGrOrg, 260, True, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("marza"), txtMarza, 90, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' Row changes in the grid call back into OdiVoNovRed.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .Pocni()
        End With


        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstMarzi, txtSifGrOrg, txtImeGrOrg, txtMarza})

        txtGrupa_Marza.DelOdKluc = True

    End Sub
    Private Sub DodajHandleri()

        ' The header fields clear bGridAktiven and the grid's editors set it, so the flag follows
        ' whichever area the user entered last.
        AddHandler txtGrupa_Marza.Enter, AddressOf Pole_Enter
        AddHandler txtIme_GrM.Enter, AddressOf Pole_Enter

        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter1
        AddHandler txtImeGrOrg.Enter, AddressOf Pole_Enter1
        AddHandler txtMarza.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven = False

    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven = True

    End Sub

    ''' <summary>
    ''' Returns True for every row number it is given.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGrupa_Marza
        Me.Width = Me.Width + 90
    End Sub

    Protected Overrides Sub OdPocetok()

        ' The handler is called directly after Odnovo, so the screen is refilled whether or not
        ' Odnovo raises DodeliOdObj itself.
        MojGrpMarza.Odnovo()
        MojGrpMarza_DodeliOdObj()

    End Sub


    Private Sub MojGrpMarza_DodeliOdObj() Handles MojGrpMarza.DodeliOdObj
        txtGrupa_Marza.Text = MojGrpMarza.Grupa_Marza
        txtIme_GrM.Text = MojGrpMarza.Ime_GrpMarza


        Dim UBStavki As Integer, i As Integer
        ' Stays at -1 when the object has no items, so the fill loop below does not run and only
        ' the blank row is added.
        UBStavki = -1

        With MojGrpMarza
            If .StavkiMarzi Is Nothing Then
                Stavki = Nothing
            Else
                UBStavki = UBound(.StavkiMarzi)
                ' Stavki is a separate array from StavkiMarzi. Grid edits reach the object only
                ' when ProveriStavki assigns the array back.
                ReDim Stavki(UBStavki)
                Array.Copy(.StavkiMarzi, Stavki, UBStavki + 1)
            End If
        End With

        Dim Vr As String()

        lstMarzi.PocniCrtanje()
        lstMarzi.BrisiLista()

        For i = 0 To UBStavki

            ReDim Vr(2)
            Vr(0) = Stavki(i).Sif_GrOrg
            Vr(1) = Stavki(i).Ime_GrOrg
            Vr(2) = Convert.ToString(Stavki(i).Proc_Marza)

            lstMarzi.DodajRedica(Vr)
        Next


        ' A trailing empty row always follows the loaded rows, even when there are none, so the
        ' user has a row to type a new item into.
        lstMarzi.DodajRedica()
        lstMarzi.ZavrsiCrtanjeBezFokus()
        ' The grid is started without taking focus, so the check below decides where focus goes.
        lstMarzi.PocniBezFokus()


        ' Focus goes to the group code only when that field can be edited and its numeric value is
        ' below 1. Otherwise it goes to the name.
        If txtGrupa_Marza.Visible AndAlso txtGrupa_Marza.Enabled AndAlso Konv.TxtVoInt(txtGrupa_Marza.Text) < 1 Then
            Me.ActiveControl = txtGrupa_Marza
        Else
            Me.ActiveControl = txtIme_GrM
        End If

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim mbz_DrugoproveriAkc As Boolean

        mbz_DrugoproveriAkc = ProveriStavki()

        Return mbz_DrugoproveriAkc
    End Function

    Private Function ProveriStavki() As Boolean

        Dim BrRed As Integer, i As Integer
        Dim TekRed As Integer

        BrRed = lstMarzi.BrojNaRedici

        ' The error marker and the status panel are cleared before the rows are read, so an
        ' earlier message does not stay on screen.
        GreskaProv.SetError(lstMarzi, "")
        oForm.staPrv.Panels(0).Text = ""

        If TekParam.UpMal Then
            ' When UpMal is set, Stavki is resized to the grid's row count and existing entries
            ' are kept. If Stavki is Nothing, this creates a new array.
            ReDim Preserve Stavki(BrRed - 1)
        End If
        If BrRed > 0 Then
            TekRed = -1
            With lstMarzi
                For i = 0 To BrRed - 1

                    ' Pole takes 1-based row numbers, hence i + 1. Rows with a blank code are
                    ' skipped and the rest are packed together. For example, with three rows where
                    ' row 2 is blank, row 1 goes to Stavki(0) and row 3 to Stavki(1).
                    If .Pole("grorg", i + 1).Trim() <> "" Then

                        TekRed = TekRed + 1

                        Stavki(TekRed).Sif_GrOrg = .Pole("grorg", i + 1).Trim()
                        Stavki(TekRed).Proc_Marza = Konv.TxtVoDec(.Pole("marza", i + 1))

                    End If

                Next i
            End With

            ' Cuts the array to the rows actually kept. If every code was blank, TekRed is still
            ' -1 and the array becomes empty.
            ReDim Preserve Stavki(TekRed)

            ' With zero grid rows, this assignment is skipped and StavkiMarzi keeps its old value.
            MojGrpMarza.StavkiMarzi = Stavki
        End If

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function


    ''' <summary>
    ''' Preview navigation is offered only while the header fields, not the grid editors, had focus
    ''' last.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven Then

            Return False

        End If

        Return True

    End Function

    Private Sub txtGrupa_Marza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa_Marza.Validated
        MojGrpMarza.Grupa_Marza = txtGrupa_Marza.Text.Trim
    End Sub

    Private Sub txtIme_GrM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme_GrM.Validated

        MojGrpMarza.Ime_GrpMarza = txtIme_GrM.Text
        ' Validated fires on any leave; focus jumps to the margin editor only when the name is
        ' left by keyboard, so a control the user clicks keeps the focus.
        If System.Windows.Forms.Control.MouseButtons = System.Windows.Forms.MouseButtons.None Then
            Me.ActiveControl = txtMarza
        End If
    End Sub

#Region "Meni"

    Protected Overrides Function DefMeniLevo() As String()
        Dim DefMen() As String = {"", "a-CenGrOrg", "a-ceni_po_grorged", "a-sporedba"}

        Return DefMen
    End Function

#End Region

End Class
