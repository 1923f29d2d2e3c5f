Partial Class MaskEvDekl
    Inherits MaskOpst

    Private lblGodina As New Label
    Private WithEvents txtGodina As New NumTextBox
    Private lblRbr As New Label
    Private WithEvents txtRbr As New NumTextBox
    Private lblDatum_dok As New Label
    Private WithEvents txtDatum_dok As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblBr_Paketi As New Label
    Private WithEvents txtBr_Paketi As New NumTextBox
    Private lblCas As New Label
    Private lblBrojDok As New Label
    Private lblReg_Vozilo As New Label
    Private lblR_Broj As New Label
    Private lblA_Broj As New Label
    Private lblGran_Premin As New Label
    Private lblW_Broj As New Label
    Private lblR_Broj_Dop As New Label
    Private WithEvents txtCas As New OpstTextBox
    Private WithEvents txtBrojDok As New OpstTextBox
    Private WithEvents txtReg_Vozilo As New OpstTextBox
    Private WithEvents txtR_Broj As New OpstTextBox
    Private WithEvents txtA_Broj As New OpstTextBox
    Private WithEvents txtGran_Premin As New OpstTextBox
    Private WithEvents txtW_Broj As New OpstTextBox
    Private WithEvents txtR_Broj_Dop As New OpstTextBox
    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private txtIme As New OpstTextBox
    Private WithEvents txtCarBroj As New TugaSifra("CBroevi", 10, txtIme, Nothing)
    Private WithEvents txtNetoTez As New NumTextBox
    Private WithEvents txtBrutoTez As New NumTextBox
    Private WithEvents txtFaktVred As New NumTextBox
    Private WithEvents txtStatVred As New NumTextBox
    Private grboxOsn As New GroupBox
    Private WithEvents cmdPrezemi As New System.Windows.Forms.Button

    Private WithEvents lstStavki As NasLstEd

    ' Required by the Windows Form Designer 
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.   
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        With Me
            .AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            .ClientSize = New System.Drawing.Size(656, 365)
            .Name = "MaskCenovnikDog"
        End With
    End Sub

End Class
