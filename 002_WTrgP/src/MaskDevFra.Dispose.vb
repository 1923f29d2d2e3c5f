Imports VB = Microsoft.VisualBasic
Partial Public Class MaskDevFra
    Inherits MaskOpst

    ''' <summary>
    ''' WithEvents lets Handles clauses in this partial class bind to this object's events;
    ''' assigning another instance rebinds them, and Nothing unhooks them.
    ''' </summary>
    Public WithEvents MojDevFra As BazaDevFra

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Releases the designer container only when called from Dispose(); on the finalizer path
    ''' (disposing False) managed components are left alone. The Nothing check covers a form whose
    ''' designer never created the container.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Base cleanup runs last, after this form's own components, on both the disposing and the
        ' finalizer path.
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskFinDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinDok"

    End Sub

#End Region


End Class
