Partial Class MaskFinDok
    Inherits MaskOpst

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskFinDok
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MaskFinDok"

    End Sub

#End Region

    Dim GreskaProv As New ErrorProvider

    Dim lblSifOE As New Label
    Dim lblImeOrg As New Label

    Dim lblSifDok As New Label
    Dim lblImeDok As New Label
    Dim lblBrDok As New Label
    Dim lblExtBrDok As New Label
    Dim lblBrNal As New Label
    Dim lblDrNal As New Label
    Dim lblKto As New Label
    Dim lblImeKto As New Label
    Dim lblPatnik As New Label
    Dim lblImePatnik As New Label
    Dim lblSifKom As New Label
    Dim lblImeKom As New Label
    Dim lblDatDok As New Label
    Dim lblRok As New Label
    Dim lblIznos As New Label
    Dim lblDatDosp As New Label
    Dim lblOpis As New Label
    Dim lblDDV1 As New Label
    Dim lblDDV2 As New Label
    Dim lblNeodanocen As New Label
    Dim lblOsnovica As New Label
    Dim lblOsn1 As New Label
    Dim lblOsn2 As New Label
    Dim lblND As New Label
    Dim lblSlobText As New Label
    Dim lblKtoKontra As New Label
    Dim lblImeKtoKontra As New Label

    Private WithEvents txtSifOE As New BridanoSifra("OrgEd", 3, lblImeOrg, GreskaProv)
    Private WithEvents txtSifDok As New BridanoSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private WithEvents txtKto As New BridanoSifra("Anal", 10, lblImeKto, GreskaProv)
    Private WithEvents txtKtoKontra As New BridanoSifra("Anal", 10, lblImeKtoKontra, Nothing)
    Private WithEvents txtSifKom As New BridanoSifra("Komint", 6, lblImeKom, GreskaProv)
    Private WithEvents txtSifPat As New BridanoSifra("Patnici", 3, lblImePatnik, Nothing)

    Dim lblSifDiv As New Label
    Dim lblImeDiv As New Label
    Private WithEvents txtSifraDiv As New BridanoSifra("Divizii", lblImeDiv, Nothing, True)
    Dim lblTipN As New Label
    Dim lblTipNal As New Label

    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtExtBrDok As New StrTextBox(25, "", True, GreskaProv)
    Private WithEvents txtRok As New NumTextBox(True)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtDatDosp As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtDDV1 As New NumTextBox
    Private WithEvents txtDDV2 As New NumTextBox
    Private WithEvents txtBezDanok As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents SlobTekst As New OpstTextMultBox("D")

    Dim lblSifVal As New Label
    Dim lblImeVal As New Label
    Dim lblKurs As New Label
    Private WithEvents txtSifVal As New BridanoSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox(HorizontalAlignment.Right, "+0")
    Dim lblIznDen As New Label
    Private WithEvents txtIznDenZaDevDok As New NumTextBox
    Dim lblNeZatvZb As New Label
    Dim lblNeZatvIzn As New Label

    ' Group for osnovica
    Dim grboxOsn As New GroupBox
    Dim grboxDrPod As New GroupBox

    Private WithEvents CtrlOk As New OpstTextBox
    Private WithEvents BrDok As New OpstTextBox
    Private WithEvents DatDok As New OpstTextBox
    Private WithEvents IznDok As New OpstTextBox
    Private WithEvents IznNeZatv As New OpstTextBox
    Private WithEvents IznZaZatv As New NumTextBox(HorizontalAlignment.Right)
    Private DatDosp As New OpstTextBox
    Private lblZbirStavki As New Label

    Private WithEvents chkZatvEdnaOE As New OpstCheckBox
    Private WithEvents MeniKomint As New ContextMenu

    Private WithEvents lstStavki As NasLstEd

End Class
