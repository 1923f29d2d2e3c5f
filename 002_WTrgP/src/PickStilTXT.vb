' Runs a pick list over a supplied DataTable and keeps the returned line for the caller. The
' constructor does all of the work: it stores the arguments, and DrugoPoc then calls PrikaziPick.
' PrikaziPick hands the table to IzvPick, using PickListArtOdStil or PickListStil depending on the
' bArtOdStil flag, and finally closes the form. The result can therefore be read through
' VratiVrednost as soon as New returns.
Imports System.Data.SqlClient

Public Class PickStilTXT
    Private bVratiVrednost As String = ""
    Private bdtSpremna As DataTable
    Private bStilPoSifra As Boolean
    Private bArtOdStil As Boolean
    Private bOpisPick As String

    'Kreiranje nova forma
    Public Sub New(ByVal dtSpremna As DataTable, ByVal wStilPoSifra As Boolean, _
            ByVal wArtOdStil As Boolean, ByVal wOpisPick As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        bdtSpremna = dtSpremna : bStilPoSifra = wStilPoSifra : bArtOdStil = wArtOdStil
        bOpisPick = wOpisPick
        If bArtOdStil = True Then
        End If

        DrugoPoc()
    End Sub

    Private Sub PrikaziPick()
        Dim dsSpremna As New DataSet
        Dim VratLin As String

        dsSpremna.Tables.Clear()
        ' DataTableCollection.Add throws if the table already belongs to another DataSet, so the
        ' caller's table must not be attached elsewhere.
        dsSpremna.Tables.Add(bdtSpremna)
        If bArtOdStil = True Then
            IzvPick.PickListArtOdStil(dsSpremna, AddressOf IzlezOdPole, AddressOf VidiPress, VratLin, bOpisPick)
        Else
            IzvPick.PickListStil(bStilPoSifra, dsSpremna, AddressOf IzlezOdPole, AddressOf VidiPress, VratLin, bOpisPick)
        End If
        ' Stores whatever VratLin holds after the IzvPick call returns. This happens on both
        ' branches.
        bVratiVrednost = VratLin
        ZatvoriForma()
    End Sub

    Private Sub IzlezOdPole(ByVal EveRedica As DataRow, ByVal ImeNaPoleto As String, _
                ByVal EveVrednost As String)

    End Sub

    Private Sub VidiPress(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, _
                ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        If EveRedica Is Nothing Then Exit Sub
        If (EveVrednost <> "*") AndAlso (EveVrednost <> "+") AndAlso _
                    (EveVrednost >= " ") AndAlso (EveVrednost < Chr(127)) Then

        End If
    End Sub

    Private Sub DrugoPoc()
        KeyPreview = True
        PrikaziPick()
    End Sub

    Private Sub ZatvoriForma()
        Me.Close()
    End Sub

    Private Sub PickTest_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            ZatvoriForma()
        End If
    End Sub

    Public ReadOnly Property VratiVrednost() As String
        Get
            VratiVrednost = bVratiVrednost
        End Get
    End Property
End Class
