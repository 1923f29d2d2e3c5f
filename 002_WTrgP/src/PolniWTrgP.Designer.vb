Partial Public Class ObrPolniKnigaTrg

    Private GreskaProv As New ErrorProvider
    Private lblDatum As New Label
    Private lblDatumOd As New Label
    Private WithEvents txtDatum As New DatumTextBox
    Private WithEvents txtDatumOd As New DatumTextBox
    Private lblAkcija As New Label
    Private WithEvents txtAkcija As New StrTextBox(1, "DN", False, GreskaProv)
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblVnes As New Label
    Private WithEvents chVnes As New OpstCheckBox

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
End Class

Partial Public Class ObrPolniAkciiPromoStaTemp

    Private GreskaProv As New ErrorProvider
    Private lblArtPaket As New Label
    Private lblIme As New Label
    Private WithEvents txtArtPaket As New TugaSifra("KatArt", 4, lblIme, GreskaProv, True)
    Private lblAkcija As New Label
    Private WithEvents txtAkcija As New StrTextBox(1, "DN", False, GreskaProv)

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
End Class
