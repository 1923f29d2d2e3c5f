Partial Public Class PodgOpst
    Inherits WTrgP.EkranOpst

    Private WithEvents txtMaf As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Protected btnEkran As WTrgP.OpstRadioButton = New WTrgP.OpstRadioButton
    Protected btnPreview As WTrgP.OpstRadioButton = New WTrgP.OpstRadioButton
    Protected btnPrint As WTrgP.OpstRadioButton = New WTrgP.OpstRadioButton
    Protected btnXML As WTrgP.OpstRadioButton = New WTrgP.OpstRadioButton
    Protected WithEvents btnXLS As WTrgP.OpstRadioButton = New WTrgP.OpstRadioButton
    Protected WithEvents cboUDF As WTrgP.OpstComboBox = New WTrgP.OpstComboBox(ComboBoxStyle.DropDown, False)
    Protected WithEvents btnTxt As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdUserPref As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected pnlLev As System.Windows.Forms.Panel = New System.Windows.Forms.Panel
    Protected pnlDesen As System.Windows.Forms.Panel = New System.Windows.Forms.Panel
    Public splitVert As System.Windows.Forms.Splitter = New System.Windows.Forms.Splitter
    Private lblPor As System.Windows.Forms.Label = New System.Windows.Forms.Label
    Protected WithEvents cmdPrikazi As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdKraj As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdDodatni As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected WithEvents cmdDirPecati As System.Windows.Forms.Button = New System.Windows.Forms.Button
    Protected grpKadePrikazi As System.Windows.Forms.GroupBox = New System.Windows.Forms.GroupBox
    Protected WithEvents MojTabCel As System.Windows.Forms.TabControl = New System.Windows.Forms.TabControl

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

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgOpst
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(776, 413)
        Me.Name = ""
        Me.Text = ""

    End Sub

End Class
