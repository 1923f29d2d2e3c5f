Imports System.Data.SqlClient

''' <summary>
''' Izvestai za Velrerio: prioritetni listi na artikli po vid na prodazen objekt (PodgPregKatPrior).
''' </summary>
Public Class IzvVelrerio

    ''' <summary>
    ''' Prioritetnite listi za vidot na prodazen objekt, po zelba za edna divizija (0 = site) i za
    ''' artiklite od-do.
    ''' </summary>
    Public Shared Sub PregKatPrior(ByVal EkranPrinter As String, ByVal VidProdObj As String, ByVal Divizija As Integer, _
                                   ByVal ArtOd As String, ByVal ArtDo As String)
        Const ImeProc As String = "sp_PregKatPrior"
        Const Naslov As String = "PREGLED NA PRIORITETNI LISTI NA ARTIKLI"
        Dim Komanda As New SqlCommand
        With Komanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            If VidProdObj <> "" Then .Parameters.Add(New SqlParameter("@Sifra_VidProdObj", VidProdObj))
            If Divizija > 0 Then .Parameters.Add(New SqlParameter("@Sifra_Div", Divizija))
            If ArtOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            If ArtDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
        End With

        Dim rep As New IzvPreglMatic(IzvPreglOpst.ImeRptKojStoGoNema(), ImeProc, Naslov, "", "")
        rep.Text = Naslov
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(Komanda)
        rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then rep.Show()
    End Sub

End Class
