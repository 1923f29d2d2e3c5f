#Region " Imports "

Imports System
Imports System.Windows.Forms
Imports System.Data.SqlClient

#End Region

Partial Public Class MaskKomint
    Inherits MaskOpst

    Private WithEvents MoiKomintenti As BazaKomint
    Private WithEvents txtSifra As Kluc
    Private WithEvents txtMozeIsporaka As StrTextBox
    Private WithEvents lstBarKod As NasLstEd


    ''' <summary>
    ''' Disposes the components container and then the base form.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Other managed objects are touched only when disposing is True. From the finalizer they
        ' may already be finalized.
        If disposing Then
            ' Guards against a form that never created the components container.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs on both paths so the base class always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskKomint
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskKomint"

    End Sub

#End Region

End Class
