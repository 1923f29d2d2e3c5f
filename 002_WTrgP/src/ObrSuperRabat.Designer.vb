Partial Class ObrSuperRabat
    Inherits WTrgP.ObrOpst

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Private GreskaProv As ErrorProvider
    Private lblSifra_Kup As Label
    Private lblImeKup As Label
    Private lblOd As Label
    Private lblDo As Label
    Private lblNaprProm As Label
    Private lblProcNaprProm As Label
    Private lblNaplPoFakt As Label
    Private lblProcNaplPoFakt As Label
    Private lblZemiPod As Label
    Private lblSifNal As Label
    Private lblImeNal As Label
    Private lblBrNal As Label
    Private lblBrKopii As Label
    Private lblPromTekst As Label
    Private lblFaktTekst As Label
    Private lblVkupnoTekst As Label
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtSifNal As TugaSifra
    Private WithEvents txtBrKopii As NumTextBox
    Private WithEvents txtNaprProm As NumTextBox
    Private WithEvents txtProcNaprProm As NumTextBox
    Private WithEvents txtSifra_Kup As TugaSifra
    Private WithEvents txtNaplPoFakt As NumTextBox
    Private WithEvents txtProcNaplPoFakt As NumTextBox
    Private WithEvents cmdZemiPod As Button
    Private WithEvents lblProm As NumTextBox
    Private WithEvents lblFakt As NumTextBox
    Private WithEvents lblVkupno As NumTextBox
    Private WithEvents txtBrNal As NumTextBox
    Private WithEvents txtOd As DatumTextBox

End Class
