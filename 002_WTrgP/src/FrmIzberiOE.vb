''' <summary>
''' Izbor na organizaciona edinica za izvestajot SalesToTrade (IzvKomerc): promenlivata frm e samo
''' deklarirana i nikade ne se polni, pa klasata nema clenovi.
''' </summary>
Public Class FrmIzberiOE
End Class
