' Fills the main toolbar with buttons from MeniDef's toolbar tables and routes clicks to
' MeniAktSite.MeniAkt with the button's code. NacrtajToolBar does nothing when MeniOznPC is set.
' Otherwise it keeps the toolbar in a shared field, sets up the shared 32x32 image list, builds
' the buttons and attaches the click handler.
Option Strict On
Option Explicit On

Public Class MeniToolBar
    Inherits Object

    Public Shared ListaIkoni As New System.Windows.Forms.ImageList()

    Private Shared WithEvents tlbPrv As ToolBar


    Public Shared Sub NacrtajToolBar(ByVal MojTlbPrv As ToolBar)

        If Zemi.MeniOznPC <> "" Then Exit Sub

        tlbPrv = MojTlbPrv

        ListaIkoni.ImageSize = New Size(32, 32)
        ListaIkoni.ColorDepth = ColorDepth.Depth16Bit
        ListaIkoni.TransparentColor = Color.Transparent

        ToolNacrtaj()

        AddHandler tlbPrv.ButtonClick, AddressOf tlb_Click

        tlbPrv.ImageList = ListaIkoni
        tlbPrv.BorderStyle = BorderStyle.FixedSingle
        tlbPrv.ShowToolTips = True
        tlbPrv.Appearance = ToolBarAppearance.Flat
        tlbPrv.BorderStyle = BorderStyle.FixedSingle
    End Sub

    Private Shared Sub tlb_Click(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs)
        Dim Gomba As MeniToolOpcija = CType(e.Button, MeniToolOpcija)
        MeniAktSite.MeniAkt(Gomba.KodOpcija)
    End Sub

    Private Shared Sub ToolNacrtaj()
        Dim MeniToolOpc As MeniToolOpcija
        Dim wMeniPodIme As String
        Dim wPodMeni As String
        Dim wIndexSlika As Integer
        Dim PrefIc As String = PatekaExe
        Dim wMeniSliki() As String
        Dim wMeniZaVcituvanje() As String
        Dim i As Integer
        wMeniSliki = MeniDef.ToolMeniSliki
        wIndexSlika = -1

        'mozni opcii
        If TekParam.MeniSistem = "K" OrElse Zemi.MeniProdDali = "D" Then
            wMeniZaVcituvanje = MeniDef.ToolMeniSamoXDefinicija
        ElseIf TekParam.AutoAuto Then
            wMeniZaVcituvanje = MeniDef.ToolMeniDefinicijaAuto
            wMeniSliki = MeniDef.ToolMeniSlikiAuto
        Else
            wMeniZaVcituvanje = MeniDef.ToolMeniDefinicija
        End If

        ' Element 0 is skipped, and wMeniSliki is read at the same position as the code.
        For i = 1 To UBound(wMeniZaVcituvanje)
            wPodMeni = wMeniZaVcituvanje(i)

            ' When a per-user menu exists, only codes that ZemiPrivMeni recorded in htMoznostiMap
            ' get a button.
            If Not PrivKor.Meni_Ima OrElse MeniDef.htMoznostiMap(wPodMeni) IsNot Nothing Then
                wMeniPodIme = MeniAktSite.MeniMapIme(wPodMeni)

                MeniToolOpc = New MeniToolOpcija(wPodMeni)
                'dodaj objekt za pritisokot
                If wPodMeni = "separ" Then
                    MeniToolOpc.Style = ToolBarButtonStyle.Separator
                Else
                    ' The index counts icons actually added, not positions. For example, codes {_,
                    ' a, separ, b} give a the index 0 and b the index 1.
                    wIndexSlika += 1
                    MeniToolOpc.ToolTipText = wMeniPodIme
                    MeniToolOpc.ImageIndex = wIndexSlika
                    Using wIkona As New Icon(PrefIc + wMeniSliki(i) + ".ico")
                        ListaIkoni.Images.Add(wIkona)
                    End Using
                End If
                tlbPrv.Buttons.Add(MeniToolOpc)
            End If
        Next
    End Sub
End Class
