''' <summary>
''' Shows an article pick list over a prepared DataTable and keeps the value the pick returns. The
''' constructor stores the table and calls DrugoPoc, so the pick runs while the form is still being
''' built. PrikaziPick puts the table in a fresh DataSet, passes it to IzvPick.PickListArt with two
''' callbacks, stores the result and closes the form. Escape closes the form, and any other key runs
''' the pick again. VratiVrednost starts as an empty string until a pick sets it.
''' </summary>
Public Class PickArt
    Private bVratiVrednost As String = ""
    Private bdtSpremna As DataTable

    Public Sub New(ByVal dtSpremna As DataTable)
        MyBase.New()

        InitializeComponent()
        bdtSpremna = dtSpremna
        DrugoPoc()
    End Sub

    Private Sub PrikaziPick()
        Dim ds As DataSet
        ds = New DataSet
        ds.Tables.Clear()
        ' Adding throws ArgumentException if the DataTable already belongs to another DataSet, so
        ' it is first detached from the DataSet it is in.
        If bdtSpremna.DataSet IsNot Nothing Then bdtSpremna.DataSet.Tables.Remove(bdtSpremna)
        ds.Tables.Add(bdtSpremna)
        Dim SimnatiVrednosti As String
        ' Whatever SimnatiVrednosti holds after PickListArt returns becomes the form's result.
        IzvPick.PickListArt(ds, New IzvPreglOpstPick.KalBackNaSekoePole(AddressOf IzlezOdPole), New IzvPreglOpstPick.KalBackCistoSprovediNesto(AddressOf VidiPress), SimnatiVrednosti)
        Me.bVratiVrednost = SimnatiVrednosti
        ZatvoriForma()
    End Sub
    Private Sub IzlezOdPole(ByVal EveRedica As DataRow, ByVal ImeNaPoleto As String, ByVal EveVrednost As String)
    End Sub
    Private Sub VidiPress(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        If EveRedica Is Nothing Then
            Exit Sub
        End If

        ' Under binary comparison the test holds for a value other than "*" or "+" that sorts from
        ' a space up to below Chr(&H7F), such as "a"; an empty value fails the >= " " part.
        If EveVrednost <> "*" AndAlso EveVrednost <> "+" AndAlso EveVrednost >= " " AndAlso EveVrednost < "" & Chr(&H7F) Then
        End If
    End Sub
    Private Sub DrugoPoc()
        Me.KeyPreview = True    'za da go prati keypressot
        PrikaziPick()
    End Sub
    Private Sub ZatvoriForma()
        Me.Close()
    End Sub

    Private Sub PickTest_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then
            ZatvoriForma()
            Exit Sub
        End If
        ' Each rerun adds the same table to a new DataSet, which the detach step in PrikaziPick
        ' allows.
        PrikaziPick()
    End Sub

    Public ReadOnly Property VratiVrednost() As String
        Get
            VratiVrednost = bVratiVrednost
        End Get
    End Property

End Class
