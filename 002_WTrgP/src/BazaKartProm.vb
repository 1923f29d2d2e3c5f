''' <summary>
''' Holds one KartProm row in memory: six key fields plus the Dolzi, Pobaruva, FraUpl and Sifra_Kup
''' values. It turns them into parameters for the SP_* stored procedures through hooks overridden
''' from BazaOpstObj. Setting Sifra_Oe, Sifra_Mark, Datum_Ska, Sifra_Kor or Broj_Ska trims the value
''' and, once KompletenKluc(True) holds, reloads through SebePodigni. The public Podigni overload
''' loads by keys kept in separate p-fields, and Smesti copies the loaded key back into the
''' b-fields. VoRed checks the fields before a save, and SledenBroj proposes the next Broj_Ska from
''' the table.
''' </summary>
Public Class BazaKartProm
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised after every load attempt from either Podigni path, whether or not a row was found.
    ''' </summary>
    Public Event DodeliOdObj()
    ''' <summary>
    ''' Raised only by SrediBroj, and only when a non-empty Broj_Ska was cleared.
    ''' </summary>
    Public Event SmenetBroj()

    '---------- pravime naselo na promenlivi ---------
    Dim bSifraOe As String, bSifraMark As String, bBrojSka As String
    Dim bSifraKor As String, bSifraKup As String, bSifraNac As String
    Dim bDatumSka As Date
    Dim bDolzi As Decimal, bPobaruva As Decimal,
        bFraUpl As String

    '------ tuka gi chuvame za podigni -----
    Dim pSifraOe As String, pSifraMark As String, pBrojSka As String
    Dim pSifraKor As String, pSifraNac As String
    Dim pDatumSka As Date, pSifraKup As String
    ''' <summary>
    ''' VoRed lets a loaded row with FraUpl "F" pass only when this holds "D".
    ''' </summary>
    Dim bPromSamoKup As String = "" 'samo poletoto od R/S

    ' funckija od BazaOpsObj  

    Public Overrides Function InternoIme() As String
        Return ("KartProm")
    End Function


    ''' <summary>
    ''' Resets the key fields only; the date goes to today, and Sifra_Kup is cleared in DrugoReset
    ''' with the amounts.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifraOe = "" : bSifraMark = "" : bBrojSka = "" : bSifraKor = ""
        bSifraNac = "" : bDatumSka = Date.Today
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

    End Sub
    Public Overrides Sub DrugoReset()
        bDolzi = 0 : bPobaruva = 0 : bFraUpl = "" : bSifraKup = ""
    End Sub

    ''' <summary>
    ''' True takes the key from the b-fields, False from the p-fields; SebePodigni and the public
    ''' overload pass these values respectively.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniKartProm"
            .Parameters.Clear()
            If SebePodigni Then ParamKluc(MojCmd) Else ParamKluc_OdParam(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKartProm"
            ParamOpst(MojCmd, True)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKartProm"
            ParamOpst(MojCmd, False)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiKartProm"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Parameters are cleared first so that a reused command carries only the six key parameters
    ''' plus the four value parameters.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Dolzi", bDolzi))
            .Parameters.Add(New SqlClient.SqlParameter("@Pobaruva", bPobaruva))
            .Parameters.Add(New SqlClient.SqlParameter("@FraUpl", bFraUpl))
            ' An empty Sifra_Kup goes to the procedure as NULL rather than an empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifraKup = "", DBNull.Value, bSifraKup)))
        End With
    End Sub

    ''' <summary>
    ''' Sifra_Mark, Sifra_Oe and Sifra_Nac are converted to Int16 and Broj_Ska to Int32, while
    ''' Sifra_Kor stays text, so those four strings must hold numbers that fit before any command is
    ''' built, or Convert throws.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mark", Convert.ToInt16(bSifraMark)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Convert.ToInt16(bSifraOe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", bSifraKor))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nac", Convert.ToInt16(bSifraNac)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Ska", bDatumSka))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Ska", Convert.ToInt32(bBrojSka)))
        End With
    End Sub
    ''' <summary>
    ''' Same parameter names and conversions as ParamKluc, fed from the values given to the public
    ''' Podigni overload.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mark", Convert.ToInt16(pSifraMark)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Convert.ToInt16(pSifraOe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kor", pSifraKor))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nac", Convert.ToInt16(pSifraNac)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Ska", pDatumSka))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Ska", Convert.ToInt32(pBrojSka)))
        End With
    End Sub

    ' SEKOJ TXT KOJ KE DOJDE OD VO-RED MORA DA E TRIMMIRAN
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        ' Returns True only when every check passes; otherwise the reason is left in
        ' NasaGreska.Poraka.
        VoRed = False
        Dim sErStr As String, sErPole As String, sErStr2 As String
        ' The message is built as sErPole + sErStr + the first failing field's text.
        sErPole = resTek.GetStrRob("nevneseno") 'Ne |Poleto| "+resTek.GetStrRob("pole")"
        sErStr = resTek.GetStrRob("pole")
        sErStr2 = "" 'konkretnata greska

        If eSostojba = SostDataObj.Nedefiniran Then ' ova nema nameni da se sluci, no nema loso da stoi... 
            NasaGreska.Poraka = "Nedefiniran"
            Exit Function
        End If
        ' sekogas osven koga meni komintenti mozi da menuvas vo moja kartoteka 
        If eSostojba = SostDataObj.DefiniranOdBaza AndAlso bFraUpl = "F" AndAlso bPromSamoKup <> "D" Then
            NasaGreska.Poraka = "NE MOZE DA SE MENUVA SMETKA"
            Exit Function

        End If

        ' Only the first failing check is reported; for example, with both Sifra_Oe and Sifra_Mark
        ' empty, only the p-OE text appears.
        If bSifraOe = "" Then
            sErStr2 = resTek.GetStrRob("p-OE")
        ElseIf bSifraMark = "" Then
            sErStr2 = resTek.GetStrRob("m-sif_mark")
        ElseIf bSifraNac.Trim = "" Then
            sErStr2 = resTek.GetStrRob("nacin-plak")
        ElseIf Konv.TxtVoInt(bBrojSka) < 0.5 Then
            sErStr2 = resTek.GetStrRob("m-brdok")
        ElseIf bSifraKor.Trim = "" Then
            sErStr2 = resTek.GetStrRob("p-korisnik")
        ElseIf bFraUpl <> "F" AndAlso bFraUpl <> "U" Then
            sErStr2 = "Smetka/Uplata"
        End If


        If sErStr2 <> "" Then 'nemoze da zapise. 
            NasaGreska.Poraka = sErPole + sErStr + sErStr2
            Exit Function
        End If


        ' A message that the caller already placed in NasaGreska also blocks the save.
        If NasaGreska.Poraka <> "" Then Exit Function


        VoRed = True
    End Function
    Protected Overrides Sub DodatnoRaise()

    End Sub

    ''' <summary>
    ''' With DaliSifra True the key columns are copied as well; the value columns are always copied.
    ''' On an exception a message box is shown and the fields stay partly updated.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifraMark = Convert.ToString(sqlRead("Sifra_Mark")).Trim
                bSifraOe = Convert.ToString(sqlRead("Sifra_Oe")).Trim
                bSifraKor = Konv.ObjVoStr(sqlRead("Sifra_Kor")).Trim
                bSifraNac = Konv.ObjVoStr(sqlRead("Sifra_Nac")).Trim
                bDatumSka = Konv.ObjVoDate(sqlRead("Datum_Ska"))
                bBrojSka = Konv.ObjVoStr(sqlRead("Broj_ska")).Trim
            End If
            bDolzi = Konv.ObjVoDec(sqlRead("Dolzi"))
            bPobaruva = Konv.ObjVoDec(sqlRead("Pobaruva"))
            ' Unlike the other columns, FraUpl is not trimmed here.
            bFraUpl = Konv.ObjVoStr(sqlRead("FraUpl"))
            bSifraKup = Konv.ObjVoStr(sqlRead("Sifra_Kup")).Trim
        Catch ex As Exception
            MsgBox("Smesti: " + ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Datum_Ska is not checked, since a Date always holds a value; GledajBroj False accepts an
    ''' empty Broj_Ska.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifraMark = "" OrElse bSifraOe = "" OrElse bSifraKor = "" OrElse bSifraNac = "" Then
            Return False
        End If

        If GledajBroj AndAlso bBrojSka = "" Then
            Return False
        End If

        Return (True)
    End Function
    ''' <summary>
    ''' wSifra_Kup is stored in pSifraKup, but ParamKluc_OdParam does not pass it to the procedure.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_mark As String, ByVal wSifra_oe As String, ByVal wSifra_Kor As String, ByVal wSifra_Kup As String, ByVal wSifra_Nac As String, ByVal wDatum_Ska As Date, ByVal wBroj_Ska As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifraMark = wSifra_mark
        pSifraOe = wSifra_oe
        pSifraKor = wSifra_Kor
        pSifraKup = wSifra_Kup
        pSifraNac = wSifra_Nac
        pDatumSka = wDatum_Ska
        pBrojSka = wBroj_Ska

        Podigni = Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj()
    End Function
    ''' <summary>
    ''' Uses PostoiNepostoi; the local error object is discarded, so the Boolean result is the only
    ''' outcome the caller sees.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim MojaNS As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, MojaNS)

        RaiseEvent DodeliOdObj()
    End Function
    ''' <summary>
    ''' Besides clearing the number, marks the object Nedefiniran and notifies through MojRaise.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrojSka <> "" Then
            bBrojSka = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran : MojRaise()
    End Sub

    'ova e ekstra, nema polinja, ama go presmetuva sledniot broj na faktura 
    Public Function SledenBroj(ByVal cnTek As SqlClient.SqlConnection) As String
        Dim MojReader As SqlClient.SqlDataReader, MojCmd As SqlClient.SqlCommand
        SledenBroj = ""

        ' Returns "" without querying when any filter field is empty.
        If bSifraMark = "" OrElse bSifraOe = "" OrElse bSifraNac = "" OrElse bFraUpl = "" Then Exit Function

        MojCmd = New SqlClient.SqlCommand

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.Text
            .CommandText = "SELECT MAX(Broj_Ska) FROM KartProm WHERE Sifra_oe = @Sifra_Oe and Sifra_mark = @Sifra_Mark and Sifra_Nac = @Sifra_Nac and FraUpl = @FraUpl"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifraOe))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mark", bSifraMark))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nac", bSifraNac))
            .Parameters.Add(New SqlClient.SqlParameter("@FraUpl", bFraUpl))
            MojReader = .ExecuteReader
        End With

        ' MAX over no rows yields one NULL row, hence the DBNull test before converting.
        If MojReader.Read AndAlso Not MojReader(0) Is DBNull.Value Then
            SledenBroj = Convert.ToString(Convert.ToInt32(MojReader(0)) + 1)
        End If
        MojReader.Close()

        If SledenBroj = "" Then SledenBroj = "1"

    End Function


    ' od ova nadolu slede svojstva
    '---------- svojstva za promena ---------
    Public Property Sifra_Oe() As String
        Get
            Sifra_Oe = bSifraOe
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the untrimmed value, so " 5" against a stored "5" still runs
            ' SrediBroj.
            If Value = bSifraOe Then Exit Property
            bSifraOe = Value.Trim

            ' A changed Sifra_Oe empties Broj_Ska, so KompletenKluc(True) is False on the next
            ' line until a new number is set.
            SrediBroj()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Sifra_Mark() As String
        Get
            Sifra_Mark = bSifraMark
        End Get
        Set(ByVal Value As String)
            If Value = bSifraMark Then Exit Property
            bSifraMark = Value.Trim
            ' Unlike Sifra_Oe, a change here keeps the current number and reloads when the key is
            ' complete.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Sifra_Nac() As String
        Get
            Sifra_Nac = bSifraNac
        End Get
        Set(ByVal Value As String)
            If Value = bSifraNac Then Exit Property
            ' Stores the trimmed value without clearing the number or reloading.
            bSifraNac = Value.Trim
        End Set
    End Property

    Public Property Datum_Ska() As Date
        Get
            Datum_Ska = bDatumSka
        End Get
        Set(ByVal Value As Date)
            If Value = bDatumSka Then Exit Property
            bDatumSka = Value

            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property


    Public Property Sifra_Kor() As String
        Get
            Sifra_Kor = bSifraKor
        End Get
        Set(ByVal Value As String)
            ' There is no equality check, so assigning the same value reloads again whenever the
            ' key is complete.
            bSifraKor = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifraKup
        End Get
        Set(ByVal Value As String)
            If Value = bSifraKup Then Exit Property
            ' Not part of the key, so there is no reload; the change goes to ObrabCepnat instead.
            bSifraKup = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Broj_Ska() As String
        Get
            Broj_Ska = bBrojSka
        End Get
        Set(ByVal Value As String)
            ' With no equality check, every assignment of a complete key triggers a reload.
            bBrojSka = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Dolzi() As Decimal
        Get
            Dolzi = bDolzi
        End Get
        Set(ByVal Value As Decimal)
            If Value = bDolzi Then Exit Property
            ' Value changes are passed to ObrabCepnat rather than reloading.
            bDolzi = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Pobaruva() As Decimal
        Get
            Pobaruva = bPobaruva
        End Get
        Set(ByVal Value As Decimal)
            If Value = bPobaruva Then Exit Property
            ' Handled the same way as Dolzi.
            bPobaruva = Value
            ObrabCepnat(True)
        End Set
    End Property
    Public Property FraUpl() As String
        Get
            FraUpl = bFraUpl
        End Get
        Set(ByVal Value As String)
            If Value = bFraUpl Then Exit Property
            ' Not a key part, so there is no reload, but SledenBroj and VoRed both depend on it.
            bFraUpl = Value.Trim
        End Set
    End Property
    Public Property PromenuvamSamoKomint() As String
        Get
            PromenuvamSamoKomint = bPromSamoKup
        End Get
        Set(ByVal Value As String)
            ' Stored as given; VoRed reacts only to the exact value "D".
            bPromSamoKup = Value
        End Set
    End Property

End Class
