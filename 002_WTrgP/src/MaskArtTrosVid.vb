' Edit form that keeps, for one line code, a grid of cost-type rows held in a BazaArtTrosVid
' object. NacrtajEkran builds the line field and an editable NasLstEd grid whose columns use
' standalone text boxes as their editors. DodeliOdObj fills the grid from the object's Stavki
' array, and on accept ProveriStavki reads the grid back into Stavki and hands it to the object.
' The Enter handlers record in bGridAktiven whether focus is in the grid, which MozePreviewNavig
' reads. DuplaPodelba is the code column's check against repeated cost codes.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class MaskArtTrosVid



    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifra_TrosV As New Label
    Private lblImeSifra_TrosV As New Label
    Private lblSifra_Art As New Label
    Private lblImeArt As New Label
    Private lblNormativ As New Label
    Private lblEdMera As New Label
    Private lblOpis As New Label
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private txtImeTrosok As New OpstTextBox
    ''' <summary>
    ''' The code lookup writes the found name into txtImeTrosok, which is also the editor of the
    ''' grid's name column.
    ''' </summary>
    Private WithEvents txtSifra_TrosV As New TugaSifra("TrosokVid", 6, txtImeTrosok, Nothing)
    Private WithEvents txtNormativ As New NumTextBox
    Private WithEvents txtZa_EdMera As New StrTextBox(1, "321", False, Nothing)
    Private grboxOsn As New GroupBox
    ''' <summary>
    ''' Working copy of the rows, rebuilt from the object when loading and from the grid when
    ''' accepting.
    ''' </summary>
    Private Stavki() As BazaArtTrosVid.TrosokStr
    Private sPoraka As String = ""
    Private bImaDaOdisNaLin As Integer = 0
    Private lblSifra_Linija As New Label
    Private lblImeLinija As New Label
    Private WithEvents txtSifra_Linija As New TugaSifra("Linii", 15, lblImeLinija, True, GreskaProv, False)


    Private WithEvents txtZa_Kolku As New NumTextBox("0+")
    Private WithEvents txtVarDel As New NumTextBox("0+")
    Private WithEvents lstArtTrosVid As NasLstEd
    Private WithEvents MojArtTrosVid As BazaArtTrosVid

    Public Sub New(ByVal LokObj As BazaArtTrosVid, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojArtTrosVid = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontNum As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fontTek As New System.Drawing.Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-linija", 6, lblSifra_Linija, txtSifra_Linija, lblImeLinija, 30)
        NadoluTek(0.4)
        ZavrsiGroup(510)

        NovBezGroup()
        lstArtTrosVid = New NasLstEd("lArtTrosVid", 12, 80, 650, 370, Nothing, True, fontNum, fontTek)
        lstArtTrosVid.MozeBrisenjeRed = True
        With lstArtTrosVid
            .PocniCrtanje()

            ' DuplaPodelba is registered with the code column, so a typed cost code is checked
            ' against the other rows.
            .DodajKolona("sifra_TrosV", resTek.GetStrRob("Sifra"), txtSifra_TrosV, 70, False, AddressOf DuplaPodelba)

            .DodajKolona("ImeTrosok", resTek.GetStrRob("m-sifTros"), txtImeTrosok, 200, True, Nothing)
            .DodajKolona("normativ", resTek.GetStrRob("normativ"), txtNormativ, 90, False, Nothing)
            .DodajKolona("edm", resTek.GetStrRob("edm"), txtZa_EdMera, 105, False, Nothing)
            .DodajKolona("zakolku", resTek.GetStrRob("za_kolku"), txtZa_Kolku, 100, False, Nothing)
            .DodajKolona("vardel", resTek.GetStrRob("varijabilen_del"), txtVarDel, 100, False, Nothing)


            ' A blank row is added so there is always a row to type a new entry into.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed returns True unconditionally, so moving to another row is never held
            ' back.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()

        End With

        Me.Controls.AddRange(New Control() {lstArtTrosVid, txtSifra_TrosV, txtImeTrosok, txtNormativ, txtZa_EdMera, txtZa_Kolku, txtVarDel})
        Me.Controls.Add(lblOpis)
        txtSifra_Linija.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        ' Entering the line field clears bGridAktiven, while entering any grid editor sets it.
        AddHandler txtSifra_Linija.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_TrosV.Enter, AddressOf Pole_Enter1
        AddHandler txtImeTrosok.Enter, AddressOf Pole_Enter1
        AddHandler txtNormativ.Enter, AddressOf Pole_Enter1
        AddHandler txtZa_EdMera.Enter, AddressOf Pole_Enter1
        AddHandler txtZa_Kolku.Enter, AddressOf Pole_Enter1
        AddHandler txtVarDel.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Leave(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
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
        Me.ActiveControl = txtSifra_Linija
        Me.Width = 750
        lblOpis.Text = resTek.GetStrRob("edm") & ": " & resTek.GetStrRob("opis-za-edmera")
        ' The label is placed from the grid's bounds, so it is positioned here, after NacrtajEkran
        ' has laid the grid out.
        lblOpis.Top = lstArtTrosVid.Bottom + 10
        lblOpis.Left = lstArtTrosVid.Left + 10
        lblOpis.AutoSize = True
        lblOpis.Width = 500
    End Sub


    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim pp As Boolean
        ' ProveriStavki returns True on every path, so this check never stops an accept.
        pp = ProveriStavki()
        Return pp
    End Function


    Private Function ProveriStavki() As Boolean
        'gridot

        Dim RedIdx, NovBrStav As Integer

        Dim BrRedovi As Integer = lstArtTrosVid.BrojNaRedici

        GreskaProv.SetError(lstArtTrosVid, "")
        oForm.staPrv.Panels(0).Text = ""

        ' Stavki starts empty and is handed to the object only when the grid has at least one row.
        ReDim Stavki(-1)


        If BrRedovi > 0 Then
            ' The array is sized one above the row count and trimmed later. For example, with 4
            ' rows where row 2 has no code, NovBrStav ends at 2 and Stavki keeps 3 entries.
            ReDim Stavki(BrRedovi)
            NovBrStav = -1

            For RedIdx = 0 To BrRedovi - 1
                ' Grid rows are addressed from 1, hence RedIdx + 1. Rows with a blank code, such
                ' as the trailing empty row, are skipped.
                If lstArtTrosVid.Pole("sifra_TrosV", RedIdx + 1).Trim = "" Then
                    GoTo SledenRed
                End If
                NovBrStav = NovBrStav + 1
                Stavki(NovBrStav).Sifra_TrosV = lstArtTrosVid.Pole("sifra_TrosV", RedIdx + 1)
                Stavki(NovBrStav).Normativ = ObjVoDec(lstArtTrosVid.Pole("normativ", RedIdx + 1))
                Stavki(NovBrStav).Za_EdMera = ObjVoInt(lstArtTrosVid.Pole("edm", RedIdx + 1))
                Stavki(NovBrStav).Za_Kolku = ObjVoDec(lstArtTrosVid.Pole("zakolku", RedIdx + 1))
                Stavki(NovBrStav).VarDel = ObjVoDec(lstArtTrosVid.Pole("vardel", RedIdx + 1))
SledenRed:
            Next

            ReDim Preserve Stavki(NovBrStav)

            MojArtTrosVid.Stavki = Stavki

            ProveriStavki = True
        End If


        ProveriStavki = True
        Return ProveriStavki

    End Function

    Protected Overrides Sub OdPocetok()
        MojArtTrosVid.Odnovo()
        ' The handler is called directly so the fields repaint right after the reset.
        MojArtTrosVid_DodeliOdObj()


        If txtSifra_Linija.Visible And txtSifra_Linija.Enabled Then
            Me.ActiveControl = txtSifra_Linija
        End If
    End Sub

    Private Sub MojArtTrosVid_DodeliOdObj() Handles MojArtTrosVid.DodeliOdObj

        Dim LastIdx As Integer
        Dim RedIdx As Integer
        Dim VrArr1() As String

        With MojArtTrosVid
            txtSifra_Linija.Text = .Sifra_Linija
            ' UBound gives the last index, so LastIdx + 1 entries are copied into the form's own
            ' array before filling the grid.
            LastIdx = UBound(.Stavki)
            ReDim Stavki(LastIdx)
            Array.Copy(MojArtTrosVid.Stavki, Stavki, LastIdx + 1)
            lstArtTrosVid.PocniCrtanje()
            lstArtTrosVid.BrisiLista()
            For RedIdx = 0 To LastIdx
                ' The six values follow the column order set in NacrtajEkran: code, name,
                ' normativ, unit, per-quantity and variable part.
                Dim Vr1(5) As String

                Vr1(0) = Konv.ObjVoStr(Stavki(RedIdx).Sifra_TrosV)
                Vr1(1) = Konv.ObjVoStr(Stavki(RedIdx).ImeTrosV)
                Vr1(2) = Konv.ObjVoStr(Stavki(RedIdx).Normativ)
                Vr1(3) = Konv.ObjVoStr(Stavki(RedIdx).Za_EdMera)
                Vr1(4) = Konv.ObjVoStr(Stavki(RedIdx).Za_Kolku)
                Vr1(5) = Konv.ObjVoStr(Stavki(RedIdx).VarDel)

                VrArr1 = Vr1
                lstArtTrosVid.DodajRedica(VrArr1)

            Next
            ' A trailing blank row is added after the loaded rows. The BezFokus calls finish the
            ' grid, and OdPocetok then puts focus on the line field.
            lstArtTrosVid.DodajRedica()
            lstArtTrosVid.ZavrsiCrtanjeBezFokus()
            lstArtTrosVid.PocniBezFokus()
        End With

    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True

    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is allowed only while focus last entered the line field rather than a
        ' grid editor.
        If bGridAktiven = True Then

            Return False
        Else
            Return True
        End If
    End Function

    Private Sub txtSifra_Linija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Linija.Validated
        ' The line code is trimmed before it is stored in the object.
        MojArtTrosVid.Sifra_Linija = txtSifra_Linija.Text.Trim
    End Sub

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglArtTrosVid("G")
    End Sub

    ''' <summary>
    ''' Each grid row is compared with the code being entered. A non-blank match in a row other than
    ''' TekRed shows the row number counted from 1 (a clash with the first row gives "#1"), clears
    ''' the box and returns False.
    ''' </summary>
    Private Function DuplaPodelba() As Boolean
        Dim BrRedovi As Integer = lstArtTrosVid.BrojNaRedici
        Dim RedIdx As Integer
        Dim sifraOdPole As String
        For RedIdx = 0 To BrRedovi - 1
            sifraOdPole = lstArtTrosVid.Pole("sifra_TrosV", RedIdx + 1)

            If sifraOdPole = txtSifra_TrosV.Text.Trim _
                   AndAlso RedIdx <> lstArtTrosVid.TekRed AndAlso sifraOdPole.Trim <> "" Then
                Msg.Por("dupla-stavka", "#" & (RedIdx + 1).ToString())
                txtSifra_TrosV.Text = ""
                Return False
            End If
        Next
        Return True
    End Function
End Class
