Partial Class NorrelorKatSerBrKlas
    Inherits System.Windows.Forms.Form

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
        'NorrelorKatSerBrKlas
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(SirinaForma, VisinaForma)
        Me.Name = "NorrelorKatSerBrKlas"

    End Sub

    Private GreskaProv As New ErrorProvider
    Private txtSifra_Art As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtKontrSer As New OpstTextBox
    Private WithEvents txtKontrSerExt As New OpstTextBox
    Private WithEvents txtAltKontrSer As New OpstTextBox
    Private WithEvents txtOpis As New OpstTextBox
    Private WithEvents txtGodProiz As New NumTextBox(True)
    Private WithEvents txtDaliNov As New OpstTextBox
    Private WithEvents txtMasa_Kgr As New NumTextBox(True)
    Private WithEvents txtSila_KW As New NumTextBox(True)
    Private WithEvents btnPotvrdi As New System.Windows.Forms.Button
    Private WithEvents btnPotvrdiPec As New System.Windows.Forms.Button
    Private WithEvents btnPotv_OdiNazad As New System.Windows.Forms.Button
    Private WithEvents cmdSlobVnes As New System.Windows.Forms.Button
    Private txtImeDr3 As New OpstTextBox
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, txtImeDr3, Nothing, True)
    Private lblPopolniSerBr As New System.Windows.Forms.Label
    Private lblOpisPopolniSerBr As New System.Windows.Forms.Label
    Private WithEvents txtPopolniSerBr As New StrTextBox(1, "ND", False, GreskaProv)
    Private pnlStavki As New System.Windows.Forms.Panel
    Private WithEvents lstStavki As NasLstEd

End Class 'NorrelorKatSerBrKlas
