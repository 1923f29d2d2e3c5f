' Declares the event-bound members, a timer and data-holding fields that this class keeps
' alongside what it inherits from MaskOpst.
Partial Public Class MaskDoznaki
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' WithEvents lets this class's methods handle these members' events through Handles clauses.
    ''' </summary>
    Private WithEvents MoiDozn As WTrgP.BazaDoznaki
    Private WithEvents txtBrDozn As WTrgP.Kluc
    Private WithEvents bTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Dim at class level makes these fields private.
    ''' </summary>
    Dim oTable As DataTable
    Dim oDS As DataSet


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

End Class
