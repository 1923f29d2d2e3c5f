Partial Class PodgIzvMargentTrans
    Inherits WTrgP.PodgOpst

    'Windows Form Designer generated code

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private GreskaProv As New ErrorProvider
    Private lblDatumOd As Label = New Label
    Private lblDatumDo As Label = New Label
    Private lblOrgEd As Label = New Label
    Private txtDatumOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents optKajNas As WTrgP.OpstRadioButton = New OpstRadioButton
    Private WithEvents optBanka As WTrgP.OpstRadioButton = New OpstRadioButton
    Private WithEvents optSlozeni As WTrgP.OpstRadioButton = New OpstRadioButton
    Private WithEvents optZbirno As WTrgP.OpstRadioButton = New OpstRadioButton
    Private WithEvents optRazlPoeni As WTrgP.OpstRadioButton = New OpstRadioButton
    Private WithEvents optTopLista As WTrgP.OpstRadioButton = New OpstRadioButton
    Private optSobrani As OpstRadioButton = New OpstRadioButton
    Private optIskoristeni As OpstRadioButton = New OpstRadioButton
    Private optStorno As OpstRadioButton = New OpstRadioButton
    Private grboxIzvestaj As GroupBox = New GroupBox
    Private grboxTopLista As GroupBox = New GroupBox
    Private lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As WTrgP.TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv, True)
    Private grboxOsn As GroupBox = New GroupBox
    Private WithEvents lstNaracki As WTrgP.NasLstEd

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskTarifi"

    End Sub

End Class
