Partial Class MaskKartKorRallaza
    Inherits MaskKartKor

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ' ---------------- DEKLARACII NA KONTROLI ---------------
    Private lblPrvoImeKor As New Label
    Private lblDatumRag As New Label
    Private lblPol As New Label
    Private lblProfesija As New Label
    Private lblEmail As New Label
    Private lblBrStat As New Label
    Private lblZabelKart As New Label
    Private lblOpstina As New Label
    Private lblSopstvenik As New Label
    Private lblPrestoj As New Label
    Private lblZiveeteVo As New Label
    Private lblObnova As New Label
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtPrvoImeKor As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSrednoIme As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtPrezime As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtDatumRag As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtEmail As New OpstTextBox
    Private WithEvents lstObnova As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Private WithEvents lstPol As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Private WithEvents lstProfesija As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Private WithEvents lstPrestoj As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Private WithEvents lstSopstvenik As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Private WithEvents lstZiveetevo As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Private WithEvents txtZabelKart As New OpstTextBox
    Private WithEvents txtOpstina As New StrTextBox(40, "", True, GreskaProv)
    Private lblGlavaTel2 As New Label
    Private lblGlavaTelMobil As New Label
    Private WithEvents txtGlavaTel2 As New OpstTextBox
    Private WithEvents txtGlavaTelMobil As New OpstTextBox
    Private WithEvents lstBrStatus As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)

    Private txtImeDete As New OpstTextBox
    Private RegBrDete As New OpstTextBox
    Private txtPolDete As New StrTextBox(1, "ZM", True, GreskaProv)
    Private WithEvents txtDatumRagDete As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtTelMobil As New OpstTextBox
    Private txtZabelDete As New OpstTextBox
    Private txtRegBrDete As New OpstTextBox
    Private txtImeMilenice As New OpstTextBox
    Private txtVidMilenice As New OpstTextBox
    Private txtZabelMilenice As New OpstTextBox
    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox
    Private grboxKraj As New GroupBox
    Private WithEvents MojTabOsnPod As New OpstEdenTabPage("")
    Private WithEvents MojTabDetaliDeca As New OpstEdenTabPage("")
    Private WithEvents MojTabDetaliMilenici As New OpstEdenTabPage("")
    Private WithEvents lstNacin_Kontakt As New OpstChkListBox
    Private lblNacinKon As New Label
    Private WithEvents lstDetaliMilenici As NasLstEd
    Private WithEvents lstDetaliDeca As NasLstEd

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKartKor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKartKorJalvarex"

    End Sub

End Class
