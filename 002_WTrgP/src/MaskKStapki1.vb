' Edits a BazaKStapki1 record made of one integer header field and a grid of dated decimal rows.
' When the object raises DodeliOdObj, the form copies the object's Stavki array and rebuilds the
' grid from it. When the form's accept check runs, ProveriStavki reads the grid back, drops
' incomplete rows, refuses repeated dates and hands the new array to the object. A repeated date
' is also flagged as soon as the user leaves a value cell. bGridAktiven, set by the Enter
' handlers, tells the base form whether focus is inside the grid.
Imports System.Data.SqlClient
Imports WTrgP.Konv
Imports System.Threading.Thread
Imports System.Security.Cryptography

Public Class MaskKStapki1
    Inherits MaskOpst
    Private WithEvents MojKStapki1 As BazaKStapki1
    ''' <summary>
    ''' True while a grid editor has focus; MozePreviewNavig reads it to turn preview navigation off
    ''' in that case.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Dim Stavki() As BazaKStapki1.StKStapki1
    Dim sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaKStapki1, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojKStapki1 = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim iTemp As Integer = 10
        Dim fontLST As New Font(TekProm.fontTekNum, iTemp)
        Dim FontLSK As New Font(TekProm.fontTek, iTemp)

        GreskaProv.ContainerControl = Me
        Me.OpstiPodatociForma("meni-sostav", 500, TekProm.fontTekNum, 9, 590)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("p-qualerex_lista", 6, lblBrQualerexLista, txtBrQualerexLista)

        lstSostav = New NasLstEd("sostav", 30, 120, 360, 200, Nothing, True, fontLST, FontLSK)
        With lstSostav
            .PocniCrtanje()
            .DodajKolona("datum-od", resTek.GetStrRob("m-datumod"), txtDatum_Od, 100)
            ' Izlez_Stapka is passed as this column's exit routine, so leaving a value cell runs
            ' the repeated-date check.
            .DodajKolona("stapka", resTek.GetStrRob("m-stapka"), txtStapka, 100, , AddressOf Me.Izlez_Stapka)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf Me.OdiVoNovRed)
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With
        ZavrsiGroup(550)
        Controls.AddRange(New Control() {lstSostav, txtDatum_Od, txtDatum_Od.DatumBox, txtStapka})
        txtBrQualerexLista.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Compares by exact cell text and skips the row being edited; if the loop finishes without a
    ''' match, the function returns the Boolean default, False.
    ''' </summary>
    Private Function DaliPostoiSifra(ByVal Datum As String) As Boolean
        Dim i As Integer
        Dim sSifra As String

        For i = 1 To lstSostav.BrojNaRedici
            sSifra = lstSostav.Pole("datum-od", i)
            If lstSostav.Pole("datum-od", i) = Datum AndAlso i <> lstSostav.TekovnaRedica Then
                Return True
            End If
        Next
    End Function


    Private Sub DodajHandleri()
        AddHandler txtBrQualerexLista.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_Od.Enter, AddressOf Pole_Enter1
        AddHandler txtStapka.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtBrQualerexLista
    End Sub

    Protected Overrides Sub OdPocetok()
        MojKStapki1.Odnovo()
        MojKStapki1_DodeliOdObj()
        If txtBrQualerexLista.Visible = True And txtBrQualerexLista.Enabled = True Then Me.ActiveControl = txtBrQualerexLista
    End Sub

    Private Sub MojKStapki1_DodeliOdObj() Handles MojKStapki1.DodeliOdObj
        Dim iMaxEl As Integer
        With MojKStapki1
            ' A zero count is shown as an empty box rather than 0; ObjVoInt converts the text back
            ' on validation.
            txtBrQualerexLista.Text = ObjVoStr(IIf(.BrQualerexLista = 0, "", .BrQualerexLista))
            ' UBound of an empty array is -1, so the local copy is also empty and the loop adds no
            ' rows; otherwise Array.Copy takes all iMaxEl + 1 elements.
            iMaxEl = UBound(.Stavki)
            ReDim Stavki(iMaxEl)
            Array.Copy(.Stavki, Stavki, iMaxEl + 1)
        End With
        lstSostav.PocniCrtanje()
        lstSostav.BrisiLista()
        Dim i As Integer
        Dim sPom() As String
        For i = 0 To iMaxEl
            ReDim sPom(1)
            sPom(0) = ObjVoStr(Stavki(i).Datum_Od)
            sPom(1) = ObjVoStr(Stavki(i).Stapka)
            lstSostav.DodajRedica(sPom)
        Next
        ' After the loaded items the grid gets one more, empty row.
        lstSostav.DodajRedica()
        lstSostav.ZavrsiCrtanjeBezFokus()
        lstSostav.PocniBezFokus()
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bRet As Boolean
        bRet = ProveriStavki()
        Return bRet
    End Function

    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim iBroj As Integer = lstSostav.BrojNaRedici
        ' Starts empty; if the grid has no rows at all, the object's Stavki is left unchanged,
        ' because the assignment below sits inside the If.
        ReDim Stavki(-1)
        If iBroj > 0 Then
            ' Sized for the case where every row is kept (one slot more than needed, since VB
            ' array bounds are inclusive) and trimmed to iBrojac after the loop.
            ReDim Stavki(iBroj)
            Dim iBrojac As Integer = -1
            Dim j As Integer
            Dim k As Integer
            For i = 1 To iBroj
                If lstSostav.Pole("datum-od", i).Trim <> "" _
                   AndAlso lstSostav.Pole("stapka", i).Trim <> "" Then
                    ' Only earlier rows that hold a value are compared. For example, if rows 1 and
                    ' 3 share the same date text and both have a value, row 3 trips this check and
                    ' the whole accept fails, with the error shown on the date editor.
                    For k = 1 To i - 1
                        If lstSostav.Pole("stapka", k).Trim <> "" _
                           AndAlso lstSostav.Pole("datum-od", k) = lstSostav.Pole("datum-od", i) Then
                            GreskaProv.SetError(txtDatum_Od.DatumBox, resTek.GetStrRob("postoi"))
                            Return False
                        End If
                    Next
                    iBrojac += 1
                    j = iBrojac
                    Stavki(j).Datum_Od = ObjVoDate(lstSostav.Pole("datum-od", i))
                    Stavki(j).Stapka = ObjVoDec(lstSostav.Pole("stapka", i))
                End If
            Next
            ' If no row was complete, iBrojac is still -1 and this leaves an empty array.
            ReDim Preserve Stavki(iBrojac)
            MojKStapki1.Stavki = Stavki
        End If
        ' Duplicate dates among the kept rows were refused in the loop above.
        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeni() As String = {"a-avtkont", "a-ktoan"}
        Return sMeni
    End Function

    Private Sub txtBrQualerexLista_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrQualerexLista.Validated
        MojKStapki1.BrQualerexLista = ObjVoInt(txtBrQualerexLista.Text)
    End Sub

    Private Function Izlez_Stapka() As Boolean
        With Me
            ' The date editor's value is formatted as dd.MM.yyyy, so the check only matches grid
            ' cells whose text has that same form.
            If .DaliPostoiSifra(txtDatum_Od.DatumBox.Value.ToString("dd.MM.yyyy")) = True Then
                GreskaProv.SetError(txtDatum_Od.DatumBox, resTek.GetStrRob("postoi"))
                Return False
            Else
                GreskaProv.SetError(txtDatum_Od.DatumBox, "")
                Return True
            End If
        End With
    End Function

    Private Sub txtBrQualerexLista_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrQualerexLista.Leave
        ' Leaving the header field moves focus straight to the grid's date editor.
        Me.ActiveControl = txtDatum_Od.DatumBox

    End Sub
End Class
