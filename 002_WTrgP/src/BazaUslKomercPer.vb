' Loads and saves a list of condition rows (per-article discount, price and payment-term values)
' for one key made of VlIzl, customer type, customer code and start date, using stored procedures
' only. PodigniPoBaranje fills the bStavUslKomerc array from sp_PodigniUsl_Komerc_Per. The
' DodatnoNov and DodatnoIzm overrides write each row marked Cepnat = "D", and DodatnoBrisi deletes
' each row. Every call builds its key parameters with ParamKluc, so the b* key fields must hold
' the right key before a save or delete. VnesiRok, Periodicen and the Datum_Do setter change what
' is deleted and which end date is written.
Imports System.Data.SqlClient

Public Class BazaUslKomercPer
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    ''' <summary>
    ''' b* fields hold the current key. PodigniPoBaranje and Smesti fill them, and ParamKluc sends
    ''' them. bVnesiRok = "D" switches saving to a delete-then-insert mode for each article.
    ''' </summary>
    Private bVlIzl, bTip_Sif_Kup, bSif_Kup_Gen, bTip_Sif_Art, bSif_Art_Gen, bVnesiRok As String
    Private bDatOd, bDatDo As Date
    Private bTrebaDatDo As Boolean

    ''' <summary>
    ''' Key values stored by the Podigni overload. Only ParamKluc_OdParam reads them; the b* key
    ''' fields do not.
    ''' </summary>
    Private pVlIzl, pTip_Sif_Kup, pSif_Kup_Gen, pTip_Sif_Art, pSif_Art_Gen As String
    Private pDatOd As Date

    Private bStavUslKomerc() As StavkiUslKomerc
    ''' <summary>
    ''' "D" makes Smesti also read Datum_Do from the reader. Any other value leaves bDatDo untouched
    ''' there.
    ''' </summary>
    Private bPeriodicen As String = "N"

    Public Overrides Function InternoIme() As String
        InternoIme = "Usl_Komerc_Per"
    End Function

    Protected Overrides Sub KlucReset()
        bVlIzl = ""
        bTip_Sif_Kup = ""
        bSif_Kup_Gen = ""
        bTip_Sif_Art = ""
        bSif_Art_Gen = ""
        bVnesiRok = ""
        ' The start date resets to today, not to an empty date, so a reset key still carries a
        ' usable @Datum_Od.
        bDatOd = Date.Today
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
    End Sub

    Public Overrides Sub DrugoReset()
        ' Clearing the rows makes DodatnoBrisi and CistoDodatnoNov do nothing until rows are
        ' loaded or assigned again.
        bStavUslKomerc = Nothing
        bTrebaDatDo = False
        bDatDo = Date.Today
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Unlike ParamNov and ParamIzm, this one also clears the parameters, so no key
            ' parameters go with this command.
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            ' Only the key parameters are added. DaliDokrId has no effect.
            ParamKluc(MojCmd)

        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
        ' Insert and update share one path: both write the marked rows through CistoDodatnoNov.
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        ' Runs one delete for each loaded row, not only for marked ones. The command and its
        ' parameters are rebuilt on every pass, because ParamKluc clears what the previous row
        ' added.
        If bStavUslKomerc Is Nothing = False Then
            Dim i As Integer
            For i = 0 To UBound(bStavUslKomerc)
                With MojCmd
                    .CommandText = "sp_BrisiUsl_Komerc_Per"
                    ParamKluc(MojCmd)
                    ' A row with a blank article type falls back to the object's bTip_Sif_Art. The
                    ' save loop uses the same rule.
                    If bStavUslKomerc(i).Tip_Sif_Art.Trim <> "" Then
                        .Parameters.Add(New SqlParameter("@Tip_Sif_Art", bStavUslKomerc(i).Tip_Sif_Art))
                    Else
                        .Parameters.Add(New SqlParameter("@Tip_Sif_Art", bTip_Sif_Art))
                    End If
                    .Parameters.Add(New SqlParameter("@Sif_Art_Gen", bStavUslKomerc(i).SifArtGen))
                    .Parameters.Add(New SqlParameter("@Datum_Do", IIf(bPeriodicen = "D", DBNull.Value, DBNull.Value)))
                    .ExecuteNonQuery()
                End With
            Next
        End If
        Return True
    End Function

    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        ' With no rows there is nothing to write, and the save is reported as successful.
        If bStavUslKomerc Is Nothing Then Return True

        Dim i, j, Vkupno As Integer
        Dim SifArtGen(), Tip_Sif_Art() As String

        ' In VnesiRok mode, first collect the (SifArtGen, Tip_Sif_Art) pair of every marked row
        ' into arrays sized for all rows. j counts the pairs found.
        If bVnesiRok = "D" Then
            Vkupno = UBound(bStavUslKomerc)
            ReDim SifArtGen(Vkupno), Tip_Sif_Art(Vkupno)
            j = -1
            For i = 0 To UBound(bStavUslKomerc)
                If bStavUslKomerc(i).Cepnat = "D" Then
                    j += 1
                    SifArtGen(j) = bStavUslKomerc(i).SifArtGen
                    Tip_Sif_Art(j) = bStavUslKomerc(i).Tip_Sif_Art
                End If
            Next
            ' Trim the arrays to the pairs found. With no marked rows, j stays -1, the arrays
            ' become empty and both later loops skip.
            Vkupno = j
            ReDim Preserve SifArtGen(Vkupno), Tip_Sif_Art(Vkupno)
            ' Any row sharing a pair with a marked row is marked too, so every row of that article
            ' is rewritten after the delete. Example: rows 0 and 3 both hold article "A"/"17" and
            ' only row 0 is marked; row 3 becomes marked as well.
            For j = 0 To Vkupno
                For i = 0 To UBound(bStavUslKomerc)
                    If bStavUslKomerc(i).SifArtGen = SifArtGen(j) AndAlso bStavUslKomerc(i).Tip_Sif_Art = Tip_Sif_Art(j) Then
                        bStavUslKomerc(i).Cepnat = "D"
                    End If
                Next
            Next
        End If

        With MojCmd
            If bVnesiRok = "D" Then
                ' Deletes the stored rows of each collected article once before the inserts below.
                ' A duplicate pair in the arrays just repeats the same delete.
                For j = 0 To Vkupno
                    .CommandText = "sp_BrisiUsl_Komerc_Per_Rok"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Tip_Sif_Art", Tip_Sif_Art(j)))
                    .Parameters.Add(New SqlParameter("@Sif_Art_Gen", SifArtGen(j)))
                    .Parameters.Add(New SqlParameter("@Datum_Do", IIf(bPeriodicen = "D", DBNull.Value, DBNull.Value)))
                    .ExecuteNonQuery()
                Next
            End If
            For i = 0 To UBound(bStavUslKomerc)
                If bStavUslKomerc(i).Cepnat = "D" Then
                    ' In VnesiRok mode, a marked row with a negative Rok_Dosp is deleted above but
                    ' not inserted again, so it drops out of the table. Outside that mode, every
                    ' marked row is saved.
                    If bVnesiRok <> "D" OrElse bStavUslKomerc(i).Rok_Dosp >= 0 Then
                        .CommandText = "sp_ZacuvajUsl_Komerc_Per"
                        ParamKluc(MojCmd)
                        If bStavUslKomerc(i).Tip_Sif_Art.Trim <> "" Then
                            .Parameters.Add(New SqlParameter("@Tip_Sif_Art", bStavUslKomerc(i).Tip_Sif_Art))
                        Else
                            .Parameters.Add(New SqlParameter("@Tip_Sif_Art", bTip_Sif_Art))
                        End If
                        .Parameters.Add(New SqlParameter("@Sif_Art_Gen", bStavUslKomerc(i).SifArtGen))
                        .Parameters.Add(New SqlParameter("@Rok_Dosp", bStavUslKomerc(i).Rok_Dosp))
                        ' IIf evaluates both branches, and the chosen value is boxed as Object.
                        ' The end date goes out only after Datum_Do has been set.
                        .Parameters.Add(New SqlParameter("@Datum_Do", IIf(bTrebaDatDo, bDatDo, DBNull.Value)))
                        .Parameters.Add(New SqlParameter("@Uces", bStavUslKomerc(i).Uces))
                        .Parameters.Add(New SqlParameter("@Dod_Uces", bStavUslKomerc(i).DodUces))
                        .Parameters.Add(New SqlParameter("@Cena", bStavUslKomerc(i).Cena))
                        .Parameters.Add(New SqlParameter("@MalCena", bStavUslKomerc(i).MalCena))
                        .Parameters.Add(New SqlParameter("@DanCena", bStavUslKomerc(i).DanCena))
                        .Parameters.Add(New SqlParameter("@DanMalCena", bStavUslKomerc(i).DanMalCena))
                        .ExecuteNonQuery()
                    End If
                End If
            Next
        End With
        Return True
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Clearing first lets the same command be reused in loops. Without it, each pass would
            ' add a second copy of @VlIzl and the others.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@VlIzl", bVlIzl))
            .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", bTip_Sif_Kup))
            .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", bSif_Kup_Gen))
            .Parameters.Add(New SqlParameter("@Datum_Od", bDatOd))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@VlIzl", pVlIzl))
            .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", pTip_Sif_Kup))
            .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", pSif_Kup_Gen))
            .Parameters.Add(New SqlParameter("@Datum_Od", pDatOd))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim DaliGreska As Boolean = False
        Dim GPoraka, NevnesenoStr, PoleStr As String
        ' Both texts come from the resource helper. They are used only to build the message for a
        ' missing field.
        NevnesenoStr = resTek.GetStrRob("nevneseno")
        PoleStr = resTek.GetStrRob("pole")
        GPoraka = ""

        ' An undefined object fails at once with a fixed message.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If GPoraka <> "" Then
            NasaGreska.Poraka = NevnesenoStr & PoleStr & GPoraka
            Return False
        ElseIf NasaGreska.Poraka <> "" Then
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub DodatnoRaise()
    End Sub

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim StrErr As String
        Try
            ' Key columns are read only when DaliSifra is True, and each string is trimmed.
            ' Datum_Od must be convertible to a date, or the exception goes to the message box.
            If DaliSifra Then
                bVlIzl = Konv.ObjVoStr(sqlRead.Item("VlIzl")).Trim
                bTip_Sif_Kup = Konv.ObjVoStr(sqlRead.Item("Tip_Sif_Kup")).Trim
                bSif_Kup_Gen = Konv.ObjVoStr(sqlRead.Item("Sif_Kup_Gen")).Trim
                bTip_Sif_Art = Konv.ObjVoStr(sqlRead.Item("Tip_Sif_Art")).Trim
                bSif_Art_Gen = Konv.ObjVoStr(sqlRead.Item("Sif_Art_Gen")).Trim
                bDatOd = Convert.ToDateTime(sqlRead.Item("Datum_Od"))
                If bPeriodicen = "D" Then bDatDo = Konv.ObjVoDate(sqlRead.Item("Datum_Do"))
            End If


        Catch ex As Exception
            ' The error is shown to the user and swallowed, so the caller sees no exception and
            ' the fields read so far stay set.
            StrErr = "Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString
            MsgBox(StrErr)
        End Try
    End Sub

    Public Sub PodigniPoBaranje(ByVal cnTek As SqlConnection, ByVal wVlIzl As String, ByVal wTip_Sif_Kup As String, ByVal wSif_Kup_Gen As String, ByVal wTip_Sif_Art As String, ByVal wDatOd As Date, ByVal wZemiOdPrethCen As String, ByVal wSifPodg As String, ByVal wSifGr As String, ByVal wBrend As String, ByVal wGrOrg_ZaZal As String, ByVal wZemiSamoArt As String, ByVal wOstanati As String, ByVal SoReset As Boolean, ByVal bDodeli As Boolean, ByVal SamoZaKup As Boolean)

        Dim OdBrojStaro, DoBrojNov As Integer

        Dim cmd As New SqlCommand
        ' With SoReset the list starts empty, with room for 21 rows (indices 0 to 20). Without it,
        ' new rows go after the existing ones, so bStavUslKomerc must not be Nothing or UBound
        ' throws. Example: 5 existing rows give OdBrojStaro = 4 and room up to index 24.
        If SoReset Then
            OdBrojStaro = -1
            DoBrojNov = 20
            ReDim bStavUslKomerc(DoBrojNov)
        Else
            OdBrojStaro = UBound(bStavUslKomerc)
            DoBrojNov = OdBrojStaro + 20
            ReDim Preserve bStavUslKomerc(DoBrojNov)
        End If


        ' The request values become the object's key, so a later save or delete uses this key.
        bVlIzl = wVlIzl
        bTip_Sif_Kup = wTip_Sif_Kup
        bSif_Kup_Gen = wSif_Kup_Gen
        bTip_Sif_Art = wTip_Sif_Art
        bDatOd = wDatOd

        With cmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniUsl_Komerc_Per"
            ParamKluc(cmd)
            .Parameters.Add(New SqlParameter("@Tip_Sif_Art", wTip_Sif_Art))
            .Parameters.Add(New SqlParameter("@ZemiOdPrethCen", wZemiOdPrethCen))
            .Parameters.Add(New SqlParameter("@DajSamoArt", wZemiSamoArt))
            .Parameters.Add(New SqlParameter("@Ostanati", wOstanati))
            ' The group, subgroup, brand and stock filters are sent only for article type "A". An
            ' empty filter string goes out as a database null.
            If bTip_Sif_Art = "A" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg_ZaZal", IIf(wGrOrg_ZaZal = "", DBNull.Value, wGrOrg_ZaZal)))
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(wSifPodg = "", DBNull.Value, wSifPodg)))
                .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(wSifGr = "", DBNull.Value, wSifGr)))
                .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(wBrend = "", DBNull.Value, wBrend)))
            End If
            If SamoZaKup Then .Parameters.Add(New SqlParameter("@SamoZaDadKup", "D"))
        End With
        Dim myReader As SqlDataReader
        myReader = cmd.ExecuteReader
        Dim bb As Integer
        ' OdBrojStaro is the index of the last filled row. When a row would go past the capacity,
        ' the array grows by 100 slots at once instead of one slot per row.
        While myReader.Read
            OdBrojStaro += 1
            If OdBrojStaro > DoBrojNov Then
                DoBrojNov += 100
                ReDim Preserve bStavUslKomerc(DoBrojNov)
            End If
            bb = OdBrojStaro
            ' Every row gets the requested article type, not a value from the result set.
            bStavUslKomerc(bb).Tip_Sif_Art = wTip_Sif_Art
            bStavUslKomerc(bb).SifArtGen = Konv.ObjVoStr(myReader.Item("Sif_Art_Gen"))
            bStavUslKomerc(bb).ImeArtGen = Konv.ObjVoStr(myReader.Item("ImeArt"))
            bStavUslKomerc(bb).Rok_Dosp = Konv.ObjVoInt(myReader.Item("Rok_Dosp"))
            bStavUslKomerc(bb).DatDo = Konv.ObjVoDate(myReader.Item("Datum_Do"))
            ' bDatDo ends up as the Datum_Do of the last row read, or keeps its old value when no
            ' rows come back.
            bDatDo = bStavUslKomerc(bb).DatDo
            bStavUslKomerc(bb).Uces = Konv.ObjVoDec(myReader.Item("Uces"))
            bStavUslKomerc(bb).DodUces = Konv.ObjVoDec(myReader.Item("Dod_Uces"))
            bStavUslKomerc(bb).Cena = Konv.ObjVoDec(myReader.Item("Cena"))
            bStavUslKomerc(bb).MalCena = Konv.ObjVoDec(myReader.Item("MalCena"))
            bStavUslKomerc(bb).Marza = Konv.ObjVoDec(myReader.Item("Proc_Marza"))
            bStavUslKomerc(bb).DanCena = Konv.ObjVoStr(myReader.Item("DanCena"))
            bStavUslKomerc(bb).DanMalCena = Konv.ObjVoStr(myReader.Item("DanMalCena"))
        End While
        myReader.Close()
        ' Cuts off the spare slots. Example: reset and 3 rows read gives OdBrojStaro = 2 and an
        ' array of length 3. With no rows after a reset, the array becomes empty rather than
        ' Nothing.
        ReDim Preserve bStavUslKomerc(OdBrojStaro)

        If bDodeli Then RaiseEvent DodeliOdObj()
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' Only VlIzl is required for the key to count as complete. The customer, article and date
        ' parts are not checked.
        If bVlIzl = "" Then Return False
        Return True
    End Function

    Public Overloads Function Podigni(ByVal wVlIzl As String, ByVal wTip_Sif_Kup As String, ByVal wSif_Kup_gen As String, ByVal wTip_Sif_Art As String, ByVal wSif_Art_Gen As String, ByVal wDatum_Od As Date, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The key parts go into the p* fields, but the start date goes into bDatOd. The loading
        ' itself is left to the base Podigni.
        pVlIzl = wVlIzl
        pTip_Sif_Kup = wTip_Sif_Kup
        pSif_Kup_Gen = wSif_Kup_gen
        pTip_Sif_Art = wTip_Sif_Art
        pSif_Art_Gen = wSif_Art_Gen
        bDatOd = wDatum_Od
        Podigni = Me.Podigni(False, OpcPostoi, NasaGreska)
        ' DodeliOdObj is raised whatever the base Podigni returned.
        RaiseEvent DodeliOdObj()
    End Function

    Private Function SebePodigni() As Boolean
    End Function

    Public Property VlIzl() As String
        Get
            VlIzl = bVlIzl
        End Get
        Set(ByVal Value As String)
            ' Unlike the other key setters, VlIzl is stored without trimming.
            If Value <> bVlIzl Then
                bVlIzl = Value
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Tip_Sif_Kup() As String
        Get
            Tip_Sif_Kup = bTip_Sif_Kup
        End Get
        Set(ByVal Value As String)
            ' The incoming value is compared before trimming. So " X" against a stored "X" counts
            ' as a change and stores "X" again.
            If Value <> bTip_Sif_Kup Then
                bTip_Sif_Kup = Value.Trim
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Sif_Kup_Gen() As String
        Get
            Sif_Kup_Gen = bSif_Kup_Gen
        End Get
        Set(ByVal Value As String)
            If Value <> bSif_Kup_Gen Then
                bSif_Kup_Gen = Value.Trim
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Tip_Sif_Art() As String
        Get
            Tip_Sif_Art = bTip_Sif_Art
        End Get
        Set(ByVal Value As String)
            If Value <> bTip_Sif_Art Then
                bTip_Sif_Art = Value.Trim
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Sif_Art_Gen() As String
        Get
            Sif_Art_Gen = bSif_Art_Gen
        End Get
        Set(ByVal Value As String)
            If Value <> bSif_Art_Gen Then
                bSif_Art_Gen = Value.Trim
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Datum_Od() As Date
        Get
            Datum_Od = bDatOd
        End Get
        Set(ByVal Value As Date)
            ' There is no change check here, so every assignment runs the key check.
            bDatOd = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property StavUslKomerc() As StavkiUslKomerc()
        Get
            StavUslKomerc = bStavUslKomerc
        End Get
        Set(ByVal Value() As StavkiUslKomerc)
            If Value Is Nothing Then
                bStavUslKomerc = Nothing
            Else
                Dim i, Vkupno As Integer
                Vkupno = UBound(Value)
                ' The rows are copied into the class's own array, which is reallocated only when
                ' the length differs. The caller's array is never kept, while the getter hands out
                ' the internal array itself.
                If StavUslKomerc Is Nothing OrElse Value.Length <> bStavUslKomerc.Length Then ReDim bStavUslKomerc(Vkupno)
                For i = 0 To Vkupno
                    bStavUslKomerc(i) = Value(i)
                Next
            End If
        End Set
    End Property

    Public Property Periodicen() As String
        Get
            Periodicen = bPeriodicen
        End Get
        Set(ByVal Value As String)
            bPeriodicen = Value
        End Set
    End Property

    Public Property VnesiRok() As String
        Get
            VnesiRok = bVnesiRok
        End Get
        Set(ByVal Value As String)
            bVnesiRok = Value
        End Set
    End Property

    Public Property Datum_Do() As Date
        Get
            Datum_Do = bDatDo
        End Get
        Set(ByVal Value As Date)
            ' ObrabCepnat(True) runs only when the date really changes. bTrebaDatDo is set either
            ' way, so any assignment makes later saves send this date.
            If Value <> bDatDo Then
                bDatDo = Value
                ObrabCepnat(True)
            End If
            bTrebaDatDo = True
        End Set
    End Property

End Class
