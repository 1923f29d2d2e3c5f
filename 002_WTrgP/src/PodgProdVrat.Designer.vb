Partial Class PodgProdVrat
    Inherits PodgOpst

    Dim WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSifra_Obj As New Label
    Dim lblOd As New Label
    Dim lblDo As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Dim lblSifra As New Label
    Dim lblImeSifra As New Label
    Dim lblImeSifraOd As New Label
    Dim WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Dim WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Dim lblBrOd As New Label
    Dim WithEvents txtBrOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim WithEvents txtBrDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub
#End Region

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Windows Form Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
