Partial Class PodgEtikABarPak

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblKatPak As New Label
    Private lblImeKatPak As New Label
    Private WithEvents txtKatPak As New TugaSifra("TipKatPakuv", 3, lblImeKatPak, Nothing)
    Private lblLot As New Label
    Private WithEvents txtLot As New OpstTextBox
    Private lblRok As New Label
    Private WithEvents txtRok As New OpstTextBox
    Private WithEvents optEng As New OpstRadioButton
    Private WithEvents optMak As New OpstRadioButton
    Private grboxJazik As New GroupBox
    Private lblBrKopii As New Label
    Private WithEvents txtBrKopii As New NumTextBox("+0")
    Private lblKolic As New Label
    Private WithEvents txtKolic As New NumTextBox("+0")
    Private lblKolicEdMera As New Label
    Private WithEvents txtKolicEdMera As New NumTextBox("+0")
    Private grboxKojaEtiketa As New GroupBox
    Private cboPrinteri As New System.Windows.Forms.ComboBox
    Private lblSSCC As New Label
    Private chkSSCC As New OpstCheckBox
    Private lblSSCC_Oznaka As New Label
    Private lblSSCC_OznakaOpis As New Label
    Private txtSSCC_Oznaka As New TugaSifra("SSCC", 18, lblSSCC_OznakaOpis, Nothing)

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CodeGear:  Upewnete se deka ne go izbrisuvate
        'ovoj kod. Toj e potreben za rabota na  Windows Forms Designer-ot.
        'Mozhete da go menuvate, no so toa edi kako.
        If disposing Then
            'CodeGear: Ne go vnesuvajte vashiot kod za ciskkanje vo ovaa oblast.Mozhete da go smestite vo
            'oblasnata procedura {_Dispose}.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        'CodeGear:  Ne go vnesuvajte vashiot kod za ciskkanje pod ovaa linija.
        'Mozhete da go smestite vo gornata _Dispose-procedura.
        MyBase.Dispose(disposing)
    End Sub
    'Ne e potrebno za Windows Forms Designer-ot
    Private components As System.ComponentModel.IContainer

    'Upozoruvanje: Slednava procedura e potrebna za Windows Form Designer-ot
    'Dozvoleni se promeni so koristenje na Windows Form Designer-ot.  
    'Ne se vnesuvajte menuvanja so koristenje na editorot za kod.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PodgArt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "PodgArt"

    End Sub

End Class
