Partial Class PodgCenovObbevia
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgCenPoKomint"

    End Sub

    Private lblcmbCen As New Label
    Dim cmbcen As New OpstComboBox(System.Windows.Forms.ComboBoxStyle.DropDownList, False)
    Private WithEvents cmbCenSif As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblOE As New Label
    Private lblImeOE As New Label
    Private WithEvents txtOE As New TugaSifra("OrgEd", 6, lblImeOE, Nothing)
    Private grBoxJazik As New GroupBox
    Private WithEvents txtTekstGore As New OpstTextMultBox("D")
    Private lblPecKorica As New Label
    Private WithEvents chPecKorica As New OpstCheckBox()
    Private WithEvents optStand As New OpstRadioButton
    Private WithEvents optMak As New OpstRadioButton
    Private WithEvents optEng As New OpstRadioButton
    Private WithEvents optSr As New OpstRadioButton

End Class


Partial Class PodgCenovnikOtkup
    Inherits PodgOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

    Private lblSifra_Art As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, True, Nothing)
    Private lblVazi_Od As New System.Windows.Forms.Label
    Private WithEvents txtVazi_Od As New DatumTextBox
    Private WithEvents optNaslov As New OpstRadioButton
    Private WithEvents optKomint As New OpstRadioButton
    Private WithEvents grboxOpt As New System.Windows.Forms.GroupBox

End Class
