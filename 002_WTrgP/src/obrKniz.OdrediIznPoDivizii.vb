' Splits one posting amount across divisions and writes the parts into row IndexGst of the
' two-dimensional wZaGstAnDiv grid. NajdiDivPoArt runs a stored procedure for a material document
' and fills two arrays by reference: one entry per returned row, carrying POsn and division, and
' one summed entry per distinct division. These arrays have the shape that OdrediIznPoDivizii
' takes as wVredPOsnDiv and wVredDiv. OdrediIznPoDivOdRaspr instead splits an amount by the
' quantity shares of distribution rows. Both splitting methods put each part into Dolzi or
' Pobaruva according to MAvtKont.DP, then push any rounding remainder onto column 0 so the parts
' add up to the target.
Imports System.Data.SqlClient
Partial Public Class obrKniz
    Inherits ObrOpst

    ''' <summary>
    ''' Fills row IndexGst of wZaGstAnDiv with one column per selected division, taking each amount
    ''' from NajdiIznosPoArt, and returns True on every path. The grid's second dimension must hold
    ''' at least as many columns as there are selected entries.
    ''' </summary>
    Private Shared Function OdrediIznPoDivizii(ByRef wZaGstAnDiv(,) As ZaGstAnDiv, _
        ByVal GStPosleden As GStavki, _
        ByVal IndexGst As Integer, _
        ByVal MAvtKont As AvtKontOE, _
        ByVal TekMatDok As MatDokumenti, _
        ByVal TekNalog As Knizi, _
        ByVal wVredPOsnDiv() As VredOdDok, _
        ByVal wVredDiv() As VredOdDok, ByVal Zaokr As String) As Boolean
        Dim tDiv As Integer
        Dim Iznos As Decimal
        Dim ZbirIznosDiv As Decimal
        Dim TekstAnalitika As String = ""
        Dim TekstAnalitika_Uslov As String = ""
        Dim wVredOdDok() As VredOdDok
        Dim DDVbroj As Integer
        Dim iznG As Decimal
        Dim WDolzi_Pobaruva As Decimal
        Dim br As Integer

        DDVbroj = -1 'Ova se odnesuvaa na iznosite ako nema definirano Za fiski iz.

        iznG = 0

        ' The target total is read from the same side of GStPosleden that the rule posts to, so
        ' the remainder step below compares like with like.
        If MAvtKont.DP = "D" Then
            iznG = GStPosleden.Dolzi
        Else
            iznG = GStPosleden.Pobaruva
        End If

        ' When the rule has a POsn, only entries of wVredPOsnDiv with that POsn are kept. ReDim to
        ' -1 starts an empty array, so if nothing matches the loop below does not run and the row
        ' stays untouched. Without a POsn, a copy of the per-division totals is used.
        If MAvtKont.POsn > 0 Then
            br = -1
            ReDim wVredOdDok(br)
            For tDiv = 0 To UBound(wVredPOsnDiv)
                If wVredPOsnDiv(tDiv).POsn = MAvtKont.POsn Then
                    br += 1
                    ReDim Preserve wVredOdDok(br)
                    wVredOdDok(br) = wVredPOsnDiv(tDiv)
                End If
            Next
        Else
            ReDim wVredOdDok(UBound(wVredDiv))
            Array.Copy(wVredDiv, wVredOdDok, UBound(wVredDiv) + 1)
        End If

        'Оваа FOR треба да биде на дивизии проценти од вредности за дивизии

        For tDiv = 0 To UBound(wVredOdDok)

            ' A KojIznos ending in "fin-iznos" is replaced with "dok-zadolz" before the amount is
            ' looked up.
            If MAvtKont.KojIznos.EndsWith("fin-iznos") Then MAvtKont.KojIznos = "dok-zadolz"

            'Ако е за растурање по дивизии
            NajdiIznosPoArt(Iznos, TekstAnalitika_Uslov, WDolzi_Pobaruva, TekstAnalitika, MAvtKont, wVredOdDok(tDiv), wVredOdDok, TekMatDok, TekNalog, Zaokr)

            ' Iznos, as left by NajdiIznosPoArt for the current entry, is added to the running sum
            ' that the remainder check compares against iznG.
            ZbirIznosDiv += Iznos

            With wZaGstAnDiv(IndexGst, tDiv)
                .Sifra_Div = wVredOdDok(tDiv).Sifra_Div
                If MAvtKont.DP = "D" Then
                    .Dolzi = Iznos
                    .Pobaruva = 0
                Else
                    .Dolzi = 0
                    .Pobaruva = Iznos
                End If
            End With
        Next

        ' Example: iznG 100.00 split over three divisions at 33.33 each sums to 99.99, so 0.01 is
        ' added to column 0, making it 33.34. A zero sum means nothing was spread, so no remainder
        ' is forced onto column 0.
        If ZbirIznosDiv <> iznG AndAlso ZbirIznosDiv <> 0 AndAlso tDiv > -1 Then
            If MAvtKont.DP = "D" Then
                wZaGstAnDiv(IndexGst, 0).Dolzi = wZaGstAnDiv(IndexGst, 0).Dolzi + (iznG - ZbirIznosDiv)
            Else
                wZaGstAnDiv(IndexGst, 0).Pobaruva = wZaGstAnDiv(IndexGst, 0).Pobaruva + (iznG - ZbirIznosDiv)
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Splits wIznos over the distribution rows in proportion to Kolicina / wVkKol. Each row's
    ''' division and Sifra_TrosM go into the column with the same index as the row, so the grid must
    ''' have at least UBound(wVred_DokRaspr) + 1 columns.
    ''' </summary>
    Private Shared Function OdrediIznPoDivOdRaspr(ByRef wZaGstAnDiv(,) As ZaGstAnDiv, _
        ByVal IndexGst As Integer, _
        ByVal MAvtKont As AvtKontOE, _
        ByVal wVred_DokRaspr() As BazaDokr.DokRasprStav, _
        ByVal wIznos As Decimal, _
        ByVal wVkKol As Decimal) As Boolean

        Dim i As Integer
        Dim Iznos As Decimal
        Dim ZbirIznos As Decimal = 0

        Dim DDVbroj As Integer

        DDVbroj = -1 'Ова се однесува на износите ако нема дефинирано за фискални износи.

        ' A zero total quantity would cause a division by zero, so the method returns early and
        ' leaves the row as it was.
        If wVkKol = 0 Then Return True

        'Стигнавме до растурањето по дивизии = растурањето по распоред. 
        For i = 0 To UBound(wVred_DokRaspr)

            ' Math.Round on a Decimal to two places rounds midpoints to even. Example: quantities
            ' 1, 1 and 1 with wVkKol 3 and wIznos 100 give 33.33 each.
            Iznos = Math.Round(wVred_DokRaspr(i).Kolicina / wVkKol * wIznos, 2)

            ZbirIznos += Iznos

            With wZaGstAnDiv(IndexGst, i)
                .Sifra_Div = wVred_DokRaspr(i).Sifra_Div
                .Sifra_TrosM = wVred_DokRaspr(i).Sifra_TrosM
                If MAvtKont.DP = "D" Then
                    .Dolzi = Iznos
                    .Pobaruva = 0
                Else
                    .Dolzi = 0
                    .Pobaruva = Iznos
                End If
            End With

        Next

        ' In the example above the sum is 99.99, so 0.01 goes onto column 0, making it 33.34.
        If ZbirIznos <> wIznos AndAlso ZbirIznos <> 0 AndAlso i > -1 Then
            If MAvtKont.DP = "D" Then
                wZaGstAnDiv(IndexGst, 0).Dolzi = wZaGstAnDiv(IndexGst, 0).Dolzi + (wIznos - ZbirIznos)
            Else
                wZaGstAnDiv(IndexGst, 0).Pobaruva = wZaGstAnDiv(IndexGst, 0).Pobaruva + (wIznos - ZbirIznos)
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shows the message and returns False after a database error. Also returns False when any
    ''' division total has no division code. Otherwise returns True with both arrays filled.
    ''' </summary>
    Private Shared Function NajdiDivPoArt( _
        ByVal TekMatDok As MatDokumenti, _
        ByVal wImaDanok As String, ByVal OdZbiren As Boolean, _
        ByRef wVredPOsnDiv() As VredOdDok, ByRef wVredDiv() As VredOdDok) As Boolean

        Dim q As SqlDataReader
        Dim comm As SqlCommand
        Dim MaxPOsn As Integer = -1
        Dim MaxSifdiv As Integer = -1
        Dim wImaDivVoEvidOsnSredSt As Boolean = False
        Dim i As Integer

        comm = New SqlCommand

        Try

            ' Both ByRef arrays are reset to empty, so results from an earlier call never carry
            ' over.
            ReDim wVredPOsnDiv(MaxPOsn)
            ReDim wVredDiv(MaxSifdiv)

            With comm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                ' The consolidated variant passes the same DokrID value, under @DokrZbID, to a
                ' different stored procedure.
                If OdZbiren Then
                    .CommandText = "sp_IznPoTarPoDokZbPoDivOdArt"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DokrZbID", TekMatDok.DokrID))
                Else
                    .CommandText = "sp_IznPoTarPoDokPoDivOdArt"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DokrID", TekMatDok.DokrID))
                End If
                .Parameters.Add(New SqlParameter("@ImaDanok", wImaDanok))
                q = .ExecuteReader
            End With

            With q
                While .Read

                    ' Each returned row becomes a new entry in wVredPOsnDiv; rows are not merged
                    ' here even when POsn and division repeat.
                    MaxPOsn += 1
                    ReDim Preserve wVredPOsnDiv(MaxPOsn)
                    wVredPOsnDiv(MaxPOsn).POsn = Konv.ObjVoDec(!POsn)
                    wVredPOsnDiv(MaxPOsn).Sifra_Div = Konv.ObjVoStr(!Sifra_Div)

                    wVredPOsnDiv(MaxPOsn).Dok_NetoBezDDV += Konv.ObjVoDec(!Dok_NetoBezDDV)
                    wVredPOsnDiv(MaxPOsn).Dok_DDV += Konv.ObjVoDec(!Dok_DDV)
                    wVredPOsnDiv(MaxPOsn).Mag_Nab += Konv.ObjVoDec(!Mag_Nab)
                    wVredPOsnDiv(MaxPOsn).Mag_DDV += Konv.ObjVoDec(!Mag_DDV)
                    wVredPOsnDiv(MaxPOsn).Mag_Neto += Konv.ObjVoDec(!Mag_Neto)
                    wVredPOsnDiv(MaxPOsn).Mag_SoDDV += Konv.ObjVoDec(!Mag_SoDDV)
                    wVredPOsnDiv(MaxPOsn).Dok_Rabat += Konv.ObjVoDec(!Dok_Rabat)
                    wVredPOsnDiv(MaxPOsn).DokNeto_PredRabat += Konv.ObjVoDec(!DokNeto_PredRabat)

                    ' The derived differences depend on sVlIzl. Example with Mag_Neto 120, Mag_Nab
                    ' 100 and Dok_NetoBezDDV 110: for "V", Mag_NetoRazl is 10 and Mag_NetoRazlNab
                    ' is 20; otherwise Mag_NetoRazl is 20 and Mag_NetoRazlNab is 10.
                    If TekMatDok.sVlIzl = "V" Then
                        wVredPOsnDiv(MaxPOsn).Mag_NetoRazl += wVredPOsnDiv(MaxPOsn).Mag_Neto - wVredPOsnDiv(MaxPOsn).Dok_NetoBezDDV
                        wVredPOsnDiv(MaxPOsn).Mag_NetoRazlNab += wVredPOsnDiv(MaxPOsn).Mag_Neto - wVredPOsnDiv(MaxPOsn).Mag_Nab
                    Else
                        wVredPOsnDiv(MaxPOsn).Mag_NetoRazl += wVredPOsnDiv(MaxPOsn).Mag_Neto - wVredPOsnDiv(MaxPOsn).Mag_Nab
                        wVredPOsnDiv(MaxPOsn).Mag_NetoRazlNab += wVredPOsnDiv(MaxPOsn).Dok_NetoBezDDV - wVredPOsnDiv(MaxPOsn).Mag_Nab
                        ' DokDDV_Malo is read only outside "V", and only when wImaDanok is "N".
                        If wImaDanok = "N" Then
                            wVredPOsnDiv(MaxPOsn).DokDDV_Malo += Konv.ObjVoDec(q!DokDDV_Malo)
                        End If
                    End If

                    ' With the same numbers, Mag_RazlDokMag is -10 and Mag_Minus_Nab is 20
                    ' whatever sVlIzl is.
                    wVredPOsnDiv(MaxPOsn).Mag_RazlDokMag += wVredPOsnDiv(MaxPOsn).Dok_NetoBezDDV - wVredPOsnDiv(MaxPOsn).Mag_Neto
                    wVredPOsnDiv(MaxPOsn).Mag_Minus_Nab += wVredPOsnDiv(MaxPOsn).Mag_Neto - wVredPOsnDiv(MaxPOsn).Mag_Nab

                    wImaDivVoEvidOsnSredSt = False
                    ' Linear search for the row's division. If found, Exit For leaves i on it. If
                    ' not found, the loop ends with i = MaxSifdiv + 1, which after the append
                    ' below is exactly the new entry's index, so the sums that follow use i
                    ' correctly in both cases.
                    For i = 0 To MaxSifdiv
                        If wVredDiv(i).Sifra_Div = wVredPOsnDiv(MaxPOsn).Sifra_Div Then
                            wImaDivVoEvidOsnSredSt = True
                            Exit For
                        End If
                    Next

                    If wImaDivVoEvidOsnSredSt = False Then
                        MaxSifdiv += 1
                        ReDim Preserve wVredDiv(MaxSifdiv)
                        wVredDiv(MaxSifdiv).Sifra_Div = wVredPOsnDiv(MaxPOsn).Sifra_Div
                    End If
                    ' As a result, wVredDiv keeps one entry per distinct division, in the order
                    ' each division first appears, holding the sums of all its rows.
                    wVredDiv(i).Dok_NetoBezDDV += wVredPOsnDiv(MaxPOsn).Dok_NetoBezDDV
                    wVredDiv(i).Dok_DDV += wVredPOsnDiv(MaxPOsn).Dok_DDV
                    wVredDiv(i).Mag_Nab += wVredPOsnDiv(MaxPOsn).Mag_Nab
                    wVredDiv(i).Mag_DDV += wVredPOsnDiv(MaxPOsn).Mag_DDV
                    wVredDiv(i).Mag_Neto += wVredPOsnDiv(MaxPOsn).Mag_Neto
                    wVredDiv(i).Mag_SoDDV += wVredPOsnDiv(MaxPOsn).Mag_SoDDV
                    wVredDiv(i).Dok_Rabat += wVredPOsnDiv(MaxPOsn).Dok_Rabat
                    wVredDiv(i).DokNeto_PredRabat += wVredPOsnDiv(MaxPOsn).DokNeto_PredRabat
                    wVredDiv(i).Mag_NetoRazl += wVredPOsnDiv(MaxPOsn).Mag_NetoRazl
                    wVredDiv(i).Mag_NetoRazlNab += wVredPOsnDiv(MaxPOsn).Mag_NetoRazlNab
                    wVredDiv(i).DokDDV_Malo += wVredPOsnDiv(MaxPOsn).DokDDV_Malo
                    wVredDiv(i).Mag_RazlDokMag += wVredPOsnDiv(MaxPOsn).Mag_RazlDokMag
                    wVredDiv(i).Mag_Minus_Nab += wVredPOsnDiv(MaxPOsn).Mag_Minus_Nab
                End While
                .Close()
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' q is still Nothing if the failure came before ExecuteReader; the inner Try swallows
            ' the error raised by closing it.
            Try
                q.Close()
            Catch ex2 As Exception

            End Try
            Return False
        End Try

        'Проверуваме дали има дефинирано Дивизии
        For i = 0 To UBound(wVredDiv)
            ' In VB, comparing with "" also matches Nothing, so a missing code is caught too. The
            ' document's sOEDok and sBrDok are passed to the message.
            If wVredDiv(i).Sifra_Div = "" Then
                Msg.Por("imaartbezdiv", UnvFormat.OeDokBroj(TekMatDok.sOEDok, "", TekMatDok.sBrDok))
                Return False
            End If
        Next


        Return True

    End Function

End Class
