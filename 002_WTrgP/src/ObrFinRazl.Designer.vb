Partial Class ObrFinRazl
    Inherits ObrOpst

    Private WithEvents txtArtDo As OpstTextBox
    Private WithEvents txtAzNabCIzlez As StrTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtAzProsCena As StrTextBox
    Private WithEvents txtPocDat As DatumTextBox
    Private WithEvents txtKrDat As DatumTextBox
    Private WithEvents txtOd As WTrgP.DatumTextBox
    Private WithEvents txtGrOrgEd As WTrgP.TugaSifra
    Private WithEvents txtArtOd As WTrgP.TugaSifra
    Private WithEvents chPodrVrednost As OpstCheckBox

    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGrOrgEd As System.Windows.Forms.Label
    Private lblImeGrOrgEd As System.Windows.Forms.Label
    Private chSite As OpstCheckBox
    Private lblch As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblPocDat As System.Windows.Forms.Label
    Private lblKrDat As System.Windows.Forms.Label
    Private lblArt As System.Windows.Forms.Label
    Private lblImeArt As System.Windows.Forms.Label
    Private lblAzProsCena As System.Windows.Forms.Label
    Private lblOpis As System.Windows.Forms.Label
    Private lblAzNabCIzlez As System.Windows.Forms.Label
    Private lblAzNabCIzlezOpis As System.Windows.Forms.Label
    Private lblPodrVrednost As System.Windows.Forms.Label

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows Form Designer генерирана процедура
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
