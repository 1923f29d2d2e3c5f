' Declares a text box, a Windows Forms timer and a list control WithEvents, so class methods can
' bind their events with Handles clauses.
Partial Public Class MaskKomint
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

    Private WithEvents txtDogovorBroj As WTrgP.StrTextBox

    Private WithEvents bTimer As System.Windows.Forms.Timer


    Private WithEvents lstBanki As WTrgP.NasLstEd



#End Region


End Class
