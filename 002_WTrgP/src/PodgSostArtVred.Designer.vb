Partial Public Class PodgSostArtVred

    Private WithEvents lstStavki As NasLstEd

    Dim GreskaProv As New ErrorProvider()


    ' Labeli
    Dim lblOrgEd As New System.Windows.Forms.Label
    Dim lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)
    Dim lblGrOrgEd As New System.Windows.Forms.Label
    Dim lblImeGrOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing)
    Dim lblSifArt As New System.Windows.Forms.Label
    Dim lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)

    Dim txtStOe As New OpstTextBox
    Dim txtStImeOE As New OpstTextBox
    Dim txtStKolic As New NumTextBox
    Dim txtStCena As New NumTextBox
    Dim txtStVred As New NumTextBox
    Dim txtStOpisCena As New OpstTextBox

    Dim txtProdKolic As New OpstTextBox
    Dim txtProdVred As New OpstTextBox

    Dim lblDatumOd As New System.Windows.Forms.Label
    Dim lblDatumDo As New System.Windows.Forms.Label
    Private WithEvents txtDatum_Od As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatum_Do As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim grpDatumi As New System.Windows.Forms.GroupBox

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
        components = New System.ComponentModel.Container()
    End Sub

End Class
