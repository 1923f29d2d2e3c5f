Partial Class PodgCenovnikAvto
    Inherits PodgOpst

    Private WithEvents txtKom As TugaSifra
    Private WithEvents txtGr As TugaSifra
    Private WithEvents txtArtOd As TugaSifra
    Private WithEvents txtArtDo As TugaSifra
    Private WithEvents txtTar As TugaSifra
    Private WithEvents txtPodg As TugaSifra
    Private WithEvents optCenaNsl1 As OpstRadioButton

    Private WithEvents lstGroup As OpstListBox
    Private WithEvents optCenaNsl2 As WTrgP.OpstRadioButton
    Private WithEvents txtKomint As WTrgP.TugaSifra
    Private WithEvents optSite As WTrgP.OpstRadioButton
    Private WithEvents optNeNula As WTrgP.OpstRadioButton
    Private WithEvents optPoz As WTrgP.OpstRadioButton
    Private WithEvents txtBrandOd As WTrgP.TugaSifra
    Private WithEvents optNeg As WTrgP.OpstRadioButton
    Private WithEvents txtOrgEd As WTrgP.TugaSifra
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgCenovnikAvto
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = ""

    End Sub

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
