Partial Public Class PodgEtikArt

    Private WithEvents opt As OpstRadioButton
    Private WithEvents txtBrEtik As NumTextBox
    WithEvents cmdTest As Button
    Private WithEvents txtDatIzmDo As DatumTextBox
    Private WithEvents txtDatIzmOd As DatumTextBox
    Private WithEvents rbNPSCena As OpstRadioButton
    Private WithEvents rbCenaKasa As OpstRadioButton
    Private WithEvents txtDatDodDo As DatumTextBox
    Private WithEvents txtKomint As TugaSifra
    Private WithEvents txtBrandOd As TugaSifra
    Private WithEvents txtDatDodOd As DatumTextBox

    Private WithEvents txtKom As TugaSifra
    Private WithEvents cmdXML As Button

    Private WithEvents MojTabOsnoven As OpstEdenTabPage
    Private WithEvents grd_Data As DataGrid
    Private WithEvents txtLok As OpstTextBox

    Private WithEvents rbCenaSpe As OpstRadioButton
    Private WithEvents rbCenaNsl3 As OpstRadioButton
    Private WithEvents rbCenaNsl2 As OpstRadioButton
    Private WithEvents rbCenaNsl1 As OpstRadioButton
    Private WithEvents rbKatal As OpstRadioButton

    Private WithEvents txtTar As TugaSifra
    Private WithEvents MojTabProba As OpstEdenTabPage
    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents txtGr As TugaSifra
    Private lblKomint As Label
    Private lblImeKomint As Label
    Private lblArt As Label
    Private lblImeArt As Label
    Private lblArtDo As Label
    Private lblImeArtDo As Label
    Private lblKom As Label
    Private lblImeKom As Label
    Private lblGr As Label
    Private lblImeGr As Label
    Private lblPodg As Label
    Private lblImePodg As Label
    Private lblBrands As Label
    Private lblImeBrand As Label
    Private lblImeTar As Label
    Private lblTar As Label

    Private lblLok As Label

    Private lblDatDodOd As Label
    Private lblDatDodDo As Label
    Private chSite As OpstCheckBox
    Private lblch As Label
    Private lblDatIzmOd As Label
    Private lblDatIzmDo As Label
    Private chSite1 As OpstCheckBox
    Private lblch1 As Label
    Private grboxDatumi As GroupBox
    Private lblBrEtik As Label
    Private grboxKojaCena As GroupBox
    Private grboxKojaEtiketa As GroupBox
    Private cboPrinteri As ComboBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgArt"

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

End Class
