Partial Class PodgProdNaplPoDistr

#Region " Windows Form Designer generated code "


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents txtGOrgEd As WTrgP.TugaSifra
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    Private WithEvents txtOd As WTrgP.DatumTextBox
    Private WithEvents txtDo As WTrgP.DatumTextBox

    Private lblOrgEd As System.Windows.Forms.Label
    Private lblImeOrgEd As System.Windows.Forms.Label
    Private lblGOrgEd As System.Windows.Forms.Label
    Private lblGImeOrgEd As System.Windows.Forms.Label
    Private lblOd As System.Windows.Forms.Label
    Private lblDo As System.Windows.Forms.Label
    Private chSite As WTrgP.OpstCheckBox
    Private lblch As System.Windows.Forms.Label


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

End Class
