Partial Class ObrStatFra
#Region " Windows Form Designer generated code "

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblSifra_Oe As New System.Windows.Forms.Label
    Private lblImeOe As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Oe As New WTrgP.TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Private lblSifra_Dok As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Dok As New WTrgP.TugaSifra("TipDok", lblImeDok, GreskaProv, True)
    Private lblDatOd As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New WTrgP.DatumTextBox
    Private WithEvents txtDatDo As New WTrgP.DatumTextBox
    Private lblPredlozi As New System.Windows.Forms.Label
    Private WithEvents cmdPredlozi As New System.Windows.Forms.Button
    Private WithEvents lblPrikDok As New System.Windows.Forms.LinkLabel
    Private lblRegion As New System.Windows.Forms.Label
    Private lblImeRegion As New System.Windows.Forms.Label
    Private WithEvents txtRegion As New WTrgP.TugaSifra("Gregion", 5, lblImeRegion, Nothing, True)
    Private lblPrevoznik As New System.Windows.Forms.Label
    Private lblImePrevoznik As New System.Windows.Forms.Label
    Private WithEvents txtPrevoznik As New WTrgP.TugaSifra("Prevoznik", 6, lblImePrevoznik, Nothing, True)
    Private lblStaviPrevoznik As New System.Windows.Forms.Label
    Private lblStaviImePrevoznik As New System.Windows.Forms.Label
    Private WithEvents txtStaviPrevoznik As New WTrgP.TugaSifra("Prevoznik", 6, lblStaviImePrevoznik, Nothing, True)
    Private lblRaspredeleni As New System.Windows.Forms.Label
    Private chRaspredeleni As New WTrgP.OpstCheckBox
    Private lblNeraspredeleni As New System.Windows.Forms.Label
    Private chNeraspredeleni As New WTrgP.OpstCheckBox
    Private WithEvents txtOk As New WTrgP.OpstTextBox
    Private WithEvents txtCelBr As New WTrgP.OpstTextBox
    Private WithEvents txtDatDok As New WTrgP.OpstTextBox
    Private WithEvents txtKomint As New WTrgP.OpstTextBox
    Private WithEvents txtImeKup As New WTrgP.OpstTextBox
    Private WithEvents txtMesto As New WTrgP.OpstTextBox
    Private WithEvents txtIznos As New WTrgP.NumTextBox(System.Windows.Forms.HorizontalAlignment.Right)
    Private WithEvents txtImePrev As New WTrgP.OpstTextBox
    Private WithEvents txtSifOe As New WTrgP.OpstTextBox
    Private WithEvents txtSifDok As New WTrgP.OpstTextBox
    Private WithEvents txtBrDok As New WTrgP.OpstTextBox
    Private grBoxOsn As New System.Windows.Forms.GroupBox

    Private WithEvents txtSifPrev As WTrgP.TugaSifra
    Private WithEvents lstFra As WTrgP.NasLstEd

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region
End Class
