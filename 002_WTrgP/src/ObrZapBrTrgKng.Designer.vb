Partial Class ObrZapBrTrgKng
    Dim GreskaProv As New ErrorProvider()
    Dim grboxOsn As New GroupBox
    Dim grboxEkst As New GroupBox
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Dim lblSifDok As New Label
    Dim lblImeDok As New Label
    Dim WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
    Dim lblBrDok As New Label
    Dim WithEvents txtBrDok As New NumTextBox(True)
    Dim lblOrgEdPr As New Label
    Dim lblImeOrgEdPr As New Label
    Dim WithEvents txtOrgEdPr As New TugaSifra("OrgEd", 3, lblImeOrgEdPr, Nothing, True)
    Dim lblSifra_kup As New Label
    Dim lblSifra_Obj As New Label
    Dim lblIspratnica As New Label
    Dim lblImeKup As New Label
    Dim WithEvents txtSifra_kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Dim WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim WithEvents txtIspratnica As New OpstTextBox
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrZapBrTrgKng
        '
        components = New System.ComponentModel.Container
    End Sub
End Class
