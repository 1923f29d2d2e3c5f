Partial Public Class MaskLstPartic
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    ''' <remarks></remarks>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required by the Windows Form Designer
    ''' </summary>
    ''' <remarks></remarks>
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'MaskLstPartic
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskArt"

    End Sub

#End Region

End Class
