Option Strict Off
Option Explicit On
Partial Public Class PodgZalPoOE
	Inherits PodgOpst
End Class
