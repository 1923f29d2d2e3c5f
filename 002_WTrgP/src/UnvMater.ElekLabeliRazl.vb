' Reads price-difference rows from the stored procedure sp_IzvRazlCeni_esl and turns them into
' label records. ElekLabeliRazl checks its two required inputs, maps each filter argument to a
' procedure parameter (an empty string becomes DBNull), and runs a reader on the shared connection
' cn. It then grows the caller's TekstEtiketa array by one element per returned row. The two enums
' and the record structure sit alongside it in the UnvMater class.
Imports System.Data.SqlClient
Partial Public Class UnvMater


    ''' <summary>
    ''' Needs cn to be open before the call, because ExecuteReader is run on it directly. An empty
    ''' SifOrgEd or a blank KojaPromena shows a message and returns before any query, leaving
    ''' KojTekstEtiketa untouched.
    ''' </summary>
    Public Shared Sub ElekLabeliRazl(ByVal SifOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal KojaPromena As String, ByVal ZgNam As ZgolemNamal, ByVal Danok As DaNe, ByVal KolicRazlOdO As DaNe, ByVal OrigDok As String, ByVal OrigBrOd As String, ByVal OrigBrDo As String, ByVal SamoAkcProd As DaNe, ByRef KojTekstEtiketa() As TekstEtiketa)

        Dim sTekst As String
        Dim sazPo As String, sSoDanok As String, sSamoAkcProd As String
        Dim cmd As SqlCommand
        Dim rdr As SqlDataReader
        Dim Proc As String
        Proc = "sp_IzvRazlCeni_esl"


        sazPo = "S"
        sSoDanok = "D"
        sSamoAkcProd = "N"
        sTekst = TekParam.ZemiStr("PecAltIme")

        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd") : Exit Sub
        End If

        If KojaPromena.Trim = "" Then
            MessageBox.Show("Odberete sifra na razlika!") : Exit Sub
        End If


        ' A blank upper article bound collapses the range to the single article ArtikalOd. If both
        ' bounds are empty, both are sent as DBNull.
        If ArtikalDo.Trim = "" Then
            ArtikalDo = ArtikalOd
        End If
        If SamoAkcProd = DaNe.Da Then
            sSamoAkcProd = "D"
        End If

        sazPo = "S"

        ' Zgolemuvanje maps to "Z" and Namaluvanje to "N". ZgolNamal maps to "", which is sent as
        ' DBNull for @ZgolNam. Any other enum value keeps the default "Z".
        Dim sZgOdNam As String = "Z"
        If ZgNam = ZgolemNamal.Namaluvanje Then
            sZgOdNam = "N"
        ElseIf ZgNam = ZgolemNamal.Zgolemuvanje Then
            sZgOdNam = "Z"
        ElseIf ZgNam = ZgolemNamal.ZgolNamal Then
            sZgOdNam = ""
        End If

        ' sSoDanok starts as "D", so any DaNe value other than Ne is sent as "D".
        If Danok = DaNe.Da Then
            sSoDanok = "D"
        ElseIf Danok = DaNe.Ne Then
            sSoDanok = "N"
        End If


        cmd = New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = Proc
            .Parameters.Clear()

            ' @KoiOE is always DBNull, and only the single unit from SifOrgEd is passed.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))

            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            ' If the end date is empty, the start date is reused, so the range is one day; for
            ' example DatOd "X" with DatDo "" sends X as both bounds. Convert.ToDateTime parses
            ' with the current culture and throws FormatException on text it cannot read.
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(If(DatDo <> "", DatDo, DatOd))))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If
            ' sazPo is always "S" at this point, so the Podreduv argument does not affect @Podred.
            .Parameters.Add(New SqlParameter("@Podred", sazPo))
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Razl", KojaPromena))

            If sZgOdNam <> "" Then
                .Parameters.Add(New SqlParameter("@ZgolNam", sZgOdNam))
            Else
                .Parameters.Add(New SqlParameter("@ZgolNam", DBNull.Value))
            End If

            .Parameters.Add(New SqlParameter("@SoDanok", sSoDanok))
            ' @SoStavki is always "D".
            .Parameters.Add(New SqlParameter("@SoStavki", "D"))

            ' The three original-document filters are converted to integers by Konv.ObjVoInt only
            ' when non-empty. Empty ones go as DBNull.
            If OrigDok = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Dok", Konv.ObjVoInt(OrigDok)))
            End If

            If OrigBrOd = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Broj_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Broj_Od", Konv.ObjVoInt(OrigBrOd)))
            End If

            If OrigBrDo = "" Then
                .Parameters.Add(New SqlParameter("@Orig_Broj_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Orig_Broj_Do", Konv.ObjVoInt(OrigBrDo)))
            End If
            .Parameters.Add(New SqlParameter("@SamoAkcProd", sSamoAkcProd))
        End With

        rdr = cmd.ExecuteReader
        Dim Priv As Boolean = True
        Dim i As Integer = 0

        While rdr.Read

            ' The array is resized to length i+1 on every row, so after n rows it holds exactly n
            ' elements. If the procedure returns no rows, the caller's array is left as it was,
            ' including Nothing. If a longer array was passed in, the first ReDim Preserve shrinks
            ' it to one element. Fields this loop does not set keep the values the old element
            ' held.
            If KojTekstEtiketa Is Nothing Then
                ReDim KojTekstEtiketa(i)
            Else
                ReDim Preserve KojTekstEtiketa(i)
            End If


            With KojTekstEtiketa(i)
                ' Only these five fields are filled. The article name is upper-cased and trimmed,
                ' and bCena and bStaraCena take the procedure's KrajnaCena and PocetnaCena.
                .bSif_art = Konv.ObjVoStr(rdr.Item("Sifra_Art")).Trim()

                .bImeart = UCase(Konv.ObjVoStr(rdr.Item("ImeArt"))).Trim()
                .bCena = Konv.ObjVoDouble(rdr.Item("KrajnaCena"))
                .bStaraCena = Konv.ObjVoDouble(rdr.Item("PocetnaCena"))
                .bIDLabela = Konv.ObjVoInt(rdr.Item("IDLabela"))
            End With

            i += 1

        End While
        ' Closing the reader frees cn for the next command, since a connection accepts one open
        ' reader at a time unless multiple active result sets are enabled.
        rdr.Close()
    End Sub

    ''' <summary>
    ''' Integer-backed values 0 to 7. Nikoja = 0 is the value an uninitialised field of this type
    ''' holds.
    ''' </summary>
    Public Enum FiksniCeni As Integer
        Nikoja = 0
        KatalSoa = 1
        DogCena = 2
        MalCena = 3
        GotCena = 4
        SpeCena = 5
        NabCena = 6
        Fakturna = 7
    End Enum

    ''' <summary>
    ''' Integer-backed values 0 to 3. NormalenArtikl = 0 is the default for an uninitialised field.
    ''' </summary>
    Public Enum KolicRabatTip As Integer
        NormalenArtikl = 0
        Artikl_Koj_E_KolicRabat = 1
        Arikl_Zabranet_KolicRabat = 2
        Red_SoDel_Gratis = 3
    End Enum

    ''' <summary>
    ''' A value type, so each array element holds its own copy. String fields default to Nothing and
    ''' numeric fields to 0 until assigned.
    ''' </summary>
    Public Structure TekstEtiketa
        Public bSif_art As String
        Public bImeart As String
        Public bImeArt2 As String
        Public bSif_bar As String
        Public bSif_bar2 As String
        Public bImeObj As String
        Public bCena As Double
        Public bCenaBezDDV As Double
        Public bCenaSoDDV As Double
        Public bCenaPak As Double
        Public bImaKomerc As Double
        Public bImaBroevi As Double
        Public bDDVProc As Double
        Public bDogCena As Double
        Public bMalCena As Double
        Public bGotCena As Double
        Public bSpeCena As Double
        Public bStaraCena As Double
        Public bDeklArt As String
        Public bImePodg As String
        Public bDatRok As String
        Public bEdMera As String
        Public bOrgEd As Integer
        Public bAltImeArt As String
        Public bStaraCenaSoDDV As Double
        Public bStaraCenaBezDDV As Double
        Public bStaraMalCena As Double
        Public bStaraGotCena As Double
        Public bStaraCenaPak As Double
        Public bStaraDogCena As Double
        Public bCena2 As Double
        Public bTezina As Double
        Public bBTezina As Double
        Public bAltIme2 As String
        Public bIme_3 As String
        Public bTekst As String
        Public bIme_4 As String
        Public bRokTraDen As Integer
        Public bVoPDA As String
        Public bLinKup1 As String
        Public bLinKup2 As String
        Public bLinKup3 As String
        Public bLinKup4 As String
        Public bLinKup5 As String
        Public bLinFir1 As String
        Public bLinFir2 As String
        Public bLinFir3 As String
        Public bLinFir4 As String
        Public bLinFir5 As String
        Public bNeto As String
        Public bBruto As String
        Public bBrKutija As String
        Public bSlobTekstArt As String
        Public bIDLabela As Integer
    End Structure

End Class
