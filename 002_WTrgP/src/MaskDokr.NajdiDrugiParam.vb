' Loads extra parameters for the document mask, including the space-separated list of allowed
' takeover document types for two mask types, and decides which navigation and preview controls
' the mask offers.
Imports ADODB
Imports ADOR

Partial Public Class MaskDokr
    Inherits MaskOpst

    Private Sub NajdiDrugiParam()
        bDefPecFisc = TekParam.ZemiStr("Fisc_DefPec")
        If bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri Then
            Dim txPrevzDozv As String = TekParam.ZemiStr("tipd_prevz_dozv")
            ' A missing parameter is treated as empty, and an empty string still splits into one
            ' empty element, so the empty-string test below is what clears the flag.
            acTipdPrevzDozv = If(txPrevzDozv, "").Split(" "c)
            If String.IsNullOrEmpty(txPrevzDozv) OrElse acTipdPrevzDozv Is Nothing OrElse UBound(acTipdPrevzDozv) < 0 Then
                TipdPrevzDozvIma = False
            Else
                TipdPrevzDozvIma = True
            End If
        End If
        If TekParam.TxTipdPredlNabC <> "" Then NajdiGrOrgPredlC(TxGrOrgPredlNabc, acTxGrOrgPredlNabc)
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        ' Only list mode "D" enables navigation buttons.
        If TekParam.ListajDokrMaska <> "D" Then Return False
        Return True
    End Function

    Protected Overrides Function SamHandleNavig() As Boolean
        If TekParam.ListajDokrMaska <> "D" Then Return False
        Return True
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while MatStavki is active.
        If MatStavki.bAktiven Then Return False
        Return True
    End Function

End Class
