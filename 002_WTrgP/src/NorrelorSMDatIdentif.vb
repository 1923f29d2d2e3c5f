' Builds a small form, on top of NorrelorOpst, with a display of the internal number and input
' fields for an identification number and a document date. NacrtajEkran lays out the fields on the
' left panel, and DrugoLoad then sets the form width and puts the cursor in the identification
' field.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class NorrelorSMDatIdentif
    Inherits NorrelorOpst

    Public Sub New(ByVal AktMoznost As String, wSifKup As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        'interen broj
        NadoluTekMe(1 / 100)
        DodPoleMe("m-interen", 13, lblInterenBroj, lbltxtInterenBroj)
        ' Rebuilds the font from its own name and size so that only the size changes: three points
        ' above what DodPoleMe set, in regular style.
        lbltxtInterenBroj.Font = New System.Drawing.Font(lbltxtInterenBroj.Font.Name, lbltxtInterenBroj.Font.Size + 3, FontStyle.Regular)

        NadoluTekMe(1)
        DodPoleMe("mp-Identif_br", 13, lblIdentif_br, Me.txtIdentif_br)
        DodPoleMe("mp-Datum_dok", 8, lblDatum_dok, Me.txtDatum_dok)


        ' The group on pnlLev is closed before switching to pnlDesen, and nothing is added to the
        ' right panel before DefContainer.
        ZavrsiNovBezGroup()
        NovContainer(Me.pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = 900
        ' Focus goes straight to the identification number, past the internal number display above
        ' it.
        Me.ActiveControl = txtIdentif_br
    End Sub

End Class
