''' <summary>
''' Edits one BazaGotSurOrg object, which holds a header code and a grid of rows, each with a code,
''' a name and an ordinal. Loading runs from the object to the form through DodeliOdObj, which
''' copies the object's Stavki and rebuilds the grid. Saving runs from the form to the object
''' through DrugoProveriAkc, which rebuilds Stavki from the grid's non-blank rows and assigns it
''' back. The bGridAktiven flag is set by Enter handlers and decides whether preview navigation is
''' allowed.
''' </summary>
Public Class MaskGotSurOrg

#Region " Okolina "


    Public Sub New(ByVal LokObj As BazaGotSurOrg, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()

        MojGotSurOrg = LokObj

    End Sub
#End Region
#Region " Grafika "

    Dim GreskaProv As New ErrorProvider
    Dim lblSifOEGot As New Label
    Dim lblImeOEGot As New Label
    Private WithEvents txtSifOEGot As New TugaSifra("OrgEd", 3, lblImeOEGot, GreskaProv)
    Dim grboxOsn As New GroupBox
    Private WithEvents lstGotSurOrg As NasLstEd
    Private txtImeOESur As New OpstTextBox
    Private WithEvents txtSifOESur As New TugaSifra("OrgEd", 3, txtImeOESur, Nothing)
    Private txtReden As New NumTextBox("0+")

    Private sPoraka As String = ""

#End Region


    Protected Overrides Sub NacrtajEkran()
        Dim DefFontSize As Integer = 10

        Dim LokalnFont As New Font(TekProm.fontTekNum, DefFontSize)
        Dim LokalnFontStr As New Font(TekProm.fontTek, DefFontSize)

        GreskaProv.ContainerControl = Me
        MyBase.OpstiPodatociForma("", 570, TekProm.fontTekNum, 9, 790)
        MyBase.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        MyBase.NovGroup(grboxOsn)
        MyBase.DodPoleOpis("m-oegot", 3, lblSifOEGot, txtSifOEGot, lblImeOEGot, 30)
        MyBase.ZavrsiGroup()

        MyBase.NovBezGroup()
        ' The column editors declared above are handed to the grid here and are also added to the
        ' form's own controls after the grid is built.
        lstGotSurOrg = New NasLstEd("GotSurOrg", 30, 120, 530, 370, Nothing, True, LokalnFont, LokalnFontStr)
        With lstGotSurOrg
            .PocniCrtanje()
            .DodajKolona("sur", resTek.GetStrRob("m-oesur"), txtSifOESur, 130, False)
            .DodajKolona("imesur", resTek.GetStrRob("Ime"), txtImeOESur, 280, True)
            .DodajKolona("rbr", resTek.GetStrRob("m-rbr"), txtReden, 60, False)

            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With
        Me.Controls.AddRange(New Windows.Forms.Control() {lstGotSurOrg, txtSifOESur, txtImeOESur, txtReden})
        txtSifOEGot.DelOdKluc = True

    End Sub
    ''' <summary>
    ''' Focus on the header code box clears bGridAktiven, and focus on the code or ordinal column
    ''' editor sets it. The name column's editor has no handler, so entering it leaves the flag
    ''' unchanged.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOEGot.Enter, AddressOf Me.Pole_Enter
        AddHandler txtSifOESur.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtReden.Enter, AddressOf Me.Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Calls ForsCepnat on the object each time and always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Call MojGotSurOrg.ForsCepnat()
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOEGot

    End Sub
#Region "Vo-Iz"
    ''' <summary>
    ''' Form-level working copy of the rows, filled from the object on load and rebuilt from the
    ''' grid on acceptance.
    ''' </summary>
    Dim Stavki() As BazaGotSurOrg.StOeSur
    Dim bGridAktiven As Boolean = False

    Protected Overrides Sub OdPocetok()
        MojGotSurOrg.Odnovo()
        MojGotSurOrg_DodeliOdObj()
        If Me.txtSifOEGot.Visible And Me.txtSifOEGot.Enabled Then
            Me.ActiveControl = Me.txtSifOEGot
        End If
    End Sub
    Private WithEvents MojGotSurOrg As BazaGotSurOrg
    Private Sub MojGotSurOrg_DodeliOdObj() Handles MojGotSurOrg.DodeliOdObj
        txtSifOEGot.Text = MojGotSurOrg.Sifra_OE_Got
        Dim kx, lx As Integer
        Dim sPom() As String
        With MojGotSurOrg
            ' UBound gives the last index, so lx + 1 items are copied. Three items give lx = 2,
            ' which makes three grid rows plus the trailing blank one. An empty array gives lx =
            ' -1, copies nothing and leaves only the blank row.
            lx = UBound(.Stavki)
            ReDim Stavki(lx)
            System.Array.Copy(.Stavki, Stavki, lx + 1)
        End With
        lstGotSurOrg.PocniCrtanje()
        lstGotSurOrg.BrisiLista()

        For kx = 0 To lx
            ReDim sPom(2)
            ' The name column is filled from ImeOrg, but ProveriStavki never reads it back.
            sPom(0) = Stavki(kx).Sifra_OE : sPom(1) = Stavki(kx).ImeOrg : sPom(2) = Convert.ToString(Stavki(kx).Reden)
            lstGotSurOrg.DodajRedica(sPom)
        Next
        lstGotSurOrg.DodajRedica()
        lstGotSurOrg.ZavrsiCrtanjeBezFokus()
        lstGotSurOrg.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function
    ''' <summary>
    ''' Rows are numbered from 1 to BrojNaRedici, and the array is first sized for all of them. Only
    ''' rows with a non-blank code are filled, and the array is then trimmed to kx. With four rows
    ''' and row 3 blank, kx ends at 2 and three items remain. With no filled rows, kx stays -1 and
    ''' the array is empty. Only Sifra_OE and Reden are set, and the function always returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim ix, br, kx As Integer
        br = lstGotSurOrg.BrojNaRedici
        Me.GreskaProv.SetError(lstGotSurOrg, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Stavki(-1)

        If br > 0 Then
            ReDim Stavki(br)
            kx = -1
            For ix = 1 To br
                If (lstGotSurOrg.Pole("sur", ix).Trim <> "") Then
                    kx += 1
                    With Stavki(kx)
                        .Sifra_OE = (lstGotSurOrg.Pole("sur", ix).Trim)
                        .Reden = Konv.TxtVoInt(lstGotSurOrg.Pole("rbr", ix))
                    End With
                End If
            Next
            ReDim Preserve Stavki(kx)
        End If
        MojGotSurOrg.Stavki = Stavki
        Return True
    End Function
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is refused while focus is in a grid editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False Else Return True
    End Function
#End Region
#Region "Mene-naredni"
    Private Sub txtSifOEGot_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOEGot.Validated
        MojGotSurOrg.Sifra_OE_Got = txtSifOEGot.Text

    End Sub


#End Region

#Region "Pecatenje"

    Protected Overrides Sub PecatiTekObjekt()
    End Sub
#End Region
#Region "Meni"

    Protected Overrides Function DefMeniLevo() As String()
        Dim lok(2) As String
        lok(0) = "a-gotovsurovorg"
        lok(1) = "a-gsostav"
        lok(2) = "a-raskn-norm"
        Return lok

    End Function
#End Region


End Class
