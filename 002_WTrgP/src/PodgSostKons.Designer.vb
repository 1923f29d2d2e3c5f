Partial Class PodgSostKons
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider()

    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label()

    Private lblArt As New Label()
    Private lblImeArt As New Label()
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing, True)

    Private lblOd As New Label()
    Private lblDo As New Label()
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New WTrgP.OpstCheckBox
    Private lblch As New Label()


    Private lblSifra As New Label()
    Private lblImeSifra As New Label()
    Private WithEvents txtSifraOd As New WTrgP.TugaSifra("Komint", 6, lblImeSifra)

    Private lblOrgEd As New Label()
    Private lblImeOrgEd As New Label()
    Public WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 6, lblImeOrgEd)
    Private lblDanok As New Label()
    Private chDanok As New WTrgP.OpstCheckBox

    Private lblCenaNaDat As New Label()
    Private WithEvents chCenaNaDat As New WTrgP.OpstCheckBox

    Private lblCenaDat As New Label()
    Private WithEvents txtCenaDat As New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblKontPreg As New Label()
    Private WithEvents chKontPreg As New WTrgP.OpstCheckBox

    Private lblDivizija As New Label()
    Private lblImeDivizija As New Label()
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgSostKons
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

#End Region

End Class
