Partial Class ObrPovratOdob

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

#Region " Windows Form Designer generated code "

    Dim grboxOsn As New GroupBox
    Dim grboxPod As New System.Windows.Forms.GroupBox
    Dim lblSifra_Oe As New System.Windows.Forms.Label
    Dim lblImeOrg As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Oe As New WTrgP.TugaSifra("OrgEd", 4, lblImeOrg, Nothing)
    Dim lblSifra_Nar As New System.Windows.Forms.Label
    Dim lblImeNar As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Nar As New WTrgP.TugaSifra("TipNarac", 4, lblImeNar, Nothing)
    Dim lblBroj_Nar As New System.Windows.Forms.Label
    Private WithEvents txtBroj_Nar As New WTrgP.NumTextBox(WTrgP.NumTextBox.FormatirackiOpcii.NulaKakoBlank, "0+")
    Dim lblSifra_Art As New System.Windows.Forms.Label
    Dim lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtSifra_Art As New WTrgP.TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblPrik As New System.Windows.Forms.Label
    Private WithEvents btnPrikazi As New System.Windows.Forms.Button
    Dim lblVk As New System.Windows.Forms.Label
    Dim lblVkupno As New System.Windows.Forms.Label
    Dim lblStornoFra As New System.Windows.Forms.Label
    Private WithEvents txtStornoFra As New WTrgP.NumTextBox(WTrgP.NumTextBox.FormatirackiOpcii.NulaKakoBlank, "0+")
    Dim lblPriem As New System.Windows.Forms.Label
    Private WithEvents txtPriem As New WTrgP.NumTextBox(WTrgP.NumTextBox.FormatirackiOpcii.NulaKakoBlank, "0+")
    Dim lblNeodobreno As New System.Windows.Forms.Label
    Private WithEvents txtNeodobreno As New WTrgP.StrTextBox(1, "ND ", True, Nothing)
#End Region

End Class
