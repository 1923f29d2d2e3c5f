Partial Public Class ObrRaskNormOdPromet

#Region " Windows Form Designer generated code "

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

#End Region

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblGrOrgEd As New Label
    Private lblImeGrOrgEd As New Label
    Private WithEvents txtGrOrgEd As New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)

    Private lblTDIzlPoz As New Label
    Private lblTDIzlNeg As New Label
    Private lblTDVlPoz As New Label
    Private lblTDVlNeg As New Label

    Private lblTDImeIzlPoz As New Label
    Private lblTDImeIzlNeg As New Label
    Private lblTDImeVlPoz As New Label
    Private lblTDImeVlNeg As New Label

    Private WithEvents txtTDIzlPoz As New TugaSifra("TipDok", lblTDImeIzlPoz, Nothing, False)
    Private WithEvents txtTDIzlNeg As New TugaSifra("TipDok", lblTDImeIzlNeg, Nothing, False)

    Private WithEvents txtTDVlPoz As New TugaSifra("TipDok", lblTDImeVlPoz, Nothing, False)
    Private WithEvents txtTDVlNeg As New TugaSifra("TipDok", lblTDImeVlNeg, Nothing, False)

    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblPrazen As New Label

End Class
