Partial Class ObrExportMStrRALLAZA

#Region " Windows Form Designer generated code "

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblDatumOd As New System.Windows.Forms.Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatumDo As New System.Windows.Forms.Label
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private grboxOpcii As New System.Windows.Forms.GroupBox
    Private chPromocii As New WTrgP.OpstCheckBox
    Private chArtikli As New WTrgP.OpstCheckBox
    Private chDobav As New WTrgP.OpstCheckBox
    Private chBrojVlez As New WTrgP.OpstCheckBox
    Private chRegul As New WTrgP.OpstCheckBox
    Private chDevNar As New WTrgP.OpstCheckBox
    Private chZaliha As New WTrgP.OpstCheckBox
    Private chNaracki As New WTrgP.OpstCheckBox
    Private chProdazba As New WTrgP.OpstCheckBox
    Private chValKurs As New WTrgP.OpstCheckBox
    Private chNabCeni As New WTrgP.OpstCheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrExportMStrRALLAZA
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
