Imports WTrgP.SharedSIFRARNIK
Imports WTrgP.ModulNastan
Imports WTrgP.ModulGlobalFun
Imports WTrgP.ModulDB

Partial Public Class MaskDoznakiTX
    Inherits MaskOpst


#Region " Windows Form Designer generated code "
#Region " Controls Defined on the Form "

#End Region
#End Region
End Class
