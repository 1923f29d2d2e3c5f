Partial Class ObrPopisAmbalaza

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider

    Private lblOrgEd, lblImeOrg, lblSifKup, lblImeKup, lblSifObj, lblImeObj, lblAkcija, lblKupDob, lblDatum As New Label

    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv, False)
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv, False)
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private WithEvents txtKupDob As New StrTextBox(1, "DK", False, GreskaProv)
    Private WithEvents txtAkcija As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtDatum As New DatumTextBox

    Private lblGrOrgEd, lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

End Class
