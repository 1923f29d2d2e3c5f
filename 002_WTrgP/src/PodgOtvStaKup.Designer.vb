Partial Class PodgOtvStaKup
    Inherits WTrgP.PodgOpst
#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Dim GreskaProv As New ErrorProvider

    Private lblDob As New Label

    Private lblImeDob As New Label

    Private WithEvents txtDob As New WTrgP.TugaSifra("Komint", 6, lblImeDob, Nothing)

    Private lblDospOd As New Label

    Private lblDospDo As New Label

    Private WithEvents txtDospOd As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDospDo As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblch As New Label

    Private chSite As New OpstCheckBox

    Private lblDatIOS As New Label

    Private WithEvents txtDatIOS As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblch1 As New Label

    Private chSite1 As New OpstCheckBox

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
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region
End Class
