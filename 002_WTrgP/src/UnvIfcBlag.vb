' Saves one BazaKasStav entry for a given order code and number. The entry carries an amount in a
' given currency plus its value converted at the given rate, and the order can first be created
' through SrvGlk.KreirajNalog. The saved entry number goes back to the caller through
' Zapisana_BrKasa, and PecKasovDokument can then take it as BrKasa to print that document a set
' number of times. Save and print errors are reported in message boxes rather than thrown.
Imports System.Data.SqlClient


Public Class UnvIfcBlag
    Public Shared Function DodajKasaPrimiIsplatiDev(ByVal DaliDaOtvoriNalogAkoNema As Boolean, ByVal SifNal As String, ByVal BrNal As String, ByVal Kasa_P_I As String, ByVal Iznos As Decimal, ByVal SifVal As String, ByVal Kurs As Decimal, ByVal Kto As String, ByVal SifKup As String, _
                                      ByVal SifOE As String, ByVal DatumDok As Date, ByVal DokrId As Integer, ByVal Opis As String, ByVal Opis2 As String, ByRef Zapisana_BrKasa As String, ByVal wDaliDev As String) As Boolean
        Dim g As Greski
        Dim rez As Integer

        If DaliDaOtvoriNalogAkoNema Then
            Dim Rez1 As SrvGlk.RezAzStavkaGlk = SrvGlk.KreirajNalog(SifNal, BrNal, DatumDok, False)
            If Rez1 = SrvGlk.RezAzStavkaGlk.Zacuvano Then
                'Moze da prodolzi
            End If
        End If

        Dim KasaSt As New BazaKasStav
        Dim uspeh As Boolean = False

        KasaSt.Odnovo()

        KasaSt.ForsNov = True
        KasaSt.Sifra_Nal = SifNal
        ' Convert.ToInt32 throws for a non-numeric BrNal, and because this runs outside the Try
        ' the exception reaches the caller before anything is saved.
        KasaSt.Broj_Nal_BezProv = Convert.ToInt32(BrNal)
        KasaSt.P_I = Kasa_P_I

        'Add na kasa
        rez = TxtVoInt(KasaSt.SledenBroj)
        KasaSt.Broj_dok = rez.ToString

        KasaSt.ForsNov = True

        KasaSt.Broj_Nal_BezProv = Convert.ToInt32(BrNal)

        KasaSt.Sifra_Oe_Opc = SifOE
        KasaSt.Datum_Dok = DatumDok
        KasaSt.Opis = Opis
        KasaSt.Opis2 = Opis2
        KasaSt.Kto = Kto

        KasaSt.IznosDev = Iznos
        ' The converted amount is rounded to two decimals, e.g. 10 * 61.53456 = 615.3456 gives
        ' 615.35.
        KasaSt.DenIznosOdDev = System.Math.Round(Iznos * Kurs, 2)

        KasaSt.Dali_Dev = wDaliDev
        KasaSt.KojaVal = SifVal
        KasaSt.Kurs = Kurs
        KasaSt.Sifra_Kup = SifKup

        KasaSt.ProveriFinDok = True

        KasaSt.PodigniOtvStavki(cn)
        KasaSt.DokrId = DokrId

        Try
            uspeh = KasaSt.Zacuvaj(g)
            ' On a False result the message carried by g is shown, and Zapisana_BrKasa keeps its
            ' incoming value.
            If uspeh = False Then
                MsgBox(g.Poraka)
            Else : Zapisana_BrKasa = KasaSt.Broj_dok
            End If
        Catch Exc As Exception
            MsgBox(Exc.Message)

        End Try


        Return uspeh
    End Function
    Public Shared Sub PecKasovDokument(ByVal SifNal As String, ByVal BrKasa As String, ByVal K_PI As String, ByVal KolkuKasi As Integer)
        Application.DoEvents()
        ' Prints KolkuKasi copies, so a count of zero or less prints nothing.
        For i As Integer = 1 To KolkuKasi
            Try
                IzvFin.KasaPrimi("P", SifNal, BrKasa, BrKasa, K_PI, DaNe.Ne, "", 1, "")
            Catch ex As ArithmeticException
                ' After an ArithmeticException the same print call is tried once more; if that
                ' second call throws, the exception leaves the loop and the method, because a
                ' sibling Catch does not cover code inside this Catch block.
                IzvFin.KasaPrimi("P", SifNal, BrKasa, BrKasa, K_PI, DaNe.Ne, "", 1, "")
            Catch Exc As Exception
                ' Any other failure shows a message and stops printing the remaining copies.
                MsgBox(Exc.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                Exit For
            End Try
        Next
    End Sub

End Class
