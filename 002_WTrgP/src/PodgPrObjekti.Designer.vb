Option Strict Off
Option Explicit On 

Partial Class PodgPrObjekti
    Inherits WTrgP.PodgOpst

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
        '
        'PodgPrObjekti
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgPrObjekti"

    End Sub

    Private lblKomint As New Label
    Private lblImeKomint As New Label

    Private lblImeKomintOd As New Label
    Private WithEvents txtKomintOd As New WTrgP.TugaSifra("Komint", 6, lblImeKomintOd)
    Private WithEvents txtKomintDo As New WTrgP.TugaSifra("Komint", 6, lblImeKomint)

    Private lblTipKup As New Label, lblImeKup As New Label
    Private WithEvents txtTipKup As New WTrgP.TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

    Private lblPod1 As New Label, lblImePod1 As New Label
    Private WithEvents txtPod1 As New WTrgP.TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblPod2 As New Label, lblImePod2 As New Label
    Private WithEvents txtPod2 As New WTrgP.TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private lblPod3 As New Label, lblImePod3 As New Label
    Private WithEvents txtPod3 As New WTrgP.TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private lblPod4 As New Label, lblImePod4 As New Label
    Private WithEvents txtPod4 As New WTrgP.TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private lblPod5 As New Label, lblImePod5 As New Label
    Private WithEvents txtPod5 As New WTrgP.TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New WTrgP.TugaSifra("Patnici", 4, lblImePat, Nothing, True)

    Private lblGrad As New Label
    Private lblImeGrad As New Label
    Private WithEvents txtGrad As New WTrgP.TugaSifra("Grad", 4, lblImeGrad, Nothing, True)

    Private lblRegion As New Label
    Private lblImeRegion As New Label
    Private WithEvents txtRegion As New WTrgP.TugaSifra("Gregion", 4, lblImeRegion, Nothing, True)

    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New WTrgP.TugaSifra("Nivo", 4, lblImeNivo, Nothing, True)

    Private lblAktKom As New Label, lblDodAktKom As New Label
    Private WithEvents txtAktKom As New StrTextBox(1, "DN ", True, Nothing)

    Private lblBezPatn As New Label
    Private WithEvents chBezPatn As New OpstCheckBox

    Private grboxPodKom As New GroupBox

End Class
