' Holds a timer plus form and list fields declared WithEvents so Handles clauses can bind to them,
' and disposes designer components before base cleanup.
Imports WTrgP.ModTrg
Imports WTrgP.Funkcii

Partial Public Class MaskDokRabNal
    Inherits WTrgP.MaskOpst

    Private WithEvents bTimer As System.Windows.Forms.Timer

    Private WithEvents frmOdVagaCALNOREL As WTrgP.NorrelorOdVagaCALNOREL
    Private WithEvents frmOdVagaLANRAVAN As WTrgP.NorrelorOdVagaLANRAVAN
    Private WithEvents frmOdVagaZV As WTrgP.NorrelorOdVagaZV
    Private WithEvents frmOdVaga As WTrgP.NorrelorOdVaga


    Private WithEvents lstStavki2 As WTrgP.NasLstEd

    'Required by the Windows Form Designer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call, not when the finalizer
        ' calls in with disposing False.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Base disposal runs in both paths.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskDokRabNal
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskDokRabNal"

    End Sub

End Class
