' Form for a currency rate list: one date field plus a grid with one row per currency (code, name
' and four rate columns). DodeliOdObj copies the object's StavkiKursnaL array into Stavki and
' fills the grid, ending with an empty row. On acceptance, ProveriStavki reads the grid back,
' keeps only rows with a currency code, and hands the result to the object. bGridAktiven tracks
' whether focus is in a grid editor, and MozePreviewNavig uses it.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime

Public Class MaskKrsVaznost
    Inherits MaskOpst

    ''' <summary>
    ''' Set by Pole_Enter1 when any grid editor gets focus and cleared by Pole_Enter when the date
    ''' box does.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblDatum As New Label
    Private WithEvents txtdatum As New DatumTextBox

    Private grboxOsn As New GroupBox

    Private txtImeVal As New OpstTextBox
    Private WithEvents txtKojaVal As New TugaSifra("KrsLista", 3, txtImeVal, Nothing)
    Private WithEvents txtKupoven As New NumTextBox("0+")
    Private WithEvents txtProdazen As New NumTextBox("0+")
    Private WithEvents txtSreden As New NumTextBox("0+")
    Private WithEvents txtPazaren As New NumTextBox("0+")

    Private WithEvents lstKrsVaznost As NasLstEd

    Private WithEvents MojKrsVaznost As BazaKrsVaznost

    ''' <summary>
    ''' Working array of rows, filled from the object in DodeliOdObj and rebuilt from the grid in
    ''' ProveriStavki.
    ''' </summary>
    Private Stavki() As KursnaLista

    Public Sub New(ByVal LokObj As BazaKrsVaznost, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()
        MojKrsVaznost = LokObj

    End Sub

    Protected Overloads Overrides Sub NacrtajEkran()
        Dim fontVnes As New Font(TekProm.fontTekNum, 11)
        Dim fontLstVred As New Font(TekProm.fontTekNum, 11)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-krsvaznost", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("datum", 10, lblDatum, txtdatum)

        ZavrsiGroup(624)
        NovBezGroup()
        lstKrsVaznost = New NasLstEd("krsl", 8, 100, 500, 286, Nothing, True, fontVnes, fontLstVred)
        With lstKrsVaznost
            .PocniCrtanje()
            .DodajKolona("val", resTek.GetStrRob("m-val"), _
                         txtKojaVal, 60, False, Nothing)
            .DodajKolona("imeval", resTek.GetStrRob("Ime"), _
                         txtImeVal, 130, True, Nothing)
            .DodajKolona("prod", resTek.GetStrRob("m-prodazen"), _
                         txtProdazen, 100, False, Nothing)
            .DodajKolona("kup", resTek.GetStrRob("m-kupoven"), _
                         txtKupoven, 100, False, Nothing)
            .DodajKolona("sred", resTek.GetStrRob("m-sreden"), _
                         txtSreden, 100, False, Nothing)
            .DodajKolona("paz", resTek.GetStrRob("m-pazaren"), _
                         txtPazaren, 100, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' The row-change callback always returns True, so moving to any row is allowed.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()
            .Pocni()
        End With
        ' The column editors are added to the form's controls as well as the grid.
        Me.Controls.AddRange(New System.Windows.Forms.Control() { _
                    Me.lstKrsVaznost, txtKojaVal, txtImeVal, txtProdazen, _
                    txtKupoven, txtSreden, txtPazaren})

        txtdatum.DelOdKluc = True

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtdatum.Enter, AddressOf Pole_Enter
        AddHandler txtKojaVal.Enter, AddressOf Pole_Enter1
        AddHandler txtProdazen.Enter, AddressOf Pole_Enter1
        AddHandler txtKupoven.Enter, AddressOf Pole_Enter1
        AddHandler txtSreden.Enter, AddressOf Pole_Enter1
        AddHandler txtPazaren.Enter, AddressOf Pole_Enter1

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        ' Allows rows to be deleted from the grid.
        lstKrsVaznost.MozeBrisenjeRed = True
        Me.ActiveControl = txtdatum
    End Sub
    Protected Overrides Sub OdPocetok()
        MojKrsVaznost.Odnovo()
        MojKrsVaznost_DodeliOdObj()
        If txtdatum.Visible And txtdatum.Enabled Then
            Me.ActiveControl = txtdatum
        End If
    End Sub

    Private Sub MojKrsVaznost_DodeliOdObj() Handles MojKrsVaznost.DodeliOdObj
        Dim i, iPol As Integer
        With MojKrsVaznost
            txtdatum.Value = .Datum
            ' With no list, iPol is -1 and the loop below is skipped, leaving only the empty row.
            If .StavkiKursnaL Is Nothing Then
                iPol = -1
                Stavki = Nothing
            Else
                ' Otherwise all items are copied. For example, UBound 2 copies 3 items, giving 3
                ' filled rows plus the empty row.
                iPol = UBound(.StavkiKursnaL)
                ReDim Stavki(iPol)
                Array.Copy(.StavkiKursnaL, Stavki, iPol + 1)
            End If

        End With

        lstKrsVaznost.PocniCrtanje()
        lstKrsVaznost.BrisiLista()

        For i = 0 To iPol
            ' Element order must match the column order in NacrtajEkran: code, name, prod, kup,
            ' sred, paz.
            Dim s(5) As String
            s(0) = Stavki(i).KojaVal
            s(1) = Stavki(i).ImeVal
            s(2) = Stavki(i).Prodazen.ToString
            s(3) = Stavki(i).Kupoven.ToString
            s(4) = Stavki(i).Sreden.ToString
            s(5) = Stavki(i).Pazaren.ToString
            lstKrsVaznost.DodajRedica(s)
        Next
        lstKrsVaznost.DodajRedica()
        lstKrsVaznost.ZavrsiCrtanjeBezFokus()
        lstKrsVaznost.PocniBezFokus()
    End Sub
    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' Always accepts, because ProveriStavki only rebuilds the list and returns True.
        DrugoProveriAkc = ProveriStavki()
    End Function
    Private Function ProveriStavki() As Boolean

        Dim i As Integer
        Dim brojOdbrani As Integer

        Dim BroRed As Integer = lstKrsVaznost.BrojNaRedici

        ' Clears any earlier error mark and the status bar text before the grid is reread.
        GreskaProv.SetError(lstKrsVaznost, "")
        oForm.staPrv.Panels(0).Text = ""
        ' If the grid has no rows, this empty array is never passed on, so the object keeps its
        ' previous list.
        ReDim Stavki(-1)

        If BroRed > 0 Then
            'Popolnuvanje niza od redicite
            ReDim Stavki(BroRed)
            brojOdbrani = -1
            For i = 0 To BroRed - 1
                ' Grid rows are addressed from 1. Rows with a blank code, such as the trailing
                ' empty row, are skipped.
                If lstKrsVaznost.Pole("val", i + 1).Trim <> "" Then
                    brojOdbrani += 1
                    Stavki(brojOdbrani).KojaVal = lstKrsVaznost.Pole("val", i + 1).Trim
                    Stavki(brojOdbrani).ImeVal = lstKrsVaznost.Pole("imeval", i + 1)
                    Stavki(brojOdbrani).Prodazen = Konv.TxtVoDec(lstKrsVaznost.Pole("prod", i + 1))
                    Stavki(brojOdbrani).Kupoven = Konv.TxtVoDec(lstKrsVaznost.Pole("kup", i + 1))
                    Stavki(brojOdbrani).Sreden = Konv.TxtVoDec(lstKrsVaznost.Pole("sred", i + 1))
                    Stavki(brojOdbrani).Pazaren = Konv.TxtVoDec(lstKrsVaznost.Pole("paz", i + 1))
                End If
            Next i
            ReDim Preserve Stavki(brojOdbrani)
            MojKrsVaznost.StavkiKursnaL = Stavki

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
        ' Preview navigation is turned off while a grid editor has focus.
        If Me.bGridAktiven Then Return False
        Return True
    End Function

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdatum.Validated
        MojKrsVaznost.Datum = txtdatum.Value
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-kurs_lista"}
    End Function
End Class
