' Edits a price list: a one-character price-list code in the header and a grid whose rows hold an
' article code, name, description, price, discount, special price, special discount, and start and
' end dates. The bound BazaCenPoArt object is both source and target. When it raises DodeliOdObj,
' the grid is rebuilt from its StavkiCen array. On acceptance, ProveriStavki rejects duplicate
' article codes and writes the non-empty rows back into StavkiCen. Focus handlers track whether a
' grid editor is active, which turns off preview navigation. A duplicate-article prompt can also
' queue a jump to the other row's price cell.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Public Class MaskCenPoArt
    Inherits WTrgP.MaskOpst

#Region "Deklariranja"
    ''' <summary>
    ''' Set True when any grid cell editor gets focus and False when the price-list code field does;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Row number to jump to after a duplicate-article prompt, with 0 meaning no jump is pending;
    ''' txtArt_Izlez sets it, VidiOdisNaLin consumes it and moving to a new grid row clears it.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0

    Private GreskaProv As ErrorProvider = New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private lblKojCen As New System.Windows.Forms.Label
    Private WithEvents txtKojCen As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtCena As New NumTextBox
    Private WithEvents txtOpis_Cena As New OpstTextBox
    Private txtSCena As New NumTextBox
    Private txtPopust As New NumTextBox
    Private txtSPopust As New NumTextBox
    Private WithEvents txtPocDat As New OpstTextDatum
    Private WithEvents txtKrDat As New OpstTextDatum
    Private sPoraka As String = ""
    ''' <summary>
    ''' Last dates seen by ProvPocDat and ProvkrDat for their columns.
    ''' </summary>
    Private bBesePocDat, bBeseKrDat As Date
    Private WithEvents MojCenPoArt As BazaCenPoArt
    Private WithEvents lstStavki As NasLstEd

#End Region

    Public Sub New(ByVal LokObj As BazaCenPoArt, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()

        MojCenPoArt = LokObj
    End Sub
    Protected Overrides Sub NacrtajEkran()
        Dim fontNum, fontString As Font
        fontNum = New Font(TekProm.fontTekNum, 10)
        fontString = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 850)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("Cenovnik", 2, lblKojCen, txtKojCen)

        ZavrsiGroup(624)

        NovBezGroup()
        lstStavki = New NasLstEd("sostav", 10, 120, 640, 370, Nothing, True, fontNum, fontString)
        lstStavki.MozeBrisenjeRed = True

        ' The column keys given here ("art", "cena", "pocdat" and so on) are the names
        ' ProveriStavki, ProvIstiArt and VidiOdisNaLin read back through Pole and
        ' OdiNaRedicaKolona, so renaming a key means changing those reads too.
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtArt, 60, False, AddressOf txtArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 140, True, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis_Cena, 145, False, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 75, False, Nothing)
            .DodajKolona("pop", resTek.GetStrRob("mp-Uces"), txtPopust, 50, False, Nothing)
            .DodajKolona("scena", resTek.GetStrRob("m-cena-pos"), txtSCena, 75, False, Nothing)
            .DodajKolona("spop", resTek.GetStrRob("m-uces-spec"), txtSPopust, 50, False, Nothing)
            .DodajKolona("pocdat", resTek.GetStrRob("datum"), txtPocDat, 100, False, AddressOf ProvPocDat)
            .DodajKolona("krdat", resTek.GetStrRob("m-datdo"), txtKrDat, 100, False, AddressOf ProvkrDat)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            Call DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {lstStavki, txtArt, txtImeArt, txtOpis_Cena, txtCena, txtPopust, txtSCena, txtSPopust, txtPocDat, txtPocDat.DatumBox, txtKrDat, txtKrDat.DatumBox})

        txtKojCen.DelOdKluc = True
    End Sub
    Private Sub DodajHandleri()
        AddHandler txtKojCen.Enter, AddressOf Pole_Enter
        AddHandler txtArt.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis_Cena.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtSCena.Enter, AddressOf Pole_Enter1
        AddHandler txtPopust.Enter, AddressOf Pole_Enter1
        AddHandler txtSPopust.Enter, AddressOf Pole_Enter1
        AddHandler txtPocDat.Enter, AddressOf Pole_Enter1
        AddHandler txtKrDat.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Stores the start-date editor's value as the last seen date and returns True, so leaving the
    ''' cell is not blocked.
    ''' </summary>
    Private Function ProvPocDat() As Boolean
        Dim PD As Date = txtPocDat.DatumBox.Value
        Dim bpd As String = lstStavki.Pole("pocdat")

        If bpd <> "" AndAlso PD = Konv.TxtVoDate(bpd) AndAlso PD <> bBesePocDat Then

        End If
        bBesePocDat = PD
        Return True
    End Function
    ''' <summary>
    ''' Same as ProvPocDat for the end-date column.
    ''' </summary>
    Private Function ProvkrDat() As Boolean

        Dim KD As Date = txtKrDat.DatumBox.Value
        Dim bkrd As String = lstStavki.Pole("krdat")

        If bkrd <> "" AndAlso KD = Konv.TxtVoDate(bkrd) AndAlso KD <> bBeseKrDat Then

        End If
        bBeseKrDat = KD
        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Row-change callback registered through PostaviCallBackRutini; it calls ForsCepnat on the
    ''' bound object and returns True so the move goes ahead.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojCenPoArt.ForsCepnat()
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKojCen
        txtKojCen.MaxLength = 1
    End Sub
    ''' <summary>
    ''' Resets the object with Odnovo, then calls the refill handler directly so the screen shows
    ''' the reset state before focus returns to the code field.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojCenPoArt.Odnovo()
        MojCenPoArt_DodeliOdObj()
        If txtKojCen.Visible And txtKojCen.Enabled Then Me.ActiveControl = txtKojCen
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from the object. Each StCenovnik becomes a row of nine strings in the
    ''' column order set in NacrtajEkran; numbers go through Convert.ToString and dates keep only
    ''' their date part. A blank row is always appended for new entries, so when StavkiCen is
    ''' Nothing the grid shows just that row.
    ''' </summary>
    Private Sub MojCenPoArt_DodeliOdObj() Handles MojCenPoArt.DodeliOdObj
        Dim ar() As String

        Dim Kojart As Integer
        txtKojCen.Text = MojCenPoArt.Tip_Cena

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        If Not MojCenPoArt.StavkiCen Is Nothing Then
            With MojCenPoArt

                For Kojart = 0 To UBound(.StavkiCen)
                    ar = New String() {.StavkiCen(Kojart).SifArt, .StavkiCen(Kojart).ImeArt, .StavkiCen(Kojart).Opis, Convert.ToString(.StavkiCen(Kojart).Cena), Convert.ToString(.StavkiCen(Kojart).Popust), Convert.ToString(.StavkiCen(Kojart).SCena), Convert.ToString(.StavkiCen(Kojart).SPopust), .StavkiCen(Kojart).PocDat.Date.ToString, .StavkiCen(Kojart).KrDat.Date.ToString}
                    lstStavki.DodajRedica(ar)
                Next

            End With
        End If

        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function
    ''' <summary>
    ''' Returns False on the first repeated article code, which blocks acceptance. For example, rows
    ''' 1 and 3 both holding "100" show the message for "100". Otherwise it copies the rows into the
    ''' object and returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim MojRed, br1, br2, i0 As Integer
        Dim sval As String
        Dim Vrednost As Decimal = 0

        GreskaProv.SetError(lstStavki, "")

        oForm.staPrv.Panels(0).Text = ""

        MojRed = lstStavki.BrojNaRedici

        For br1 = 1 To MojRed
            sval = lstStavki.Pole("art", br1).ToString.Trim
            If sval <> "" Then
                ' Compares each non-empty code only with later rows, so each pair is checked once.
                For br2 = br1 + 1 To MojRed
                    If sval = lstStavki.Pole("art", br2).ToString.Trim Then
                        MsgBox("Ima dva isti artikli " & sval)
                        Return False
                    End If
                Next
            End If
        Next

        ' Starts as an empty array. When the grid reports 0 rows, the object's StavkiCen is left
        ' as it was.
        Dim StCen(-1) As BazaCenPoArt.StCenovnik
        Dim i0Kojart As Integer

        If MojRed > 0 Then
            ' Sized to MojRed+1 slots and later trimmed to the filled ones. For example, with 5
            ' rows where rows 2 and 5 are blank, i0Kojart ends at 2 and three items remain. If
            ' every row is blank, i0Kojart stays -1 and the array becomes empty.
            ReDim StCen(MojRed)
            i0Kojart = -1
            For i0 = 0 To MojRed - 1
                ' Grid rows are numbered from 1, while the array index i0Kojart counts only the
                ' non-blank rows from 0.
                If lstStavki.Pole("art", i0 + 1).Trim <> "" Then
                    i0Kojart = i0Kojart + 1
                    With StCen(i0Kojart)
                        .SifArt = lstStavki.Pole("art", i0 + 1).Trim
                        .ImeArt = lstStavki.Pole("imeart", i0 + 1).Trim
                        .Opis = lstStavki.Pole("opis", i0 + 1).Trim
                        .Cena = Konv.TxtVoDec(lstStavki.Pole("cena", i0 + 1))
                        .Popust = Konv.TxtVoDec(lstStavki.Pole("pop", i0 + 1))
                        .SCena = Konv.TxtVoDec(lstStavki.Pole("scena", i0 + 1))
                        .SPopust = Konv.TxtVoDec(lstStavki.Pole("spop", i0 + 1))
                        .PocDat = Konv.TxtVoDate(lstStavki.Pole("pocdat", i0 + 1))
                        .KrDat = Konv.TxtVoDate(lstStavki.Pole("krdat", i0 + 1))
                    End With
                End If
            Next

            ReDim Preserve StCen(i0Kojart)
            MojCenPoArt.StavkiCen = StCen
        End If

        Return True
    End Function


    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False

    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False

    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Copies the trimmed code into the object once the field validates, so the typed value is
    ''' already on the object when the form is accepted.
    ''' </summary>
    Private Sub txtKojCen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojCen.Validated
        MojCenPoArt.Tip_Cena = txtKojCen.Text.Trim
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-katart", "a-pregart"}
    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub

    ''' <summary>
    ''' Runs when the article cell is left and always returns True, so a duplicate only warns. For
    ''' example, editing row 4 with a code already on row 2 gives iRedDupl 2 and a message ending ":
    ''' Linija 2"; if Norrelor returns True, the jump to row 2 is queued.
    ''' </summary>
    Private Function txtArt_Izlez() As Boolean
        Dim iRedDupl As Integer
        If ProvIstiArt(txtArt.Text.Trim, lstStavki.TekovnaRedica, iRedDupl) Then
            If Msg.Norrelor("art-poveke-stv", txtArt.Text & ": Linija " & iRedDupl.ToString, DaNe.Ne, True, "odi-na-stavkata", "") Then
                bImaDaOdisNaLin = iRedDupl
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns the first other row holding the same trimmed code and puts its number in KadeDupla.
    ''' An empty code returns False at once and leaves KadeDupla untouched.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim Red As Integer
        Dim TekArt As String
        If wSifArt = "" Then Return False

        With lstStavki
            For Red = 1 To .BrojNaRedici
                TekArt = .Pole("art", Red).ToString.Trim
                If TekArt = wSifArt AndAlso Red <> NaKojaRedica Then
                    KadeDupla = Red
                    Return True
                End If
            Next
        End With

        Return False
    End Function
    ''' <summary>
    ''' Moves to the price column of the queued row, then clears the request so the jump happens
    ''' only once.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "cena")
            bImaDaOdisNaLin = 0
        End If
    End Sub

    ''' <summary>
    ''' Entering the price editor is the trigger that carries out a queued jump.
    ''' </summary>
    Private Sub txtCena_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Enter
        VidiOdisNaLin()
    End Sub
End Class
