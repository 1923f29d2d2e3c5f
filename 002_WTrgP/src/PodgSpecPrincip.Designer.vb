Partial Class PodgSpecPrincip
    Inherits WTrgP.PodgOpst


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskTarifi
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#Region "Deklaracii"
    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtOd As DatumTextBox
    Private WithEvents txtKom As TugaSifra
    Private WithEvents lstKojaSpec As OpstListBox
    Private WithEvents optBrand As OpstRadioButton
    Private WithEvents optPod1 As OpstRadioButton
    Private WithEvents optPod2 As OpstRadioButton
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtDatPoc As DatumTextBox
    Private WithEvents optPod3 As OpstRadioButton
    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents optArt As OpstRadioButton
    Private WithEvents optPod4 As OpstRadioButton
    Private WithEvents optPod5 As OpstRadioButton
    Private WithEvents optDob As OpstRadioButton
    Private WithEvents optGr As OpstRadioButton
    Private WithEvents optPodg As OpstRadioButton


    Private GreskaProv As ErrorProvider
    Private lblOrgEd As Label
    Private lblImeOrgEd As Label
    Private lblGOrgEd As Label
    Private lblGImeOrgEd As Label
    Private lblOd As Label
    Private lblDo As Label
    Private chSite As OpstCheckBox
    Private lblch As Label
    Private lblDatPoc As Label
    Private lblKojaSpec As Label


    Private lblKom As Label
    Private lblImeKom As Label

    Private grboxOpt As System.Windows.Forms.GroupBox
#End Region

End Class
