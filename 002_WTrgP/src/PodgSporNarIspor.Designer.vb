Partial Class PodgSporNarIspor
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblOd As New System.Windows.Forms.Label
    Dim lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New System.Windows.Forms.Label
    Dim lblGrPat As New System.Windows.Forms.Label
    Dim lblImeGrPat As New System.Windows.Forms.Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, Nothing)
    Dim lblPatnik As New System.Windows.Forms.Label
    Dim lblImePat As New System.Windows.Forms.Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing, True)
    Dim lblLstTipNar As New System.Windows.Forms.Label
    Private WithEvents lstTipNar As New OpstChkListBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Do not modify the following code with the code editor. It
    'is maintained by the Windows Form Designer.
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
