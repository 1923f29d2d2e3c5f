Option Strict On
Option Explicit On 

Imports System.ComponentModel
Imports System.Windows.Forms

Partial Class MaskStilovi
    Inherits MaskOpst

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required for Windows Form Designer
    Private components As IContainer
    Private GreskaProv As New ErrorProvider
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private WithEvents txtIme As New StrTextBox(50, "", False, GreskaProv)
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private WithEvents txtSifra As Kluc
    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskStil
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskStil"

    End Sub
End Class
