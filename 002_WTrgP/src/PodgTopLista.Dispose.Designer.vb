Partial Public Class PodgTopLista
    Inherits WTrgP.PodgOpst

End Class
