Partial Class ObrSMCenDob
    Inherits ObrOpst

    Private grboxOsn As New GroupBox
    Private grboxTek As New GroupBox

    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)

    Private lblIDCen As New Label
    Private WithEvents txtIDCen As New Label
    Private lblImeCen As New Label
    Private WithEvents txtImeCen As New OpstTextBox
    Private lblVaziOd As New Label
    Private WithEvents txtVaziOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblVaziDo As New Label
    Private WithEvents txtVaziDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents optRedoven As New OpstRadioButton
    Private WithEvents optAkciski As New OpstRadioButton

    Private WithEvents chkAktiven As New OpstCheckBox

    Private lblRokPlak As New Label
    Private txtRokPlak As New NumTextBox("+0")

    Private WithEvents cmdNovCen As New Button
    Private WithEvents cmdEditCen As New Button
    Private WithEvents cmdBrowse As New Button
    Private WithEvents cmdPrevzCen As New Button

    Private lblTekOperac As New Label

    Private WithEvents lstCenGrOrg As NasLstEd
    Private WithEvents lstCenDob As NasLstEd

    Private WithEvents txtPresm As New OpstTextBox
    Private txtOpis As New OpstTextBox
    Private txtRabat11 As New NumTextBox("+0")
    Private txtRabat22 As New NumTextBox("+0")
    Private txtRabat33 As New NumTextBox("+0")
    Private txtRabat44 As New NumTextBox("+0")
    Private txtRabat55 As New NumTextBox("+0")

    Private lblKaskFra As New Label
    Private WithEvents chkKaskFra As New OpstCheckBox
    Private lblNivo4 As New Label
    Private WithEvents txtNivo4 As New NumTextBox("+0")
    Private lblNivo5 As New Label
    Private WithEvents txtNivo5 As New NumTextBox("+0")

    Private WithEvents txtKask11 As New StrTextBox(1, "ND", False, Nothing)
    Private WithEvents txtDodaj11 As New StrTextBox(1, "ND", False, Nothing)
    Private WithEvents txtNaFakt11 As New StrTextBox(1, "ND", False, Nothing)
    Private WithEvents txtAktiven11 As New StrTextBox(1, "ND", False, Nothing)

    Private WithEvents txtId1 As New OpstTextBox
    Private WithEvents txtIme1 As New OpstTextBox
    Private WithEvents txtRedAkc1 As New OpstTextBox
    Private WithEvents txtAktiven1 As New OpstTextBox
    Private WithEvents txtSifraPlak1 As New OpstTextBox
    Private WithEvents txtPrazen1 As New OpstTextBox
    Private WithEvents txtVaziOd1 As New OpstTextBox
    Private WithEvents txtVaziDo1 As New OpstTextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrSMCenDob
        '
        Me.components = New System.ComponentModel.Container
    End Sub

End Class
