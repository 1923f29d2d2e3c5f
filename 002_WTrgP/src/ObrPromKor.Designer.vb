Partial Public Class ObrPromLok
    Inherits WTrgP.ObrOpst

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrPromLok
        '
        Me.components = New System.ComponentModel.Container

    End Sub

#End Region

    Private GreskaProv As New ErrorProvider

    Private lblSifArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Private lblKolic As New Label
    Private lbltxtKolic As New Label
    Private lbltxtEdm As New Label
    '
    Private lblStaraLok As New Label
    Private lbltxtStaraLok As New Label
    Private lblNovaLok As New Label
    Private WithEvents txtNovaLok As New OpstTextBox

End Class


Partial Public Class ObrPromKorNaSka
    Inherits WTrgP.ObrOpst

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ObrPromKorNaSka
        '
        Me.components = New System.ComponentModel.Container

    End Sub 'InitializeComponent

#End Region

    'Kontrolni podatoci
    Private GreskaProv As New ErrorProvider

    '=========================================================================
    'Podatoci za promena na komitent kod listanje
    '=========================================================================
    Private lblSifra_Kor As New Label
    Private lblImeKor As New Label
    Private WithEvents txtSifra_Kor As New TugaSifra("KartKor", TekParam.KartKor_Dolz_Sifra, lblImeKor, GreskaProv)

    Private lblSifKupStar As New Label
    Private lblImeKupStar As New Label
    Private WithEvents txtSifKupStar As New TugaSifra("Komint", 6, lblImeKupStar, GreskaProv)

    Private lblSifKupNov As New Label
    Private lblImeKupNov As New Label
    Private WithEvents txtSifKupNov As New TugaSifra("Komint", 6, lblImeKupNov, GreskaProv)

    Private lblDatum As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox

    Private WithEvents optFri As New OpstRadioButton
    Private WithEvents optUpl As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Private grboxOpt As New GroupBox

End Class
