Partial Class ObrKnizRazlC
    Inherits ObrOpst

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label

    Private lblImeOrgEd As New Label

    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)

    Private lblGrOrgEd As New Label

    Private lblImeGrOrgEd As New Label

    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)

    Private lblSifDok As New Label

    Private lblImeDok As New Label

    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)

    Private lblOrigSifDok As New Label

    Private lblOrigImeDok As New Label

    Private WithEvents txtOrigSifDok As New TugaSifra("TipDok", 3, lblOrigImeDok, GreskaProv, True)

    Private lblDatOd As New Label

    Private WithEvents txtDatOd As New DatumTextBox

    Private WithEvents txtDatDo As New DatumTextBox

    Private lblPrazen As New Label

    Private lblBrNal As New Label

    Private WithEvents txtBrNal As New NumTextBox(True)

    Private lblZatvNal As New Label

    Private chZatvNal As New OpstCheckBox

    Private grboxOtv As New GroupBox

    Private WithEvents cmdOtv As New Button

End Class
