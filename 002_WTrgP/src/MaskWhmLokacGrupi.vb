''' <summary>
''' Edits a BazaWhmLokacGrupi record, meaning a location group with its organisational unit and
''' group code in a header and its locations in an editable grid of ID, name and priority.
''' DodeliOdObj copies the object's StavkiLokac into Stavki and redraws the grid with a trailing
''' blank row. Leaving an ID cell looks up that location through BazaWhmLokacija and fills in its
''' name. On accept, DrugoProveriAkc calls ProveriStavki, which rebuilds StavkiLokac from the rows
''' that have an ID. Focus events keep bGridAktiven current so that preview navigation is switched
''' off while a grid editor has focus.
''' </summary>
Public Class MaskWhmLokacGrupi
    Inherits MaskOpst
    Private WithEvents lstSostav As NasLstEd
    Private WithEvents MoiLokacii As BazaWhmLokacGrupi
    ''' <summary>
    ''' True after one of the three grid editors gains focus and false after the organisational unit
    ''' field does; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

    Private lblOrgEd, lblImeOrg As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, False)
    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, GreskaProv, False)
    Private grboxOsn As New GroupBox
    Private WithEvents txtLokacIme As New StrTextBox(40, "", True, Nothing)
    Private WithEvents txtLokacID As New StrTextBox(30, "", True, Nothing)
    Private WithEvents txtPrioritet As New StrTextBox(30, "", True, Nothing)

    ''' <summary>
    ''' Local copy of the object's locations, used only to fill the grid.
    ''' </summary>
    Private Stavki() As BazaWhmLokacGrupi.Lokacii
    Private sPoraka As String = ""
    ''' <summary>
    ''' Holds the ID text as it was when the current row was entered or the ID cell was last left.
    ''' </summary>
    Private bBeseLokacID As String

    Public Sub New(ByVal LokObj As BazaWhmLokacGrupi, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost, False)
        InitializeComponent()
        MoiLokacii = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim nSize As Integer = 10
        Dim fontLst As New Font(TekProm.fontTekNum, nSize)
        Dim fontLstHead As New Font(TekProm.fontTek, nSize)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrg, 50)
        DodPoleOpis("Grupa", 3, lblGr, txtGr, lblImeGr, 50)

        ZavrsiGroup(624)

        NovBezGroup()

        ' The three text boxes serve as the cell editors for the columns and are also added to the
        ' form's Controls further down.
        lstSostav = New NasLstEd("sostav", 15, 100, 700, 370, Nothing, True, fontLst, fontLstHead)
        With lstSostav
            .PocniCrtanje()
            ' Only the ID column has an exit callback, which fills in the name from the location
            ' record.
            .DodajKolona("lokcid", resTek.GetStrRob("m-sifra"), txtLokacID, 65, False, AddressOf txtLokacID_Izlez)
            .DodajKolona("ime", resTek.GetStrRob("Lokacija"), txtLokacIme, 270, False, Nothing)
            .DodajKolona("prioritet", resTek.GetStrRob("m-prioritet"), txtPrioritet, 100, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs before the grid moves to another row, and a False result keeps it
            ' on the current row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = False
            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {lstSostav, txtLokacID, txtLokacIme, txtPrioritet})

        txtOrgEd.DelOdKluc = True
        txtGr.DelOdKluc = True
    End Sub
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtLokacID.Enter, AddressOf Pole_Enter1
        AddHandler txtLokacIme.Enter, AddressOf Pole_Enter1
        AddHandler txtPrioritet.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        ' For example, ID "A1" with priority "2" and an empty name shows message VnIme and refuses
        ' the move. The name is not trimmed, so a name made of spaces passes.
        If txtLokacIme.Text = "" AndAlso txtLokacID.Text.Trim <> "" AndAlso txtPrioritet.Text.Trim <> "" Then
            Msg.Por("VnIme")
            Return False
        End If
        Return True
    End Function

    Private Sub lstSostav_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstSostav.VoNovaRedica
        bBeseLokacID = txtLokacID.Text
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        txtLokacID.MaxLength = 30
        txtLokacIme.MaxLength = 40
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiLokacii.Odnovo()
        MoiLokacii_DodeliOdObj()

        If txtOrgEd.Visible And txtOrgEd.Enabled Then Me.ActiveControl = txtOrgEd
    End Sub

    Private Sub MoiLokacii_DodeliOdObj() Handles MoiLokacii.DodeliOdObj
        Dim i As Integer, nU As Integer, sRed() As String
        With MoiLokacii
            ' For an empty StavkiLokac, nU is -1, so Stavki becomes empty, nothing is copied and
            ' the loop is skipped.
            nU = UBound(.StavkiLokac)
            ReDim Stavki(nU)
            Array.Copy(.StavkiLokac, Stavki, nU + 1)
        End With

        lstSostav.PocniCrtanje()
        lstSostav.BrisiLista()
        For i = 0 To nU
            ReDim sRed(2)
            sRed(0) = Stavki(i).LokacID
            sRed(1) = Stavki(i).LokacIme
            sRed(2) = Stavki(i).Prioritet
            lstSostav.DodajRedica(sRed)
        Next
        ' A blank row is always appended so a new location can be typed in.
        lstSostav.DodajRedica()
        ' Drawing finishes without moving focus into the grid, so OdPocetok's focus on the
        ' organisational unit field stands.
        lstSostav.ZavrsiCrtanjeBezFokus()
        lstSostav.PocniBezFokus()
    End Sub
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bOk As Boolean

        bOk = ProveriStavki()
        Return bOk

    End Function

    Private Function ProveriStavki() As Boolean
        Dim br2, i As Integer
        Dim br As Integer = lstSostav.BrojNaRedici
        Dim StavPom() As BazaWhmLokacGrupi.Lokacii
        ' Starting empty means StavkiLokac becomes an empty array rather than Nothing when no row
        ' has an ID.
        ReDim StavPom(-1)
        br2 = -1

        If br > 0 Then
            ' Sized for every row and then trimmed. For example, rows "L1", "" and "L3" give br2 =
            ' 1, and ReDim Preserve keeps two entries.
            ReDim StavPom(br)
            For i = 0 To br - 1
                ' Grid rows are 1-based in Pole, hence i + 1.
                If lstSostav.Pole("lokcid", i + 1).Trim <> "" Then
                    br2 += 1
                    StavPom(br2).LokacID = lstSostav.Pole("lokcid", i + 1).Trim
                    ' Only ID and priority are stored; the name column is not read back.
                    StavPom(br2).Prioritet = lstSostav.Pole("prioritet", i + 1)
                End If
            Next
        End If
        ReDim Preserve StavPom(br2)
        MoiLokacii.StavkiLokac = StavPom

        ' Always True, so accepting is never blocked here.
        Return True
    End Function


    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Dim sRet() As String = {"a-orged", "a-pregorg"}
        Return sRet
    End Function

    Private Function txtLokacID_Izlez() As Boolean
        Dim BazaEM As BazaWhmLokacija

        If txtLokacID.Text.Trim <> bBeseLokacID Then
        End If
        bBeseLokacID = txtLokacID.Text

        ' The lookup key is the header's organisational unit together with the cell's ID.
        BazaEM = New BazaWhmLokacija
        BazaEM.Sifra_OE = txtOrgEd.Text
        BazaEM.Lokac_ID = txtLokacID.Text

        If BazaEM.SostObj = SostDataObj.DefiniranOdBaza Then
            txtLokacIme.Text = BazaEM.Lokac_Ime
        Else
            ' False is returned to the grid when no location with that key exists in the database.
            Return False
        End If
        Return True
    End Function

    Private Function txtEdit_Izlez() As Boolean
        Return True
    End Function
    Private Sub DajMaskEdnaLokac()
        Dim EM As New BazaWhmLokacija
        Dim EMask As New MaskWhmLokacija(EM, "a-lokkonf", txtOrgEd.Text.Trim, txtLokacID.Text.Trim)
        EMask.ShowDialog()
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOrgEd.Validated
        ' The header codes reach the object only on Validated, not while being typed.
        MoiLokacii.Sifra_Oe = txtOrgEd.Text
    End Sub
    Private Sub txtgr_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGr.Validated
        MoiLokacii.Sifra_gr = txtGr.Text
    End Sub
    Protected Overrides Sub CistPregled()
        ' The full-list preview uses mode "G".
        IzvEdnost.PregWhmLokacGrupi("G")
    End Sub
End Class
