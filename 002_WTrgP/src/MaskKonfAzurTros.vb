''' <summary>
''' Edits the rows of a BazaKonfAzurTros object in a grid with four code columns, each paired with a
''' name column, and writes the rows back on accept. Rows flow in when the object raises DodeliOdObj
''' or when OdPocetok resets it: its Stavki array is copied into the local Stavki array and shown in
''' the grid, with one blank row added at the end. On accept, DrugoProveriAkc calls ProveriStavki.
''' It rejects duplicate rows, then rebuilds Stavki from the grid and hands the array to the object.
''' The object and the grid are shared by every handler, so NacrtajEkran must create lstSostav
''' before any row can be loaded.
''' </summary>
Public Class MaskKonfAzurTros
    Inherits MaskOpst

    Private WithEvents lstSostav As NasLstEd
    Private WithEvents MojKonfAzurTros As BazaKonfAzurTros
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private Stavki() As BazaKonfAzurTros.StrKonfAzurTros
    Private txtImeTrosM As New OpstTextBox
    Private txtImePat As New OpstTextBox
    Private txtImeOrg As New OpstTextBox
    Private txtImeDok As New OpstTextBox
    ''' <summary>
    ''' Each code box gets its own name text box and the shared GreskaProv. The same name boxes are
    ''' later added as grid columns beside their codes.
    ''' </summary>
    Private WithEvents txtSifra_TrosM As TugaSifra = New TugaSifra("TrosokMesto", 4, txtImeTrosM, GreskaProv, True)
    Private WithEvents txtSifra_Pat As TugaSifra = New TugaSifra("Patnici", 4, txtImePat, GreskaProv, True)
    Private WithEvents txtSifra_Oe As TugaSifra = New TugaSifra("OrgEd", 6, txtImeOrg, GreskaProv, True)
    Private WithEvents txtSifra_Dok As TugaSifra = New TugaSifra("TipDok", 6, txtImeDok, GreskaProv, True)
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaKonfAzurTros, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        MojKonfAzurTros = LokObj
    End Sub
    Protected Overrides Sub NacrtajEkran()
        Dim iSirovo As Integer = 10
        Dim fontNum As New Font(TekProm.fontTekNum, iSirovo)
        Dim font As New Font(TekProm.fontTek, iSirovo)

        ' The ErrorProvider's container is set to this form so it can show errors on the code
        ' boxes placed on it.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 850)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovBezGroup()

        lstSostav = New NasLstEd("sostav", 30, 60, 550, 370, Nothing, True, fontNum, font)
        With lstSostav
            .PocniCrtanje()
            .DodajKolona("Sifra_TrosM", resTek.GetStrRob("m-sifra"), txtSifra_TrosM, 50)
            .DodajKolona("ImeTrosM", resTek.GetStrRob("m-imetrosm"), txtImeTrosM, 150, True)
            .DodajKolona("Sifra_Pat", resTek.GetStrRob("m-patnik"), txtSifra_Pat, 50)
            .DodajKolona("ImePat", resTek.GetStrRob("m-ime"), txtImePat, 150, True)
            .DodajKolona("Sifra_Oe", resTek.GetStrRob("m-sifra"), txtSifra_Oe, 50)
            .DodajKolona("ImeOrg", resTek.GetStrRob("m-ImeOE"), txtImeOrg, 150, True)
            .DodajKolona("Sifra_Dok", resTek.GetStrRob("m-SifDok"), txtSifra_Dok, 50)
            .DodajKolona("ImeDok", resTek.GetStrRob("m-ImeDok"), txtImeDok, 150, True)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' The grid calls OdiVoNovRed on every row change, and handlers are attached before
            ' Pocni starts the grid.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .MozeBrisenjeRed = True

            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {lstSostav, _
                                                txtSifra_TrosM, txtImeTrosM, _
                                                txtSifra_Pat, txtImePat, _
                                                txtSifra_Oe, txtImeOrg, _
                                                txtSifra_Dok, txtImeDok})

    End Sub
    Private Sub DodajHandleri()
        ' Only Pole_Enter1 is attached, so entering any code box sets bGridAktiven to True and
        ' nothing here resets it.
        AddHandler txtSifra_TrosM.Enter, AddressOf Pole_Enter1

        AddHandler txtSifra_Pat.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Oe.Enter, AddressOf Pole_Enter1

        AddHandler txtSifra_Dok.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Asks the object to run ForsCepnat on each row change and always returns True to the grid.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojKonfAzurTros.ForsCepnat()

        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        ' Focus goes to the first code column before the object runs SebePodigni.
        Me.ActiveControl = txtSifra_TrosM
        MojKonfAzurTros.SebePodigni()
    End Sub
    Protected Overrides Sub OdPocetok()
        ' The handler is called directly after Odnovo, so the grid is refilled whether or not the
        ' object raises DodeliOdObj.
        MojKonfAzurTros.Odnovo()
        MojKonfAzurTros_DodeliOdObj()
    End Sub
    Private Sub MojKonfAzurTros_DodeliOdObj() Handles MojKonfAzurTros.DodeliOdObj
        Dim iMax As Integer
        With MojKonfAzurTros
            ' UBound gives the last index, so iMax + 1 elements are copied. An empty source gives
            ' -1, copies nothing, and leaves only the blank row.
            iMax = UBound(.Stavki)
            ReDim Stavki(iMax)
            Array.Copy(.Stavki, Stavki, iMax + 1)
        End With

        Dim sRed() As String
        With lstSostav
            .PocniCrtanje()
            .BrisiLista()
            For i As Integer = 0 To iMax
                sRed = New String() {Stavki(i).Sifra_TrosM, Stavki(i).ImeTrosM, _
                                 Stavki(i).Sifra_Pat, Stavki(i).ImePat, _
                                 Stavki(i).Sifra_Oe, Stavki(i).ImeOrg, _
                                 Stavki(i).Sifra_Dok, Stavki(i).ImeDok}
                .DodajRedica(sRed)
            Next
            ' The blank row at the end lets the user type a new entry.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bOK As Boolean
        bOK = ProveriStavki()

        Return bOK
    End Function
    Private Function ProveriStavki() As Boolean
        Dim iBr As Integer = lstSostav.BrojNaRedici
        Dim sRed, sRedInt As String
        Dim sKA, sKAInt As String
        ' Only rows whose first code is non-blank are checked as the left side. Example: rows 2
        ' and 5 with the same four codes stop with the message argument "r. 2, 5" and return
        ' False.
        For i As Integer = 1 To iBr
            sKA = lstSostav.Pole("Sifra_TrosM", i).Trim
            ' The tab between codes keeps different splits apart, so "1","23" does not match
            ' "12","3".
            sRed = lstSostav.Pole("Sifra_Pat", i).Trim & vbTab & lstSostav.Pole("Sifra_Oe", i).Trim & vbTab & lstSostav.Pole("Sifra_Dok", i).Trim
            If sKA <> "" Then
                For j As Integer = i + 1 To iBr
                    sKAInt = lstSostav.Pole("Sifra_TrosM", j).Trim
                    sRedInt = lstSostav.Pole("Sifra_Pat", j).Trim & vbTab & lstSostav.Pole("Sifra_Oe", j).Trim & vbTab & lstSostav.Pole("Sifra_Dok", j).Trim
                    If sKA = sKAInt AndAlso sRed = sRedInt Then Msg.Por("IstiRedovi", "r. " & i.ToString & ", " & j.ToString) : Return False
                Next
            End If
        Next
        ReDim Stavki(-1)
        If iBr > 0 Then
            ' Sized for every grid row, then cut down. For example, with iBr = 3 and only rows 1
            ' and 3 filled, k ends at 1 and two entries remain. If no row is filled, k stays -1
            ' and Stavki becomes empty.
            ReDim Stavki(iBr)
            Dim k As Integer = -1
            For i As Integer = 1 To iBr
                ' Rows with a blank first code are dropped, and name columns are not copied back.
                If lstSostav.Pole("Sifra_TrosM", i).Trim <> "" Then
                    k = k + 1
                    With Stavki(k)
                        .Sifra_Pat = lstSostav.Pole("Sifra_Pat", i).Trim
                        .Sifra_Oe = lstSostav.Pole("Sifra_Oe", i).Trim
                        .Sifra_Dok = lstSostav.Pole("Sifra_Dok", i).Trim
                        .Sifra_TrosM = lstSostav.Pole("Sifra_TrosM", i).Trim
                    End With
                End If
            Next
            ReDim Preserve Stavki(k)
        End If
        ' The object receives the local array itself, which the next DodeliOdObj replaces with a
        ' fresh copy.
        MojKonfAzurTros.Stavki = Stavki
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is refused once any code box has had focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Two menu keys are offered in the left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeni(1) As String
        sMeni(0) = "a-trosokvid"
        sMeni(1) = "a-trosokmesto"
        Return sMeni
    End Function
    Private Sub PrikDodPolinja()

    End Sub
End Class
