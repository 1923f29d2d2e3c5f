Partial Class PodgIzvParcSrab

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Носечкото инстанцирање дефинирано со методот за инстанцинирање на Windows Form Designer.
    'Не го менувајте со уредникот "code".
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'UserControl1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

    Dim lblDatum_Od As New Label
    Dim lblDatum_Do As New Label
    Dim lblSifra_Oe As New Label
    Dim lblSifra_Div As New Label
    Dim lblSifra_TrosM As New Label
    Dim lblSifra_Rab As New Label
    Dim lblSifra_Mas As New Label
    Dim lblSif_Oper As New Label
    Dim lblImeOe As New Label
    Dim lblImeDiv As New Label
    Dim lblImeTrosM As New Label
    Dim lblImeRab As New Label
    Dim lblImeMas As New Label
    Dim lblImeOper As New Label

    ' Izgradba na tugi kontroli.
    Private txtOrged As New TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Private txtSifraDiv As New TugaSifra("Divizii", lblImeDiv, GreskaProv, True)
    Private txtSifraTrosM As New TugaSifra("TrosokMesto", lblImeTrosM, GreskaProv, True)
    Private txtSifraMas As New TugaSifra("Masini", lblImeMas, GreskaProv, True)
    Private txtSifraOper As New TugaSifra("Operac", lblImeOper, GreskaProv, True)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Dim lblch As New Label
    Private chSite As New OpstCheckBox
    Private grboxSrab As New GroupBox
    Private WithEvents optParcOper As New OpstRadioButton
    Private WithEvents optOperKult As New OpstRadioButton
    Private WithEvents optOperParc As New OpstRadioButton
End Class
