Partial Public Class NorrelorOdmaKasa

    Private GreskaProv As New ErrorProvider
    Private lblIznos As New Label
    Public lbltxtIznos As New Label
    Private lblIznosEur As New Label
    Public WithEvents txtIznosEur As New NumTextBox(HorizontalAlignment.Left)
    Private lblIznosDen As New Label
    Private lblIznosDenEur As New Label
    Public WithEvents txtIznosDen As New NumTextBox(HorizontalAlignment.Left)
    Private lblIznosDenPredlog As New Label
    Private lbltxtIznosDenPredlog As New Label
    Private lblKursFra As New Label
    Private lblIznosFra As New Label
    Public WithEvents txtIznosFra As New NumTextBox(HorizontalAlignment.Left)
    Private lblIznosFraDen As New Label
    Private lblIznosFraOst As New Label
    Public WithEvents txtIznosFraOst As New NumTextBox(HorizontalAlignment.Left)
    Private lblIznosFraOstDen As New Label
    Private lblOstanuva As New Label
    Public lbltxtOstanuva As New Label

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    'Do not modify the following procedure using the code editor.
    'You can modify it using the Windows Form Designer.  
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'NorrelorOdmaKasa
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "NorrelorOdmaKasa"

    End Sub

#End Region

End Class
