''' <summary>
''' Filter na artikli za narackata po asortiman (MaskNarPat): istiot filter kako
''' NasPanelPopUpArtikli, so vnes sto pocnuva od prvoto pole.
''' </summary>
Public Class NasPanelFiltArt
    Inherits NasPanelPopUpArtikli

    Public Sub SetTekCTRL()
        PrvoPoleAktivno()
    End Sub

End Class
