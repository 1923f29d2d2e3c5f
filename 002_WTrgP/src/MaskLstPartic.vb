' Shows the rows of a BazaLstPartic object in an editable grid of five numeric columns, each
' edited through its own NumTextBox, and writes the edited rows back to that object. DrugoLoad and
' OdPocetok load the object with Podigni(True) and then call MojLstPartic_DodeliOdObj, which
' copies StavkiLstPartic into Stavki and redraws the grid with a blank row at the end. When the
' base form checks the action, ProveriStavki rebuilds Stavki from the filled grid rows and assigns
' it to StavkiLstPartic. Enter and Leave on the editors keep bGridAktiven up to date, and that
' flag disables preview navigation while a cell is being edited.
Partial Public Class MaskLstPartic

#Region "MaskLstPartic Metodi"

    Public Sub New(ByVal LokObj As BazaLstPartic, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Assigning the WithEvents field is what connects MojLstPartic_DodeliOdObj to the object's
        ' DodeliOdObj event.
        MojLstPartic = LokObj

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "MaskLstPartic Data"

    'Komponenti
    Dim bGridAktiven As Boolean = False

    Private GreskaProv As New ErrorProvider()
    Private grboxOsn As New System.Windows.Forms.GroupBox()

    Private WithEvents lstLstPartic As NasLstEd
    Private WithEvents txtIznos_Od As New NumTextBox("0+")
    Private WithEvents txtIznos_Do As New NumTextBox("0+")
    Private WithEvents txtIzn_Partic As New NumTextBox("0+")
    Private WithEvents txtIzn_Marza As New NumTextBox("0+")
    Private WithEvents txtPreth_Marza As New NumTextBox("0+")

    'Niza
    Dim Stavki() As LstPartic

    'Poraka
    Dim sPoraka As String = ""

#End Region

    Protected Overrides Sub NacrtajEkran()

        Dim DefFontNum As New Font(TekProm.fontTekNum, 10)
        Dim DefFont As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-lstpartic", 580, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovBezGroup()
        Me.Width = Me.Width + 130

        lstLstPartic = New NasLstEd("partic", 8, 50, 380, 420, Nothing, True, DefFontNum, DefFont)
        With lstLstPartic
            .PocniCrtanje()
            ' These column keys are the names ProveriStavki later passes to Pole, so a key must be
            ' changed in both places.
            .DodajKolona("iznos_od", modPrv.resTek.GetStrRob("iznos-od"), txtIznos_Od, 100, False, Nothing)
            .DodajKolona("iznos_do", modPrv.resTek.GetStrRob("iznos-do"), txtIznos_Do, 100, False, Nothing)
            .DodajKolona("izn_partic", modPrv.resTek.GetStrRob("m-lstpartic"), txtIzn_Partic, 100, False, Nothing)
            .DodajKolona("izn_marza", modPrv.resTek.GetStrRob("m-lstmarza"), txtIzn_Marza, 100, False, Nothing)
            .DodajKolona("preth_marza", modPrv.resTek.GetStrRob("m-prethmarza"), txtPreth_Marza, 100, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' Every move to another row calls OdiVoNovRed; the extra editor handlers are added
            ' after the columns exist and before Pocni.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstLstPartic, txtIznos_Od, txtIznos_Do, _
                                    txtIzn_Partic, txtIzn_Marza, txtPreth_Marza})

    End Sub

    Private Sub DodajHandleri()
        'Dodavanje dopolnitelni handleri za forsiranje pregled 
        'txtIznos_Od
        AddHandler txtIznos_Od.Enter, AddressOf Me.Pole_Enter1
        ' Enter goes to Pole_Enter1 and Leave goes to Pole_Enter, so bGridAktiven is True only
        ' while one of the five editors has focus.
        AddHandler txtIznos_Od.Leave, AddressOf Me.Pole_Enter

        'txtIznos_Do
        AddHandler txtIznos_Do.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtIznos_Do.Leave, AddressOf Me.Pole_Enter

        'txtIzn_Partic
        AddHandler txtIzn_Partic.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtIzn_Partic.Leave, AddressOf Me.Pole_Enter


        'txtIzn_Marza
        AddHandler txtIzn_Marza.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtIzn_Marza.Leave, AddressOf Me.Pole_Enter

        'txtPreth_Marza
        AddHandler txtPreth_Marza.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtPreth_Marza.Leave, AddressOf Me.Pole_Enter

    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' On each row change the object is asked to ForsCepnat, and the callback always answers True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojLstPartic.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.Width = Me.Width - 200

        lstLstPartic.MozeBrisenjeRed = True
        MojLstPartic.Podigni(True)
        MojLstPartic_DodeliOdObj()
        Me.ActiveControl = lstLstPartic


    End Sub

    Protected Overrides Sub OdPocetok()
        MojLstPartic.Odnovo()
        MojLstPartic.Podigni(True)
        MojLstPartic_DodeliOdObj()
        Me.ActiveControl = lstLstPartic
    End Sub

#Region "Objekt Dogadjanja"

    'Privatni, Pomosni, za Objektot KarticaPartic
    Private WithEvents MojLstPartic As BazaLstPartic

    ''' <summary>
    ''' Replaces the whole grid with the object's current StavkiLstPartic, whether it is reached
    ''' through the DodeliOdObj event or called directly.
    ''' </summary>
    Private Sub MojLstPartic_DodeliOdObj() Handles MojLstPartic.DodeliOdObj

        'Sinhro se objektot tekoKartica so sobata tekovKartica
        With MojLstPartic

            Dim UB As Integer
            Dim Sl() As String
            Dim Red As Integer

            ' With no list, UB = -1, so the loop adds nothing and only the blank entry row
            ' remains.
            If .StavkiLstPartic Is Nothing Then
                UB = -1
                Stavki = Nothing
            Else
                UB = UBound(.StavkiLstPartic)
                ReDim Stavki(UB)
                Array.Copy(.StavkiLstPartic, Stavki, UB + 1)
            End If

            lstLstPartic.PocniCrtanje()
            lstLstPartic.BrisiLista()

            For Red = 0 To UB
                Sl = New String(4) {}
                Sl(0) = Stavki(Red).Iznos_Od.ToString
                Sl(1) = Stavki(Red).Iznos_Do.ToString
                Sl(2) = Stavki(Red).Izn_Partic.ToString
                Sl(3) = Stavki(Red).Izn_Marza.ToString
                Sl(4) = Stavki(Red).Preth_Marza.ToString

                lstLstPartic.DodajRedica(Sl)
            Next

            ' A blank row is left at the end for a new entry.
            lstLstPartic.DodajRedica()
            lstLstPartic.ZavrsiCrtanjeBezFokus()
            lstLstPartic.PocniBezFokus()

        End With

    End Sub

#End Region

#Region " DrugoProveriAkc, "

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    Private Function ProveriStavki() As Boolean

        Dim i As Integer
        Dim iBrojNaRedici As Integer = lstLstPartic.BrojNaRedici
        Dim iBrojStavki As Integer = -1
        GreskaProv.SetError(lstLstPartic, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""
        ' If the grid reports no rows, Stavki stays empty and StavkiLstPartic keeps its previous
        ' value.
        ReDim Stavki(-1)
        If iBrojNaRedici > 0 Then
            ReDim Stavki(iBrojNaRedici)

            For i = 0 To iBrojNaRedici - 1
                ' A row is kept only when iznos_od, iznos_do and izn_marza are filled; izn_partic
                ' and preth_marza may be blank. Pole counts rows from 1, hence i + 1.
                If lstLstPartic.Pole("iznos_od", i + 1).Trim <> "" AndAlso _
                   lstLstPartic.Pole("iznos_do", i + 1).Trim <> "" AndAlso _
                   lstLstPartic.Pole("izn_marza", i + 1).Trim <> "" Then

                    iBrojStavki = iBrojStavki + 1
                    Stavki(iBrojStavki).Iznos_Od = Konv.TxtVoDec(lstLstPartic.Pole("iznos_od", i + 1))
                    Stavki(iBrojStavki).Iznos_Do = Konv.TxtVoDec(lstLstPartic.Pole("iznos_do", i + 1))
                    Stavki(iBrojStavki).Izn_Partic = Konv.TxtVoDec(lstLstPartic.Pole("izn_partic", i + 1))
                    Stavki(iBrojStavki).Izn_Marza = Konv.TxtVoDec(lstLstPartic.Pole("izn_marza", i + 1))
                    Stavki(iBrojStavki).Preth_Marza = Konv.TxtVoDec(lstLstPartic.Pole("preth_marza", i + 1))

                End If
            Next
            ' Trims the array to the kept rows: with 3 grid rows and row 2 missing iznos_do, rows
            ' 1 and 3 go to indices 0 and 1, and two elements remain. Keeping none leaves
            ' iBrojStavki at -1 and an empty array.
            ReDim Preserve Stavki(iBrojStavki)
            MojLstPartic.StavkiLstPartic = Stavki

        End If

        ' Always passes; incomplete rows are dropped without any error.
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        'Ne printaj od tastaturer koga pregleduvas
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return Nothing
    End Function

#End Region

End Class
