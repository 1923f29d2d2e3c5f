Partial Class PodgPDDGIOZP

    Private GreskaProv As System.Windows.Forms.ErrorProvider = New System.Windows.Forms.ErrorProvider

    Dim lblDatumOd As Label = New Label
    Dim lblDatumDo As Label = New Label

    Private WithEvents txtDatumOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private WithEvents btnSite As OpstRadioButton = New OpstRadioButton
    Private WithEvents btnDodadeni As OpstRadioButton = New OpstRadioButton
    Private WithEvents btnDodIzm As OpstRadioButton = New OpstRadioButton

    Private lblDok As Label = New Label
    Private lblImeDok As Label = New Label
    Public WithEvents txtDok As TugaSifra = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)

    Private lblSifra_Oe As Label = New Label
    Private lblIme_Oe As Label = New Label
    Private WithEvents lstSifra_Oe As OpstChkListBox = New OpstChkListBox

    Private lblSifra As Label = New Label
    Public WithEvents txtSifra As StrTextBox = New StrTextBox(6, "", True, Nothing)


#Region " Windows Form Designer generated code "


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskFirmi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFirmi"

    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
