Partial Class PodgZalihaPoPerC
    Inherits PodgOpst

#Region "Kontroli"
#Region "Tekstualni"
    Private WithEvents txtTipPerCen As TugaSifra
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
#End Region

#Region "CheckBox"
    Private WithEvents chNaDatum As New OpstCheckBox
#End Region

#Region "ListBox"
    Private WithEvents lstOrgEd As New OpstChkListBox
#End Region
#End Region

#Region "Deklaracii"
    Private lblLstOE, lblNaDatum, lblDatum, lblTipPerCen, lblImeTipPerCen As New Label
#End Region

#Region "Dispose"
    'Overrides sub Dispose
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Windows Form Designer generated code"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgZalPoOe
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgZalPoOe"

    End Sub
#End Region

End Class
