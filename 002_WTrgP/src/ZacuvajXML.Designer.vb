Imports System.Windows.Forms
Partial Class ZacuvajXML

    Friend WithEvents Zacuvaj As System.Windows.Forms.SaveFileDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.Zacuvaj = New System.Windows.Forms.SaveFileDialog
        '
        'Zacuvaj
        '
        Me.Zacuvaj.DefaultExt = "xml"
        Me.Zacuvaj.Filter = "XML Dokumenti|*.xml"
        Me.Zacuvaj.InitialDirectory = "C:\"
        Me.Zacuvaj.Title = "Zacuvaj Dokument"
        '
        'ZacuvajXML
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(104, 5)
        Me.Name = "ZacuvajXML"
        Me.ShowInTaskbar = False
        Me.Zacuvaj.ShowDialog()

    End Sub

End Class
