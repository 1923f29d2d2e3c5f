''' <summary>
''' Popusti po podgrupi za eden tip na kupuvac: MaskCenPodgr so BazaCenPodgr.Invertiran_TipKup = "D".
''' </summary>
Public Class MaskCenPodgrInvert
    Inherits MaskCenPodgr

    ''' <summary>
    ''' Tipot na kupuvac posleden vnesen vo ovaa maska; pregledot na cenite po podgrupi
    ''' (MaskOpst, "CenPodgr") go zema kako filter.
    ''' </summary>
    Public Shared TipKup As String = ""

    Public Sub New(ByVal LokObj As BazaCenPodgr, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost, True)
    End Sub

End Class
