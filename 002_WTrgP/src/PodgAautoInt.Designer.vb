Partial Public Class PodgAutoInter
    Inherits PodgOpst

    Private WithEvents btnNov As New System.Windows.Forms.Button
    Private WithEvents optAltSite As New OpstRadioButton
    Private WithEvents optAltServis As New OpstRadioButton
    Private WithEvents optAltMont As New OpstRadioButton
    Private WithEvents optAltDeMont As New OpstRadioButton
    Private grboxAltOpt As New GroupBox
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblOrgEdPvo As New System.Windows.Forms.Label
    Private lblImeOrgEdPvo As New System.Windows.Forms.Label
    Private WithEvents txtOrgEdPvo As New TugaSifra("OrgEd", 6, lblImeOrgEdPvo, Nothing)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New System.Windows.Forms.Label
    Private lblKomint As New System.Windows.Forms.Label
    Private lblImeKomint As New System.Windows.Forms.Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArt As New TugaSifra("Vozila", lblImeArt, Nothing, True)
    Private lblSerBr As New System.Windows.Forms.Label
    Private WithEvents txtSerBr As New OpstTextBox
    Private lblOtvoreni As New System.Windows.Forms.Label
    Private WithEvents chOtvoreni As New OpstCheckBox
    Private lblZatvoreni As New System.Windows.Forms.Label
    Private WithEvents chZatvoreni As New OpstCheckBox
    Private lblZavrseniNezatv As New System.Windows.Forms.Label
    Private WithEvents chZavrseniNezatv As New OpstCheckBox
    Private lblPodGarancija As New System.Windows.Forms.Label
    Private WithEvents chPodGarancija As New OpstCheckBox
    Private lblDrugi As New System.Windows.Forms.Label
    Private WithEvents chDrugi As New OpstCheckBox
    Private lblSpecif As New System.Windows.Forms.Label
    Private WithEvents chSpecif As New OpstCheckBox
    Private grboxLev As New System.Windows.Forms.GroupBox
    Private grboxOrg As New System.Windows.Forms.GroupBox
    Private lblGr As New System.Windows.Forms.Label
    Private lblImeGr As New System.Windows.Forms.Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg As New System.Windows.Forms.Label
    Private lblImePodg As New System.Windows.Forms.Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblRabotnik As New System.Windows.Forms.Label
    Private lblImeRabotnik As New System.Windows.Forms.Label
    Private WithEvents txtRabotnik As New TugaSifra("Rabotnik", 4, lblImeRabotnik, Nothing)
    Private lblRabotnik2 As New System.Windows.Forms.Label
    Private lblImeRabotnik2 As New System.Windows.Forms.Label
    Private WithEvents txtRabotnik2 As New TugaSifra("Rabotnik", 4, lblImeRabotnik2, Nothing)

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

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

Partial Public Class PodgAsortiman
    Inherits PodgOpst

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgAsortiman"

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
