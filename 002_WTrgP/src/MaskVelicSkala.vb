''' <summary>
''' Master-detail form for a size scale held in a BazaVelicSkala object: a header with key and name,
''' and a grid listing the sizes. NacrtajEkran builds the header group and a two-column NasLstEd
''' grid whose code column is edited by a TugaSifra linked to the name editor.
''' MojVelicSkala_DodeliOdObj rebuilds the grid from StavkiVelicSkala. ProveriStavki, reached
''' through DrugoProveriAkc, rejects duplicate codes and writes the non-blank rows back to the
''' object. Enter handlers keep bGridAktiven current, and MozePreviewNavig reads it.
''' </summary>
Public Class MaskVelicSkala

    Private WithEvents txtSifra_VelSkala As Kluc
    Private WithEvents MojVelicSkala As BazaVelicSkala
    Private WithEvents lstStavki As NasLstEd

    ''' <summary>
    ''' True while focus is in the grid's code editor and False once a header field is entered;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' Holds the row number of a duplicate the user chose to go to in txtSifra_Velic_Izlez; it is
    ''' reset to 0 on every new grid row.
    ''' </summary>
    Dim bImaDaOdisNaLin As Integer = 0

    Dim GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblSifra_VelSkala As New Label, lblIme_VelSkala As New Label
    Private WithEvents txtIme_VelSkala As New OpstTextBox
    Private txtImeVelic As New OpstTextBox
    ''' <summary>
    ''' Editor for the grid's code column, linked to txtImeVelic, which edits the name column.
    ''' </summary>
    Private WithEvents txtSifra_Velic As New TugaSifra("Velicina", 6, txtImeVelic, Nothing)
    Private sPoraka As String = ""
    Public Sub New(ByVal LokObj As BazaVelicSkala, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call
        MojVelicSkala = LokObj
        txtSifra_VelSkala = New Kluc("VelicSkala", 10, MojVelicSkala, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        Dim FontStv As Font = New System.Drawing.Font(TekProm.fontTekNum, 10.0!)
        Dim fFont As New Drawing.Font(TekProm.fontTekNum, 10.0!)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 850)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("Sifra", 10, lblSifra_VelSkala, txtSifra_VelSkala)
        DodPole("Ime", 30, lblIme_VelSkala, txtIme_VelSkala)
        ZavrsiGroup(624)

        NovBezGroup()
        lstStavki = New NasLstEd("velicskala", 10, 120, 600, 370, Nothing, True, FontStv, fFont)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            ' The code column is width 80, and txtSifra_Velic_Izlez is passed as its callback.
            .DodajKolona("sifra", resTek.GetStrRob("m-sifravelic"), txtSifra_Velic, 80, False, AddressOf Me.txtSifra_Velic_Izlez)
            .DodajKolona("ime", resTek.GetStrRob("Ime"), txtImeVelic, 200, True)
            ' A call with no values appends one empty row for entry.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed forces ForsCepnat on the object and always returns True.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        ' The two column editors are added to the form's controls alongside the grid.
        Me.Controls.AddRange(New Control() {lstStavki, txtSifra_Velic, txtImeVelic})
    End Sub
    Private Sub DodajHandleri()
        AddHandler txtSifra_VelSkala.Enter, AddressOf Me.Pole_Enter
        AddHandler txtIme_VelSkala.Enter, AddressOf Me.Pole_Enter
        AddHandler txtSifra_Velic.Enter, AddressOf Me.Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojVelicSkala.ForsCepnat()
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_VelSkala
    End Sub
    Protected Overrides Sub OdPocetok()
        MojVelicSkala.Odnovo()
        MojVelicSkala_DodeliOdObj()
        Me.ActiveControl = txtSifra_VelSkala
    End Sub
    Private Sub MojVelicSkala_DodeliOdObj() Handles MojVelicSkala.DodeliOdObj
        txtIme_VelSkala.Text = MojVelicSkala.Ime_VelSkala

        ' The grid is cleared and refilled between PocniCrtanje and ZavrsiCrtanjeBezFokus. When
        ' StavkiVelicSkala is Nothing, only the trailing empty row is added.
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        If MojVelicSkala.StavkiVelicSkala IsNot Nothing Then
            For q As Integer = 0 To UBound(MojVelicSkala.StavkiVelicSkala)
                With MojVelicSkala.StavkiVelicSkala(q)
                    ' The numeric code goes through Konv.ObjVoStr so the row holds text.
                    lstStavki.DodajRedica(New String() {Konv.ObjVoStr(.Sfra_Velic), .ImeVelic})
                End With
            Next
        End If

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
    End Sub
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    Private Function ProveriStavki() As Boolean
        Dim BrRed, j, myi, ri, q As Integer
        Dim wSifra As String
        Dim wStav() As BazaVelicSkala.StVelicSkalaStav
        Dim stavi As Decimal = 0
        ' The earlier grid error and the status panel text are cleared before checking again.
        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        BrRed = lstStavki.BrojNaRedici

        ' Rows are numbered from 1. Each non-blank code is compared with every later row. For
        ' codes 5, 7, 5, row 1 matches row 3, so a message is shown and False is returned before
        ' the object is changed.
        For myi = 1 To BrRed
            wSifra = lstStavki.Pole("sifra", myi).ToString.Trim
            If wSifra <> "" Then
                For ri = myi + 1 To BrRed
                    If wSifra = lstStavki.Pole("sifra", ri).ToString.Trim Then
                        MsgBox("Ima dve isti Sifri " & wSifra)
                        Return False
                    End If
                Next
            End If
        Next

        ReDim wStav(-1)
        ' With no grid rows, the object's list is left as it was.
        If BrRed > 0 Then

            ' The array gets BrRed+1 slots and q counts the filled ones. For rows "5", "", "7", q
            ' ends at 1: slot 0 holds code 5 with RbrVoSkala 1 and slot 1 holds code 7 with
            ' RbrVoSkala 3, so the position keeps the grid row number, skipped blanks included.
            ReDim wStav(BrRed)
            q = -1
            For j = 0 To BrRed - 1
                If lstStavki.Pole("sifra", j + 1).Trim <> "" Then
                    q = q + 1
                    With wStav(q)
                        .Sfra_Velic = Konv.ObjVoInt(lstStavki.Pole("sifra", j + 1).Trim)
                        .ImeVelic = lstStavki.Pole("ime", j + 1).Trim
                        .RbrVoSkala = j + 1
                    End With
                End If
            Next
            ' Trims to the q+1 filled slots; if every row is blank, q stays -1 and the array
            ' becomes empty.
            ReDim Preserve wStav(q)
            MojVelicSkala.StavkiVelicSkala = wStav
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
        ' Preview navigation is refused while focus is in the grid.
        If (bGridAktiven) Then
            Return False
        End If
        Return True
    End Function
    Private Sub txtIme_VelSkala_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme_VelSkala.Validated
        MojVelicSkala.Ime_VelSkala = txtIme_VelSkala.Text.Trim
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {""}
    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub
    ''' <summary>
    ''' When the code entered duplicates another row, the user is asked, with No as the default. On
    ''' a yes, that row is kept in bImaDaOdisNaLin. For example, entering 12 on row 4 when row 2
    ''' holds 12 shows "12: Linija 2". It always returns True, so leaving the cell is never blocked.
    ''' </summary>
    Private Function txtSifra_Velic_Izlez() As Boolean
        Dim dupla As Integer
        If ProvIstiArt(txtSifra_Velic.Text.Trim, lstStavki.TekovnaRedica, dupla) Then
            If Msg.Norrelor("art-poveke-stv", txtSifra_Velic.Text & ": Linija " & dupla.ToString, DaNe.Ne, True, "odi-na-stavkata") Then
                bImaDaOdisNaLin = dupla
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True for the first row other than NaKojaRedica whose trimmed code equals wSifra.
    ''' KadeDupla is set only in that case, and a blank code never counts as a duplicate.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifra As String, ByVal NaKojaRedica As Integer, _
                                 ByRef KadeDupla As Integer) As Boolean
        Dim i As Integer
        Dim wSif As String

        If wSifra = "" Then
            Return False
        End If

        With Me.lstStavki
            For i = 1 To .BrojNaRedici
                wSif = .Pole("sifra", i).ToString.Trim
                If wSif = wSifra Then
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function
    Protected Overrides Sub CistPregled()
        IzvMatic.PreglVelicSkala("G")
    End Sub
End Class
