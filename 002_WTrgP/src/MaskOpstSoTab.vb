''' <summary>
''' Manages a form whose tab control holds variable tabs, identified by the PodTip codes passed to
''' the constructor. When the bound object raises Podignav, the form drops those tabs, opens the
''' active tab only if the data came from the database, and then makes sure one tab exists for each
''' code. The overridable hooks are empty here, so subclasses supply the actual tab creation.
''' </summary>
Public Class MaskOpstSoTab
    Private WithEvents MojObj As BazaOpstObj
    Dim TekovenTab As Integer = 0

    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' These are the PodTip codes of the variable tabs. They are read by Array.IndexOf and a For
    ''' Each loop, so the array must not be Nothing.
    ''' </summary>
    Private bAcKodovi() As String


    Sub New(ByVal LokObj As BazaOpstObj, ByVal ImaPotvPec As Boolean, ByVal AktMoznost As String, ByVal acKoiKodovi() As String)
        MyBase.New(LokObj, ImaPotvPec, AktMoznost)
        ' The codes are stored before MojObj is assigned, so they are already in place when the
        ' Podignav handler first runs.
        bAcKodovi = acKoiKodovi

        InitializeComponent()
        MojObj = LokObj

    End Sub

    Protected Overridable Sub DozvoliKluc(ByVal Dozvoli As Boolean)

    End Sub

    Protected Overridable Sub PostaviPrvaKontrolaAktivna()

    End Sub

    Protected Overridable Sub OtvoriAktivniTab()

    End Sub


    Protected Overridable Sub OtvoriNovTabSoKod(ByVal PodTip As String)

    End Sub

    Protected Overrides Function DelegirajKeyUp() As Boolean
        ' Key-up handling is delegated for every tab except index 0.
        If TekovenTab = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Steps run in order: clear the variable tabs, optionally open the active tab, let pending
    ''' messages run through DoEvents, then fill in any missing code tabs.
    ''' </summary>
    Private Sub MojObj_Podignav(ByVal SostData As WTrgP.SostDataObj) Handles MojObj.Podignav
        'ova e edinstvenata verzija no i poopsti!!!!!
        Me.SuspendLayout()
        BrisiVarijabilniMaskTabovi()
        ' In the Nedefiniran state, the form is left with no variable tabs at all.
        If MojObj.SostObj <> SostDataObj.Nedefiniran Then
            If MojObj.SostObj = SostDataObj.DefiniranOdBaza Then

                OtvoriAktivniTab()
            End If
            System.Windows.Forms.Application.DoEvents()

            'VAZI I ZA RUCNO VNESUVANJE!!!!!!!!
            OtvoriBaremPoEdenVarijabilenTab()
        End If

        Me.ResumeLayout(False)
    End Sub

    Private Sub BrisiVarijabilniMaskTabovi()
        Dim i As Integer
        ' The pages are copied into an array first, because removing pages while walking TabPages
        ' would shift the indices. With zero pages, ReDim(-1) gives an empty array.
        Dim iUplachenTabCount As Integer = Me.MojTabCel.TabPages.Count
        Dim PomaliNiz() As TabPage

        ReDim PomaliNiz(iUplachenTabCount - 1)
        For i = 0 To iUplachenTabCount - 1
            PomaliNiz(i) = Me.MojTabCel.TabPages.Item(i)
        Next

        Dim NekoTab As OpstTabPage
        For i = 0 To iUplachenTabCount - 1
            NekoTab = PomaliNiz(i)
            If Array.IndexOf(bAcKodovi, NekoTab.PodTip) >= 0 Then
                ' The selection moves off a tab before it is removed, to the tab before it still there.
                If i = 0 Then
                    MojTabCel.SelectedIndex = 0
                Else
                    ' The position is looked up again instead of using i, because earlier removals
                    ' have already shifted the pages.
                    MojTabCel.SelectedIndex = MojTabCel.TabPages.IndexOf(NekoTab) - 1
                End If
                MojTabCel.TabPages.Remove(NekoTab)
            End If
        Next
    End Sub

    ''' <summary>
    ''' After a tab is removed, any missing code tabs are reopened, and the first tab is selected
    ''' before and after.
    ''' </summary>
    Protected Sub MojTab_IzbrisanTab(ByVal NekojTab As OpstTabPage)
        MojTabCel.SelectedIndex = 0
        MojTabCel.TabPages.Remove(NekojTab)

        OtvoriBaremPoEdenVarijabilenTab()
        MojTabCel.SelectedIndex = 0
    End Sub

    Private Sub OtvoriBaremPoEdenVarijabilenTab()
        For Each vTip As String In bAcKodovi
            OtvoriAkoNema(vTip)
        Next
    End Sub

    ''' <summary>
    ''' This is a linear search by PodTip, and CType fails on any page that is not an OpstTabPage. A
    ''' code listed twice still gets only one tab.
    ''' </summary>
    Private Sub OtvoriAkoNema(ByVal PodTip As String)
        Dim LokTab As OpstTabPage
        Dim bImaTab As Boolean = False

        For Each NekojTab As System.Windows.Forms.TabPage In Me.MojTabCel.TabPages
            LokTab = CType(NekojTab, OpstTabPage)
            If LokTab.PodTip = PodTip Then
                bImaTab = True
                Exit For
            End If
        Next

        If bImaTab = False Then
            OtvoriNovTabSoKod(PodTip)
        End If
    End Sub

End Class
