' Edits the rows of a BazaLstPoeniIznos object in a grid with three numeric columns and a
' one-character flag column, each bound to its own editor control. DrugoLoad and OdPocetok load
' the object with Podigni(True) and then call MojLstPartic_DodeliOdObj, which copies
' StavkiLstPoeniIznos into Stavki and redraws the grid ending in a blank row. ProveriStavki runs
' from the base form's action check, rebuilds Stavki from complete grid rows and assigns it back
' to StavkiLstPoeniIznos. Focus entering or leaving an editor sets bGridAktiven, and that flag
' blocks preview navigation during cell editing.
Partial Public Class MaskLstPoeniIznos

#Region "MaskLstPartic Metodi"

    Public Sub New(ByVal LokObj As BazaLstPoeniIznos, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Storing the object in the WithEvents field hooks its DodeliOdObj event to
        ' MojLstPartic_DodeliOdObj.
        MojLstPartic = LokObj

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "MaskLstPartic Data"

    'Komponenti
    Dim bGridAktiven As Boolean = False

    Private GreskaProv As New ErrorProvider()
    Private grboxOsn As New System.Windows.Forms.GroupBox()

    Private WithEvents txtPoeni_Od As New NumTextBox("0+")
    Private WithEvents txtPoeni_Do As New NumTextBox("0+")
    Private WithEvents txtIznos_Vouch As New NumTextBox("0+")
    Private WithEvents lstLstPartic As NasLstEd
    ''' <summary>
    ''' Editor for the flag column: a StrTextBox of length 1, built with "DN" and reporting through
    ''' GreskaProv.
    ''' </summary>
    Private WithEvents txtDogFlag As New StrTextBox(1, "DN", True, GreskaProv)

    'Niza
    Dim Stavki() As BazaLstPoeniIznos.LstPoeniIznos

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

        lstLstPartic = New NasLstEd("partic", 8, 50, 380, 420, Nothing, True, DefFontNum, DefFont)
        With lstLstPartic
            .PocniCrtanje()
            ' Column keys must match the names ProveriStavki reads through Pole, including the
            ' lower-case dogflag.
            .DodajKolona("Poeni_Od", modPrv.resTek.GetStrRob("iznos-od"), txtPoeni_Od, 100, False, Nothing)
            .DodajKolona("Poeni_Do", modPrv.resTek.GetStrRob("iznos-do"), txtPoeni_Do, 100, False, Nothing)
            .DodajKolona("Iznos_Vouch", modPrv.resTek.GetStrRob("m-iznvauc"), txtIznos_Vouch, 100, False, Nothing)
            .DodajKolona("dogflag", modPrv.resTek.GetStrRob("p-da_ne"), txtDogFlag, 100, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' Row changes go to OdiVoNovRed; the editor focus handlers are attached before Pocni.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstLstPartic, txtPoeni_Od, txtPoeni_Do, txtIznos_Vouch, txtDogFlag})

    End Sub

    Private Sub DodajHandleri()
        'Dodavanje dopolnitelni handleri za forsiranje pregled 
        'txtPoeni_Od
        AddHandler txtPoeni_Od.Enter, AddressOf Me.Pole_Enter1
        ' Enter sets bGridAktiven and Leave clears it, through Pole_Enter1 and Pole_Enter
        ' respectively.
        AddHandler txtPoeni_Od.Leave, AddressOf Me.Pole_Enter

        'txtPoeni_Do
        AddHandler txtPoeni_Do.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtPoeni_Do.Leave, AddressOf Me.Pole_Enter

        'txtIznos_Vouch
        AddHandler txtIznos_Vouch.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtIznos_Vouch.Leave, AddressOf Me.Pole_Enter

        'txtDogFlag
        AddHandler txtDogFlag.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtDogFlag.Leave, AddressOf Me.Pole_Enter

    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub


    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        ' Each row change makes the object ForsCepnat; the callback always returns True.
        MojLstPartic.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        ' Narrows the form by 200; NacrtajEkran here does not widen it first.
        Me.Width = Me.Width - 200

        lstLstPartic.MozeBrisenjeRed = True
        MojLstPartic.Podigni(True)
        MojLstPartic_DodeliOdObj()
        Me.ActiveControl = lstLstPartic


    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the object before reloading it and redrawing the grid.
        MojLstPartic.Odnovo()
        MojLstPartic.Podigni(True)
        MojLstPartic_DodeliOdObj()
        Me.ActiveControl = lstLstPartic
    End Sub

#Region "Objekt Dogadjanja"

    'Privatni, Pomosni, za Objektot LstPartic
    Private WithEvents MojLstPartic As BazaLstPoeniIznos

    Private Sub MojLstPartic_DodeliOdObj() Handles MojLstPartic.DodeliOdObj

        'Sinhro se objektot tekoKartica so sobata tekovKartica
        With MojLstPartic

            Dim UB As Integer
            Dim Sl() As String
            Dim Red As Integer

            ' A Nothing list gives UB = -1, so no data rows are added and the grid shows just the
            ' blank row.
            If .StavkiLstPoeniIznos Is Nothing Then
                UB = -1
                Stavki = Nothing
            Else
                UB = UBound(.StavkiLstPoeniIznos)
                ReDim Stavki(UB)
                Array.Copy(.StavkiLstPoeniIznos, Stavki, UB + 1)
            End If

            lstLstPartic.PocniCrtanje()
            lstLstPartic.BrisiLista()

            For Red = 0 To UB
                Sl = New String(3) {}
                Sl(0) = Stavki(Red).Poeni_Od.ToString
                Sl(1) = Stavki(Red).Poeni_Do.ToString
                Sl(2) = Stavki(Red).Iznos_Vouch.ToString

                ' DogFlag is placed without ToString, unlike the numeric fields.
                Sl(3) = Stavki(Red).DogFlag

                lstLstPartic.DodajRedica(Sl)
            Next

            ' One blank row is left for a new entry.
            lstLstPartic.DodajRedica()
            lstLstPartic.ZavrsiCrtanjeBezFokus()
            lstLstPartic.PocniBezFokus()

        End With

    End Sub

#End Region

#Region " Proveri, PrebarUsluga, Printaj, IzgledajReferenca, MozeKopce "

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Return ProveriStavki()

    End Function

    Private Function ProveriStavki() As Boolean

        Dim i As Integer
        Dim iBrojNaRedici As Integer = lstLstPartic.BrojNaRedici
        Dim iBrojStavki As Integer = -1
        GreskaProv.SetError(lstLstPartic, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""
        ' Starts empty; when the grid has no rows, the object's StavkiLstPoeniIznos is not
        ' reassigned.
        ReDim Stavki(-1)
        If iBrojNaRedici > 0 Then
            ReDim Stavki(iBrojNaRedici)

            For i = 0 To iBrojNaRedici - 1
                ' All four columns must be non-blank for a row to be kept; Pole addresses rows
                ' from 1, so i + 1.
                If lstLstPartic.Pole("Poeni_Od", i + 1).Trim <> "" AndAlso _
                   lstLstPartic.Pole("Poeni_Do", i + 1).Trim <> "" AndAlso _
                   lstLstPartic.Pole("Iznos_Vouch", i + 1).Trim <> "" AndAlso _
                   lstLstPartic.Pole("dogflag", i + 1).Trim <> "" Then

                    iBrojStavki = iBrojStavki + 1
                    Stavki(iBrojStavki).Poeni_Od = Konv.TxtVoDec(lstLstPartic.Pole("Poeni_Od", i + 1))
                    Stavki(iBrojStavki).Poeni_Do = Konv.TxtVoDec(lstLstPartic.Pole("Poeni_Do", i + 1))
                    Stavki(iBrojStavki).Iznos_Vouch = Konv.TxtVoDec(lstLstPartic.Pole("Iznos_Vouch", i + 1))
                    ' The flag is converted with ObjVoStr, the other three fields with TxtVoDec.
                    Stavki(iBrojStavki).DogFlag = Konv.ObjVoStr(lstLstPartic.Pole("dogflag", i + 1))

                End If
            Next
            ' Example: 4 grid rows where only rows 1 and 4 are complete give iBrojStavki = 1 and a
            ' two-element array. No complete rows leave it at -1, an empty array.
            ReDim Preserve Stavki(iBrojStavki)
            MojLstPartic.StavkiLstPoeniIznos = Stavki

        End If

        ' Always True, whether or not any row was kept.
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

#End Region

End Class
