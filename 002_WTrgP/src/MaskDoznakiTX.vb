' Holds the state of a form class derived from WTrgP.MaskOpst: two event-raising controls, a
' component container, two strings and tabular data.
Partial Public Class MaskDoznakiTX
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' WithEvents lets methods in this partial class handle this field's events through Handles
    ''' clauses, for whatever object is currently assigned.
    ''' </summary>
    Private WithEvents txtBrDozn As WTrgP.Kluc
    Private WithEvents MoiDozn As WTrgP.BazaDoznaki

    Private components As System.ComponentModel.IContainer

#End Region

#Region " Deklaracija na promenlivi "

    Private bBeseBan As String
    Private bPBeseBan As String

    Private oTable As DataTable
    Private oDS As DataSet

#End Region

End Class
