Partial Class ObrIzrNal
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblAnal As New Label
    Private lblImeAnal As New Label
    Private WithEvents txtAnal As New TugaSifra("Anal", 10, lblImeAnal, GreskaProv, True)
    Private lblIznDo As New Label
    Private WithEvents txtIznDo As New NumTextBox(True)
    Private WithEvents txtSifNal As New OpstTextBox
    Private WithEvents txtBrNal As New OpstTextBox
    Private WithEvents txtDatNal As New OpstTextBox
    Private WithEvents txtVkStavki As New OpstTextBox
    Private WithEvents txtDolzi As New NumTextBox(HorizontalAlignment.Right)
    Private WithEvents txtPobar As New NumTextBox(HorizontalAlignment.Right)
    Private WithEvents txtSaldo As New NumTextBox(HorizontalAlignment.Right)
    Private WithEvents txtOk As New OpstTextBox
    Private WithEvents lstNalozi As NasLstEd

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        components = New System.ComponentModel.Container()
    End Sub

End Class
