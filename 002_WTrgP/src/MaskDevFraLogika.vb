' Form logic that fills the current document from a source document the user picks, shows the
' client fields for configured org units, and checks whether an item quantity would drive stock
' below zero. PrevzOdDok loads the source header, copies its items into MojDevFra, then rebuilds
' the grid and controls. MapArtNapolni fills the shared MapArtDok/MapArtIma pair with signed
' article quantities, and MapArtPrazni clears it. MapArtNetoIzlez reads that pair, and ProvNegZal
' uses it, so quantities already held by the document are only offset once MapArtNapolni has
' filled the map. Deletion gets a separate negative-stock check.
Partial Public Class MaskDevFra
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' The source can be another invoice, a calculation or a general document, depending on the
    ''' chosen type's Dev and Sifra_Za values.
    ''' </summary>
    Private Sub PrevzOdDok()
        Dim wSifOE As String, wSifDok As String, wBroj As String
        Dim TipFin As String, PrevzId As String
        Dim ePod As WTrgP.Greski
        Dim lPos As Boolean

        lPos = False

        ' A document loaded from the base accepts a copy only if none of its rows has an article
        ' code. When ItiDali or the Dozv_PreDok parameter is "D", lPos is set, which later forces
        ' the general-document path.
        If MojDevFra.SostObj = SostDataObj.DefiniranOdBaza Then
            If TekParam.ItiDali = "D" OrElse _
                    TekParam.ZemiStr("Dozv_PreDok").Trim = "D" Then
                Dim i As Integer
                Dim lImaStWS As Boolean
                lImaStWS = False
                If lstStavki.BrojNaRedici > 0 Then
                    ' Grid rows are numbered from 1, and one row with a non-blank sifart is enough
                    ' to refuse the copy.
                    For i = 1 To lstStavki.BrojNaRedici
                        If lstStavki.Pole("sifart", i).Trim <> "" Then
                            lImaStWS = True
                            Exit For
                        End If
                    Next
                End If
                If lImaStWS Then
                    Msg.Por("neprevznovdok")
                    Exit Sub
                End If
                lPos = True
            End If
        ElseIf MojDevFra.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("zapnovdok")
            Exit Sub
        End If

        wSifOE = MojDevFra.Sifra_oe
        wSifDok = MojDevFra.Sifra_dok
        ' The picker is prefilled with the current org unit and document type, and the user enters
        ' the number. Cancelling stops here.
        If Not Izbor.Opcii("prevz-dok", "OrgEd", wSifOE, "OrgEd", 3, _
                    "tipdok", wSifDok, "TipDok", 3, _
                    "prevz-dok-broj", wBroj, 8) Then
            Msg.Por("neizbra")
            Exit Sub
        End If

        Dim mTipDok As New WTrgP.BazaTipDok
        Dim mDevFra As New WTrgP.BazaDevFra
        Dim mDevKalk As New WTrgP.BazaDevKalk
        Dim mDokr As New WTrgP.BazaDokr

        ' If the type cannot be loaded, TipFin stays Nothing, which is not equal to "D", so the
        ' general-document branch runs.
        If mTipDok.Podigni(wSifDok, WTrgP.PodigniOpcii.Postoecki, ePod) Then
            TipFin = mTipDok.Dev
            PrevzId = mTipDok.Sifra_Za
            If lPos Then
                TipFin = "N"        ' prevzemi se nabavka, ja menuvam vo predmet fakturi vo naplatni docs.
            End If
        End If

        ' For example, Dev "D" with Sifra_Za "2" loads a calculation. A Dev "D" type with any
        ' other Sifra_Za loads and copies nothing here, but the grid is still rebuilt below.
        If TipFin = "D" Then
            If PrevzId = "1" Then
                If Not mDevFra.Podigni(wSifOE, wSifDok, wBroj, WTrgP.PodigniOpcii.Postoecki, ePod) Then
                    Msg.Por("deffranepos", UnvFormat.OeDokBroj(wSifOE, wSifDok, wBroj))
                    Exit Sub
                End If
            ElseIf PrevzId = "2" Then
                If Not mDevKalk.Podigni(wSifOE, wBroj, wSifDok, WTrgP.PodigniOpcii.Postoecki, ePod) Then
                    Msg.Por("devkalkinepos", UnvFormat.OeDokBroj(wSifOE, wSifDok, wBroj))
                    Exit Sub
                End If
            End If
        Else
            If Not mDokr.Podigni(wSifOE, wSifDok, wBroj, "", "", WTrgP.PodigniOpcii.Postoecki, ePod) Then
                Msg.Por("doknepos", UnvFormat.OeDokBroj(wSifOE, wSifDok, wBroj))
                Exit Sub
            End If
        End If

        wSifOE = wSifOE.Trim : wSifDok = wSifDok.Trim : wBroj = wBroj.Trim

        If TipFin = "D" Then
            If PrevzId = "1" Then
                MojDevFra.Sifra_Kup = mDevFra.Sifra_Kup
                MojDevFra.KojaVal = mDevFra.KojaVal
                MojDevFra.Rok_Dosp = mDevFra.Rok_Dosp
                MojDevFra.Sifra_Pat = mDevFra.Sifra_Pat
                MojDevFra.TekstPosle = mDevFra.TekstPosle
                MojDevFra.TekstPred = mDevFra.TekstPred
            ElseIf PrevzId = "2" Then
                ' A calculation carries no customer or due days, so those are cleared. Sifra_Pat
                ' and the texts keep their current values.
                MojDevFra.Sifra_Kup = ""
                MojDevFra.KojaVal = mDevKalk.KojaVal
                MojDevFra.Rok_Dosp = 0
            End If
        Else
            MojDevFra.Sifra_Kup = mDokr.Sifra_Kup
            MojDevFra.Rok_Dosp = mDokr.Rok
            MojDevFra.Sifra_Pat = mDokr.Sifra_Pat
            MojDevFra.TekstPosle = mDokr.TekstPosle
            MojDevFra.TekstPred = mDokr.TekstPred
        End If

        ' Items are copied only after the header fields have been set.
        If TipFin = "D" Then
            If PrevzId = "1" Then
                MojDevFra.KopirajOdDrugaFra(mDevFra, True)
            ElseIf PrevzId = "2" Then
                MojDevFra.KopirajOdDrugaKalk(mDevKalk, True)
            End If
        Else
            MojDevFra.KopirajOdNekojDokr(mDokr, True, True)
        End If

        ' The grid is rebuilt from the object before the controls are refilled. Focus then moves
        ' to the customer code.
        StavkiOdPocetok()
        MojDevFra_DodeliOdObj()
        Me.ActiveControl = txtSifKup
    End Sub

    Private Sub VidliviKlient()
        Dim i As Integer, wPoz As Integer
        Dim aKlienti() As String

        ' The client fields stay hidden unless the client list, the org unit and the document type
        ' are all non-empty.
        If VnesKlientVoDokOdOE = "" OrElse txtSifOE.Text = "" OrElse txtSifDok.Text = "" Then
            lblSifKlient.Visible = False
            txtSifKlient.Visible = False
            lblImeKlient.Visible = False
            Exit Sub
        End If

        aKlienti = VnesKlientVoDokOdOE.Split(","c)
        ' The match is exact and nothing is trimmed. With a list of "01,05", org unit "05"
        ' matches, but a list of "01, 05" would not match it.
        wPoz = Array.IndexOf(aKlienti, txtSifOE.Text)
        If wPoz >= 0 Then
            lblSifKlient.Visible = True
            txtSifKlient.Visible = True
            lblImeKlient.Visible = True
        Else
            lblSifKlient.Visible = False
            txtSifKlient.Visible = False
            lblImeKlient.Visible = False
        End If
    End Sub

    Public Sub MapArtNapolni(ByVal Napolni As Boolean, ByVal acStavki() As DevFraStavki, _
            ByVal mZnak As Integer, ByVal wSifOe As String, ByVal wSifZa As String)
        Dim i As Integer, cc As Integer

        ' Each early exit clears the map, so MapArtNetoIzlez then returns 0.
        If Not Napolni Then
            MapArtPrazni()
            Exit Sub
        End If

        If Not TrebaJakaKontrolaMinus(wSifOe, wSifZa) Then
            MapArtPrazni()
            Exit Sub
        End If

        If acStavki Is Nothing Then
            cc = 0
        Else
            cc = acStavki.Length
        End If

        If cc <= 0 Then
            MapArtPrazni()
            Exit Sub
        End If

        ' A fresh table replaces any earlier map, so repeated calls do not accumulate.
        MapArtDok = New System.Collections.Hashtable
        MapArtIma = True
        ' The sign is reduced to ±1. For example, mZnak -5 becomes -1, and an item quantity of 3
        ' is then recorded as -3.
        If mZnak < 0 Then
            mZnak = -1
        Else
            mZnak = 1
        End If

        For i = 0 To cc - 1
            ProvMinusJako.DodajKolic(MapArtDok, acStavki(i).StSifra_Art, mZnak * acStavki(i).StKolic, _
                ProvMinusJako.VoKojaKolic.VoKolicPreth)
        Next

    End Sub

    Private Sub MapArtPrazni()
        MapArtIma = False
        MapArtDok = Nothing
    End Sub

    Private Function MapArtNetoIzlez(ByVal wArt As String) As Decimal
        If Not MapArtIma Then
            Return 0
        End If

        Return ProvMinusJako.MapArtNetoIzlez(wArt, MapArtDok)
    End Function

    Private Function TrebaJakaKontrolaMinus(ByVal wSifOe As String, ByVal wSifZa As String) As Boolean
        Dim bRez As Boolean

        bRez = False

        ' vid IzlNab program ... sre samo za fakturi nabavka
        If wSifZa <> "2" Then
            If TekParam.ZabrMinusFors = "D" Then
                If MojDevFra.BazaDokrVrzana.PreduprNeg = "D" OrElse _
                        MojDevFra.BazaDokrVrzana.PreduprNeg = "Z" Then
                    bRez = True
                End If
            End If
        End If

        Return bRez
    End Function

    Private Function ProvNegZal(ByVal wArt As String, ByVal OdIzlezOdRed As Boolean) As Boolean
        Dim wNet As Decimal, Kolic As Decimal, wSost As Decimal, wZnak As Integer

        ' Documents whose linked sign is negative always pass this check.
        If MojDevFra.BazaDokrVrzana.Znak < 0 Then Return True

        ' AndAlso binds tighter than OrElse. The test is therefore (PreduprNeg is neither "D" nor
        ' "Z") or bTekSmatUsl is "U", and either case passes.
        If MojDevFra.BazaDokrVrzana.PreduprNeg <> "D" AndAlso _
                MojDevFra.BazaDokrVrzana.PreduprNeg <> "Z" OrElse _
                bTekSmatUsl = "U" Then
            Return True
        End If

        Kolic = Konv.TxtVoDec(txtKolic.Text)

        If Kolic <> 0 AndAlso wArt <> "" Then
            wZnak = 1
            If MojDevFra.BazaDokrVrzana.Znak < 0 Then wZnak = -1
            ' The map's value for the article is subtracted from the entered quantity. For
            ' example, entered 10 minus mapped 4 gives 6. If the stock label shows 5, then 6 >
            ' 5.000001 and the row is rejected.
            wNet = (wZnak * Kolic) - MapArtNetoIzlez(wArt)
            wSost = Konv.TxtVoDec(lblTekSost.Text)

            ' The small tolerance keeps an exact match with stock from failing on rounding. A net
            ' value of zero or less never blocks.
            If wNet > 0 AndAlso wNet > wSost + 0.000001 Then
                Beep()
                Msg.Kazi("nedovolna-zaliha")
                Return False
            End If
        End If

        Return True
    End Function

    Protected Overrides Function DrugoProveriPredBrisenje() As Boolean
        Dim lRez As Boolean = True

        If TekParam.ZabrMinusFors = "D" Then
            If MojDevFra.BazaDokrVrzana.PreduprNeg = "D" OrElse _
                MojDevFra.BazaDokrVrzana.PreduprNeg = "Z" Then
                ' This re-checks the whole linked document. Under "D" the user may confirm and
                ' continue, with No as the default answer. Under "Z" a failed check always refuses
                ' deletion.
                lRez = ProvMinusJako.ProvMinusDokr(MojDevFra.BazaDokrVrzana, False, True, True)
                If Not lRez AndAlso MojDevFra.BazaDokrVrzana.PreduprNeg = "D" Then
                    If Msg.Norrelor("prodolzi", DaNe.Ne, True) Then
                        lRez = True
                    End If
                End If
                If Not lRez Then
                    Return False
                End If
            End If
        End If

        Return True
    End Function

End Class
