Partial Class ObrGenerLokPoSolsalix
    Inherits ObrOpst

#Region " Dizajn "

    Private WithEvents txtLokW_Do As NumTextBox
    Private lblOrgEd, lblImeOrgEd, lblID, lblLokX, lblLokY, lblLokY_Do, lblLokZ, lblLokZ_Do, lblLokW, lblLokW_Do As Label
    Private lblDaNe, lblLokac_DaliPovekeArt, lblLokac_DaliPovekeLot As Label
    Private WithEvents txtLokW As NumTextBox
    Private WithEvents txtLokY As NumTextBox
    Private WithEvents txtOrgEd As TugaSifra
    Private WithEvents txtLokZ_Do As NumTextBox
    Private WithEvents txtlokac_DaliPovekeArt As StrTextBox
    Private WithEvents txtLokZ As NumTextBox
    Private WithEvents txtLokac_DaliPovekeLot As StrTextBox
    Private WithEvents txtLokX As OpstTextBox
    Private WithEvents txtID As OpstTextBox
    Private WithEvents txtLokY_Do As NumTextBox

#End Region

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

End Class
