Partial Class ObrZatvNar
    Inherits ObrOpst

#Region " Windows Form Designer generated code "
    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtDatDo As DatumTextBox
#Region " Definicii za prebaruvanje i vnes preku ARS funkcija "
    Private WithEvents txtOrgEd As TugaSifra
#End Region
    Private WithEvents txtBrDokOd As NumTextBox
    Private WithEvents txtGrNar As TugaSifra
    Private WithEvents txtBrDokDo As NumTextBox

    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private lblGrNar As New Label
    Private lblImeGrNar As New Label
    Private lblBrDokOd As New Label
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
        'ObrZatvNar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Name = "ObrRasknKasa"
        Me.Text = "ObrRasknKasa"

    End Sub
#End Region

End Class
