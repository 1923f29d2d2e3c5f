Partial Public Class ObrOdrDatIsporakaNar
    Private WithEvents txtSifNar As WTrgP.TugaSifra
    Private WithEvents txtDatum As WTrgP.DatumTextBox
    Private WithEvents txtSifOe As WTrgP.TugaSifra
    Dim lblSifOe, lblImeOe, lblSifNar, lblImeNar, lblBrojNar, lblOpisNar As New Label
    Dim lblDatIspor, lblPrik, lblDatOd, lblDatDo, lblDat As New Label
    Dim WithEvents txtDatumOdIspor As DatumTextBox
    Dim WithEvents optOdrDatIspor As OpstRadioButton
    Dim WithEvents optProm1Nar As OpstRadioButton
    Dim WithEvents btnPrik As Button
    Dim WithEvents txtDatumOd, txtDatumDo As DatumTextBox
    Dim WithEvents txtBrojNar As NumTextBox
    Dim grboxOpc, grboxOsn As GroupBox

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrOdrDatIsporakaNar
        '
        Me.components = New System.ComponentModel.Container

    End Sub

End Class
