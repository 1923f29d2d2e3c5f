Partial Class PodgSporedbaArtPOsn
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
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

        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgSporedbaArtPOsn"

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider

    Private grboxKade As New GroupBox
    Private grboxFiltri As New GroupBox

    Private rbProdavnica As New OpstRadioButton
    Private rbKafana As New OpstRadioButton

    Private lblOrgEd As New Label
    Private lblImeOrg As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrg, Nothing, True)

    Private lblGrOrg As New Label
    Private lblImeGrOrg As New Label
    Private WithEvents txtGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing, True)

    Private lblDatumOd As New Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDatumDo As New Label
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

End Class
