Imports System.Data.SqlClient
Imports WTrgP.NazBaza
Partial Public Class PodgVirman


    Inherits WTrgP.PodgOpst
    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed members are released only on an explicit Dispose. During finalization (disposing
        ' False) they may already be finalized, so they are left alone.
        If disposing Then
            ' components is Nothing when the form holds no designer container, so it is checked
            ' before use.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed last, after this class's own members, whether disposing is
        ' True or False.
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgVirman
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgVirman"

    End Sub

End Class
