Partial Class PodgKartAnal

    Private WithEvents txtKom As TugaSifra
    Private WithEvents lstFirParal As OpstChkListBox

    Private WithEvents txtKto As TugaSifra
    Private WithEvents txtGodina As DatumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtKtoDo As TugaSifra
    Private WithEvents optPoDatDok As OpstRadioButton
    Private WithEvents txtSKtoDo As TugaSifra
    Private WithEvents txtDatNalDo As DatumTextBox
    Private WithEvents optTipBr As OpstRadioButton
    Private WithEvents optTipBrDat As OpstRadioButton
    Private WithEvents optTipBrKto As OpstRadioButton
    Private WithEvents optTipBrKtoDat As OpstRadioButton
    Private WithEvents txtDatNalOd As DatumTextBox
    Private WithEvents optTipBrSintKto As OpstRadioButton
    Private WithEvents optNeGrp As OpstRadioButton
    Private WithEvents optTipNal As OpstRadioButton
    Private WithEvents lst4VidTros As OpstChkListBox
    Private WithEvents optPoDiv As OpstRadioButton
    Private WithEvents chDev As OpstCheckBox
    Private WithEvents optMesec As OpstRadioButton
    Private WithEvents optPoDatNal As OpstRadioButton
    Private WithEvents chSoSubAnal As OpstCheckBox
    Private WithEvents lstVidTros As OpstChkListBox
    Private WithEvents optPoDok As OpstRadioButton
    Private WithEvents lstMstTros As OpstChkListBox
    Private WithEvents txtVal As TugaSifra
    Private WithEvents optOrgEd As OpstRadioButton
    Private WithEvents chPoDivizii As OpstCheckBox
    Private WithEvents txtTipNal As TugaSifra
    Private WithEvents txtDivizija As TugaSifra
    Private WithEvents txtBrNal As OpstTextBox

    Private WithEvents txtGOrgEd As TugaSifra
    Private WithEvents txtSKto As TugaSifra

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Overloads Sub InitializeComponent()
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgKartAnal"

    End Sub

End Class
