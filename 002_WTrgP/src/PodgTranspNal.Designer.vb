Imports KonstantniPromenlivi
Imports TipMaticenPodatok
Imports WTrgP.modPrv


Partial Public Class PodgTranspNal
    Inherits PodgOpst

    Dim lblDatNalOd As New System.Windows.Forms.Label
    Dim lblDatNalDo As New System.Windows.Forms.Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblCh As New System.Windows.Forms.Label
    Dim chSite As New OpstCheckBox
    Dim lblBrNalOd As New System.Windows.Forms.Label
    Dim lblBrNalDo As New System.Windows.Forms.Label
    Private WithEvents txtBrNalOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtBrNalDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Dim lblOrgEd As New System.Windows.Forms.Label
    Dim lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblPrev As New System.Windows.Forms.Label
    Dim lblImePrev As New System.Windows.Forms.Label
    Private WithEvents txtPrev As New TugaSifra("Prevoznik", 6, lblImePrev, Nothing)
    Dim lblVidVoz As New System.Windows.Forms.Label
    Dim lblImeVidVoz As New System.Windows.Forms.Label
    Private WithEvents txtVidVoz As New TugaSifra("VidVozila", 20, lblImeVidVoz, True, Nothing)
    Dim lblGradovi As New System.Windows.Forms.Label
    Private WithEvents lstGradovi As New OpstChkListBox
    Dim lblChGrad As New System.Windows.Forms.Label
    Private WithEvents chGrad As New OpstCheckBox
    Private WithEvents optSamoSK As New OpstRadioButton
    Private WithEvents optBezSK As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Dim lblSamoSK As New System.Windows.Forms.Label
    Dim lblBezSK As New System.Windows.Forms.Label
    Dim lblSite As New System.Windows.Forms.Label
    Dim grboxGrad As New System.Windows.Forms.GroupBox
    Private WithEvents chPrikPresm As New OpstCheckBox
    Private WithEvents chSamoPresm As New OpstCheckBox
    Dim grboxPrik As New System.Windows.Forms.GroupBox
    Dim lblKurs As New System.Windows.Forms.Label
    Private WithEvents txtKurs As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents optPrevoznik As New OpstRadioButton
    Private WithEvents optVozacReg As New OpstRadioButton
    Dim grboxOpt As New System.Windows.Forms.GroupBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"
    End Sub
End Class
