Partial Class ObrZatvNalog
    Inherits ObrOpst

    Private WithEvents txtSifNal As TugaSifra
    Private WithEvents txtBrNal As NumTextBox
    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtBrNalDo As NumTextBox
    Private WithEvents txtDatDo As DatumTextBox
    Private WithEvents btnZatv As OpstRadioButton
    Private WithEvents btnOtv As OpstRadioButton
    Private WithEvents btnZatvOtv As OpstRadioButton
    Private GreskaProv As New ErrorProvider
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblBrNal As New Label
    Private lblDatum As New Label
    Private grboxSts As New GroupBox
    Private lblDatOd As New Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrZatvNalog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Name = "ObrZatvNalog"
        Me.Text = "ObrZatvNalog"

    End Sub

End Class
