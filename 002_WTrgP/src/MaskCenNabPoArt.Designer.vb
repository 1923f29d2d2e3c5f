Partial Class MaskCenNabPoArt

    ' *********************************************
    '           Deklaracii za kontroli
    ' *********************************************
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim lblGodina As New System.Windows.Forms.Label
    Private WithEvents txtGodina As New NumTextBox(4)
    Dim lblMesec As New System.Windows.Forms.Label
    Private WithEvents txtMesec As New NumTextBox(2)
    Dim lblSifra_Podg As New System.Windows.Forms.Label
    Dim lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Podg As New TugaSifra("Podgrupi", 6, lblImePodg, True, Nothing)
    Dim txtImeArt As New OpstTextBox
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, txtImeArt, False, Nothing)
    Dim txtCena_Surovini, txtCena_Energ, txtCena_Amort As New NumTextBox(HorizontalAlignment.Right)
    Dim txtCena_Plata, txtCena_Dr As New NumTextBox(HorizontalAlignment.Right)
    Dim lblPom As New System.Windows.Forms.Label
    Private WithEvents btnPrevzemi As New System.Windows.Forms.Button
    Private WithEvents lstCeniPoArt As NasLstEd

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
        '
        'MaskCenNabPoArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskCenNabPoArt"

    End Sub

End Class
