Partial Public Class MaskDoznakiTX
	Inherits WTrgP.MaskOpst

End Class
