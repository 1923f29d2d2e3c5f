Partial Class PodgZalihaPoCenaiAmb
    Inherits PodgOpst

#Region "Kontroli"
#Region "Tekstualni"
    Private WithEvents txtSifra_Art_Do As TugaSifra
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private WithEvents txtOe As TugaSifra
    Private WithEvents txtSifra_Dok As TugaSifra
    Private WithEvents txtSifra_Kup As TugaSifra
    Private WithEvents txtSifra_Art_Od As TugaSifra
#End Region

#Region "OptGroup"
    Private WithEvents rbKomint As New OpstRadioButton
    Private WithEvents rbZbirno As New OpstRadioButton
#End Region
#End Region

#Region "Deklaracii"
    Private lblDatDo As New Label
    Private lblDatOd As New Label
    Private lblSifra_Oe As New Label
    Private lblIme_Oe As New Label
    Private lblSifra_Dok As New Label
    Private lblImeDok As New Label
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private lblZbirno As New Label
    Private lblKOmint As New Label
    Private grboxOpc As New GroupBox
    Private lblSifra_Art_Od As New Label
    Private lblIme_Art_Od As New Label
    Private lblSifra_Art_Do As New Label
    Private lblIme_Art_Do As New Label
#End Region

    'Form overrides dispose to clean up the component list.
    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskFirmi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFirmi"

    End Sub

End Class
