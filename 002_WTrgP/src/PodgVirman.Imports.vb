Imports System.xml
Imports System.io
Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports System.Math


Partial Public Class PodgVirman
    Inherits WTrgP.PodgOpst



End Class
