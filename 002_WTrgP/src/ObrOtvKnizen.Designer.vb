Partial Class ObrOtvKniz
    Inherits WTrgP.ObrOpst

    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As TugaSifra = New WTrgP.TugaSifra("OrgEd", _
                        3, lblImeOrgEd, GreskaProv, True)
    Dim lblSifDok As New Label
    Dim lblImeDok As New Label
    Dim WithEvents txtSifDok As TugaSifra = New WTrgP.TugaSifra("TipDok", _
                        3, lblImeDok, GreskaProv, True)
    Dim lblBrDokOd As New Label
    Dim WithEvents txtBrDokOd As New NumTextBox(True)
    Dim WithEvents txtBrDokDo As New NumTextBox(True)
    Dim lblOrgEdPr As New Label
    Dim lblImeOrgEdPr As New Label
    Dim WithEvents txtOrgEdPr As TugaSifra = New WTrgP.TugaSifra("OrgEd", _
                        3, lblImeOrgEdPr, Nothing, True)
    Dim lblDatOd As New Label
    Dim WithEvents txtDatOd As New DatumTextBox
    Dim WithEvents txtDatDo As New DatumTextBox
    Dim lblDodInf As New Label
    Dim lblDodInfTX As New Label
    Dim lblPrazen As New Label
    Private Components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Components Is Nothing) Then
                Components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Components = New System.ComponentModel.Container
    End Sub
End Class
