' Declares two WithEvents NasLstEd fields, so other parts of this partial class can handle their
' events.
Partial Public Class MaskRabNServis
    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    Private WithEvents lstStavki As NasLstEd
    Private WithEvents lstStavDog As WTrgP.NasLstEd
#End Region


End Class
