''' <summary>
''' Keeps one RabNal record, keyed by the Tros organisational code and the RabNal number, together
''' with two BazaMagDokRabNal documents, Tros and Proiz, that carry the same number. Overrides of
''' BazaOpstObj members fill the SqlCommand for the SP_*RabNal procedures, copy reader rows into
''' fields, and save or delete both documents on the command's transaction. Setting BrojRabN reloads
''' the record once both key parts are present, and PodigniDodatno then loads the two documents by
''' their own codes and that number. After an insert SmestiID pushes the returned ID and number into
''' both documents, while the Mat*MagStavr setters refresh a document's header through PopolniDokr
''' before replacing its rows.
''' </summary>
Public Class BazaMagZapPrerab : Inherits BazaOpstObj

    Dim WithEvents MojNalog As New BazaNalozi
    ''' <summary>
    ''' Raised by SrediBroj only when a non-empty RabNal number is cleared.
    ''' </summary>
    Public Event SmenetBroj()
    ''' <summary>
    ''' Raised after every load through the public Podigni overload or SebePodigni, whether or not
    ''' the load succeeded.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Default document codes. DrugoReset copies them into the current codes, and the StaviDef
    ''' setters replace both the default and the current value.
    ''' </summary>
    Private bDefSifraDokTros As String = "171"  'default sifra za dokumenti
    Private bDefSifraDokProiz As String = "172"

    '------------------------------------------------lokalni atributi
    Private bSifraDokTros As String = bDefSifraDokTros
    Private bSifraDokProiz As String = bDefSifraDokProiz
    ''' <summary>
    ''' First key part. An empty value makes KompletenKluc fail, and ParamKluc sends it as Int16, so
    ''' it must hold a number whenever a command is built.
    ''' </summary>
    Private bSifraOeTros As String
    Private bSifraOeProiz As String
    ''' <summary>
    ''' Second key part, kept as text but sent as Int32. After an insert it holds the number that
    ''' SP_ZacuvajRabNal returns through the input-output parameter.
    ''' </summary>
    Private bBrojRabN As String

    Private bRabNalID As Integer
    Private bOpis As String
    Private bDatum_Otv As Date
    Private bDatum_Zatv As Date
    Private bTekstPosle As String

    Private bZabel As String
    Private bAltBrojRN As String
    Private bDogovor As String
    Private bSifra_Kup As String
    Private bDatum_Dog As Date
    Private bDatum_Rok As Date

    Private bSoDanok As Boolean = False
    ''' <summary>
    ''' Key given to the public Podigni overload. ParamKluc_OdParam reads this pair instead of the
    ''' current key fields.
    ''' </summary>
    Private pSifra_oe As String
    Private pBrojRabN As String

    ''' <summary>
    ''' The Tros and Proiz documents, which are reset, filled, saved, loaded and deleted together
    ''' with this record.
    ''' </summary>
    Private MojDokrTros As New BazaMagDokRabNal
    Private MojDokrProiz As New BazaMagDokRabNal
    ''' <summary>
    ''' Organisational-unit flags read by NajdiParamOeTros and NajdiParamOeProiz. Only the read-only
    ''' properties expose them, and DrugoReset leaves them untouched.
    ''' </summary>
    Private bOEDanCenaTros As String
    Private bOEDanCenaProiz As String
    Private bOEAltKolicTros As String
    Private bOEAltKolicProiz As String
    ''' <summary>
    ''' Price flags per document. They are filled from a loaded document in Podigni_1_Dokr or
    ''' through the public setters, and PopolniDokr copies them back into the document.
    ''' </summary>
    Private bDanCenaTros As String
    Private bDanCenaProiz As String
    Private bDanMagCenaTros As String
    Private bDanMagCenaProiz As String
    Private bLotoviEvidProiz As String
    Private bLotoviEvidTros As String
    Private bPomosen As String
    Private bBrGotovi As Integer
    ''' <summary>
    ''' A value of 0 means not set and is sent to the procedures as DBNull.
    ''' </summary>
    Private bSemaFix As Integer
    ''' <summary>
    ''' Empty means not set and is sent as DBNull. DrugoReset starts it at G, and Smesti turns a
    ''' NULL column into an empty string.
    ''' </summary>
    Private bSemaSurovGotov As String

    Public Overrides Function InternoIme() As String
        InternoIme = "RabNal"
    End Function

    ''' <summary>
    ''' Changes the default as well as the current Tros code, so the new code survives later calls
    ''' to DrugoReset.
    ''' </summary>
    Public WriteOnly Property StaviDefSifraDokTros() As String
        Set(ByVal Value As String)
            bDefSifraDokTros = Value
            bSifraDokTros = bDefSifraDokTros
        End Set
    End Property

    ''' <summary>
    ''' Reads the stored field, whereas Sifra_Dok_Proiz reads the code held by the Proiz document.
    ''' </summary>
    Public ReadOnly Property Sifra_Dok_Tros() As String
        Get
            Sifra_Dok_Tros = bSifraDokTros
        End Get
    End Property

    Public WriteOnly Property StaviDefSifraDokProiz() As String
        Set(ByVal Value As String)
            bDefSifraDokProiz = Value
            bSifraDokProiz = bDefSifraDokProiz
        End Set
    End Property

    ''' <summary>
    ''' Clears only the Tros code and the number. The key given to the public Podigni overload is
    ''' kept.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifraOeTros = ""
        bBrojRabN = ""
    End Sub

    ''' <summary>
    ''' Only the organisational code can be placed here. The number stays as it is.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifraOeTros = Sifra
    End Sub

    ''' <summary>
    ''' Resets every non-key field: dates become today, Pomosen becomes N, bSemaSurovGotov becomes
    ''' G, and the document codes go back to their defaults. OE flags and price flags are not
    ''' touched.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bSifraDokTros = bDefSifraDokTros
        bSifraDokProiz = bDefSifraDokProiz
        bRabNalID = 0

        bOpis = ""
        bDatum_Otv = Date.Today
        bDatum_Zatv = Date.Today
        bZabel = ""
        bAltBrojRN = ""
        bDogovor = ""
        bSifra_Kup = ""
        bDatum_Dog = Date.Today
        bDatum_Rok = Date.Today
        bSifraOeProiz = ""
        bTekstPosle = ""
        bSoDanok = False
        bPomosen = "N"
        bBrGotovi = 0
        bSemaFix = 0
        bSemaSurovGotov = "G"

        ' The Nothing checks cover a call made before the field initialisers have created the
        ' documents.
        If Not MojDokrTros Is Nothing Then
            MojDokrTros.Odnovo()
        End If

        If Not MojDokrProiz Is Nothing Then
            MojDokrProiz.Odnovo()
        End If
    End Sub

    Protected Overrides Sub DodatnoRaise()

    End Sub

    ''' <summary>
    ''' SebePodigni True loads by the current key, and False uses the pair stored by the public
    ''' Podigni overload. In either case both strings must convert to numbers, or CType throws.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "SP_PodigniRabNal"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajRabNal"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniRabNal"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    ''' <summary>
    ''' Deletion identifies the record by bRabNalID alone, so it needs an ID that was either loaded
    ''' or returned by an insert.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiRabNal"
            .Parameters.Clear()
            ParamKlucID(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Otv", bDatum_Otv))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Zatv", bDatum_Zatv))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dog", bDatum_Dog))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Rok", bDatum_Rok))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", bOpis))
            .Parameters.Add(New SqlClient.SqlParameter("@Alt_BrojRN", bAltBrojRN))
            .Parameters.Add(New SqlClient.SqlParameter("@Dogovor", bDogovor))
            ' An empty customer code, an empty Proiz code, a zero bSemaFix and an empty
            ' bSemaSurovGotov are all written as NULL rather than as empty or zero values.
            If bSifra_Kup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Zabel", bZabel))
            If bSifraOeProiz = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OePrim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OePrim", bSifraOeProiz))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Pomosen", bPomosen))
            .Parameters.Add(New SqlClient.SqlParameter("@BrGotovi", bBrGotovi))

            If bSemaFix = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sema_Fix", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sema_Fix", bSemaFix))
            End If
            If bSemaSurovGotov = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sema_Surov_Gotov", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sema_Surov_Gotov", bSemaSurovGotov))
            End If
            If DaliDokrId Then
                .Parameters.Add(New SqlClient.SqlParameter("@RabNalID", SqlDbType.Int))
                .Parameters("@RabNalID").Direction = ParameterDirection.Output
                .Parameters("@Broj_RabN").Direction = ParameterDirection.InputOutput
            End If
        End With
    End Sub

    ''' <summary>
    ''' ParalDok is not used here. The output values are copied into the fields and then into both
    ''' documents, so their link to this record matches the saved header.
    ''' </summary>
    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean)
        bRabNalID = CType(NovCmd.Parameters("@RabNalID").Value, Int32)
        bBrojRabN = CType(NovCmd.Parameters("@Broj_RabN").Value, String)
        SmestiID_VoDokr(MojDokrTros, bRabNalID, bBrojRabN)
        SmestiID_VoDokr(MojDokrProiz, bRabNalID, bBrojRabN)
    End Sub

    ''' <summary>
    ''' Example: with a returned number 27, the document gets that RabNalID, its number is set
    ''' through PostaviBrojDokAkoMoras, and Identif_Br becomes Prerab. 27, or Zap. 27 for HR, BH or
    ''' SR.
    ''' </summary>
    Private Sub SmestiID_VoDokr(ByVal MojDokrOpst As BazaMagDokRabNal, ByVal wRabNalID As Integer, ByVal wBroj_Dok As String)
        With MojDokrOpst
            .RabNalId = wRabNalID
            .PostaviBrojDokAkoMoras(wBroj_Dok)
            .Identif_Br = OpisPrerab(wBroj_Dok)
        End With
    End Sub

    ''' <summary>
    ''' Calls VratiPrethSostojba on every object already saved in this call. Nothing means none was
    ''' saved, and the method does nothing.
    ''' </summary>
    Private Sub VratiSostZacuvaniObj(ByVal acPametiSostojba() As BazaOpstObj)
        If acPametiSostojba Is Nothing Then Exit Sub
        Dim j As Integer
        For j = 0 To UBound(acPametiSostojba)
            acPametiSostojba(j).VratiPrethSostojba()
        Next
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoNov = DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' Saves Tros and then Proiz on the command's transaction. If Proiz fails, VratiPrethSostojba
    ''' is called on the Tros document already saved, and only the first error message is kept in
    ''' PrvaGreska.
    ''' </summary>
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim MyGreska As Greski
        Dim acZacuvaniBazaObj() As BazaOpstObj

        ' Greski is used without New, so it is a value type. Clearing Poraka gives each save an
        ' empty message to fill.
        MyGreska.Poraka = ""

        MojDokrTros.PovekeObidi = False
        If Not MojDokrTros.Zacuvaj(MyGreska, MojCmd.Transaction) Then
            If PrvaGreska.Poraka = "" Then PrvaGreska = MyGreska
            VratiSostZacuvaniObj(acZacuvaniBazaObj)
            DodatnoNovIzm = False
            Exit Function
        Else
            UnvPole.DodajElementBaza(acZacuvaniBazaObj, MojDokrTros)
        End If

        MojDokrProiz.PovekeObidi = False
        If Not MojDokrProiz.Zacuvaj(MyGreska, MojCmd.Transaction) Then
            If PrvaGreska.Poraka = "" Then PrvaGreska = MyGreska
            VratiSostZacuvaniObj(acZacuvaniBazaObj)
            DodatnoNovIzm = False
            Exit Function
        Else
            UnvPole.DodajElementBaza(acZacuvaniBazaObj, MojDokrProiz)
        End If
        DodatnoNovIzm = True
    End Function

    ''' <summary>
    ''' Always returns True, so DodatnoIzm reduces to DodatnoNovIzm and DodatnoBrisi never stops at
    ''' this check.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodBrs = True
    End Function

    ''' <summary>
    ''' Updates resave both documents through the same routine used for inserts.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then
                DodatnoIzm = False
                Exit Function
            End If
        Else
            DodatnoIzm = False
            Exit Function
        End If
        DodatnoIzm = True
    End Function

    ''' <summary>
    ''' Deletes only documents that were loaded from the database, Tros first. A document that is
    ''' still new is skipped.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim MyGreska As Greski

        If Not DodBrs(MojCmd) Then
            DodatnoBrisi = False
            Exit Function
        End If

        If MojDokrTros.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not MojDokrTros.Brisi(MyGreska, MojCmd.Transaction) Then
                DodatnoBrisi = False
                Exit Function
            End If
        End If

        If MojDokrProiz.SostObj = SostDataObj.DefiniranOdBaza Then
            If Not MojDokrProiz.Brisi(MyGreska, MojCmd.Transaction) Then
                DodatnoBrisi = False
                Exit Function
            End If
        End If
        DodatnoBrisi = True
    End Function

    ''' <summary>
    ''' The Int16 and Int32 conversions throw on empty or non-numeric text. KompletenKluc(True)
    ''' checks only for empty values, not for digits.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oeRab", CType(bSifraOeTros, Int16)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", CType(bBrojRabN, Int32)))
        End With
    End Sub

    Private Sub ParamKlucID(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@RabNalID", bRabNalID))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oeRab", CType(pSifra_oe, Int16)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", CType(pBrojRabN, Int32)))
        End With
    End Sub

    ''' <summary>
    ''' Loads Tros then Proiz. Podigni_1_Dokr always returns True, so the second load always runs.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim ima As Boolean
        With Me
            ima = Podigni_1_Dokr(cnTek, MojDokrTros, bSifraOeTros, bSifraDokTros, bDanCenaTros, bDanMagCenaTros)
            If ima Then ima = Podigni_1_Dokr(cnTek, MojDokrProiz, bSifraOeProiz, bSifraDokProiz, bDanCenaProiz, bDanMagCenaProiz)
        End With
    End Sub

    ''' <summary>
    ''' The document state is read straight after its key is assigned. Only a document that those
    ''' assignments left DefiniranOdBaza passes back its price flags and TekstPosle. When both
    ''' documents are found, TekstPosle ends up with the Proiz text, because Proiz is loaded second.
    ''' </summary>
    Private Function Podigni_1_Dokr(ByVal cnTek As SqlClient.SqlConnection, ByVal MojDokrOpst As BazaDokr, ByVal wSifOe As String, ByVal wSifDok As String, ByRef wDanCena As String, ByRef wDanMagCena As String) As Boolean
        With MojDokrOpst
            .Odnovo()
            .ForsNov = False
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = bBrojRabN
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                wDanCena = .DanDokCena
                wDanMagCena = .DanMagCena
                bTekstPosle = .TekstPosle
            End If
        End With
        Podigni_1_Dokr = True
    End Function

    ''' <summary>
    ''' Checks before a save: an undefined record fails, and a new record fails when either document
    ''' already exists in the database. Example: Tros code 5 and number 12 give a message starting
    ''' 5/, then the Tros document code, then -12. The Proiz message uses / before the number
    ''' instead of -.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim PomStr As String
        Dim MyGreskaKey As String = resTek.GetStrRob("nevneseno")
        Dim MyGreskaVnesi As String = resTek.GetStrRob("pole")

        VoRed = False
        PomStr = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran-RabNal"
            Exit Function
        End If
        If PomStr <> "" Then
            NasaGreska.Poraka = MyGreskaKey & MyGreskaVnesi & PomStr
            Exit Function
        End If
        If eSostojba = SostDataObj.DefiniranNov And MojDokrTros.SostObj = SostDataObj.DefiniranOdBaza Then
            NasaGreska.Poraka = bSifraOeTros & "/" & bSifraDokTros & "-" & bBrojRabN & " " & resTek.GetStrRob("postoi")
            Exit Function
        End If

        If eSostojba = SostDataObj.DefiniranNov And MojDokrProiz.SostObj = SostDataObj.DefiniranOdBaza Then
            NasaGreska.Poraka = bSifraOeProiz & "/" & bSifraDokProiz & "/" & bBrojRabN & " " & resTek.GetStrRob("postoi")
            Exit Function
        End If

        ' A message already present in NasaGreska on entry also makes the check fail.
        If NasaGreska.Poraka <> "" Then Exit Function
        VoRed = True
    End Function

    ''' <summary>
    ''' Copies header values into one document before its rows are replaced. TipDokr T selects the
    ''' Tros codes and price flags, and any other value selects the Proiz ones. Every other listed
    ''' field is overwritten with a blank or zero on each call.
    ''' </summary>
    Private Sub PopolniDokr(ByVal MojDokrOpst As BazaMagDokRabNal, ByVal TipDokr As String)
        With MojDokrOpst

            ' ForsNov follows this record, so a new record makes the document new as well.
            If SostObj = SostDataObj.DefiniranNov Then
                .ForsNov = True
            Else
                .ForsNov = False
            End If
            If TipDokr = "T" Then
                .Sifra_oe = bSifraOeTros
                .Sifra_dok = bSifraDokTros
            Else
                .Sifra_oe = bSifraOeProiz
                .Sifra_dok = bSifraDokProiz
            End If
            .PostaviBrojDokAkoMoras(bBrojRabN)

            If SostObj = SostDataObj.DefiniranNov Then  'inaku iso ke ja napravi definirano so Broj_dok da ne go vrakja od baza
                .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            End If
            .Sifra_prim = ""
            .Imadodatna = ""
            .Sifra_Obj = ""
            .Kto = ""
            .Broj_nal = 0
            .Identif_Br = OpisPrerab(bBrojRabN.ToString)
            .Ispratnica = ""
            .Opis = bOpis
            .Datum_dok = bDatum_Otv  'da se vidi vo magvrab

            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            If TipDokr = "T" Then
                .DanDokCena = bDanCenaTros
                .DanMagCena = bDanMagCenaTros
            Else
                .DanDokCena = bDanCenaProiz
                .DanMagCena = bDanMagCenaProiz
            End If
            .Toc200 = 0
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .CenaIznos = ""
            .ProcMarza = 0
            .Kod_Danok = ""
            .TekstPosle = bTekstPosle
            .TekstPred = ""
            .TipRabStav = TipDokr 'celosnost-za stavrab
            .GrupaDokRab = 0
            ' For a new record this is still 0. SmestiID later writes the returned ID.
            .RabNalId = bRabNalID  'dodadeno
        End With
    End Sub

    ''' <summary>
    ''' Example: number 12 gives Zap. 12 when TekParam.Drzava is HR, BH or SR, and Prerab. 12 for
    ''' any other value.
    ''' </summary>
    Private Function OpisPrerab(ByVal wBroj_Dok As String) As String
        If TekParam.Drzava = "HR" Or TekParam.Drzava = "BH" Or TekParam.Drzava = "SR" Then
            OpisPrerab = "Zap. " & wBroj_Dok
        Else
            OpisPrerab = "Prerab. " & wBroj_Dok
        End If
    End Function

    ''' <summary>
    ''' Copies a reader row into the fields, and DaliSifra also takes the key columns. Nullable
    ''' columns go through Convert.ToString, which turns NULL into an empty string, and a NULL
    ''' Pomosen becomes N.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifraOeTros = CType(sqlRead("Sifra_oeRab"), String).Trim
                bBrojRabN = CType(sqlRead("Broj_RabN"), String)
            End If
            bRabNalID = CType(sqlRead("RabNalID"), Int32)
            bOpis = CType(sqlRead("Opis"), String)
            bZabel = CType(sqlRead("Zabel"), String)
            bSifraOeProiz = Convert.ToString(sqlRead("sifra_oePrim"))
            bAltBrojRN = CType(sqlRead("Alt_BrojRN"), String)
            bDogovor = CType(sqlRead("Dogovor"), String)
            bSifra_Kup = Convert.ToString(sqlRead("sifra_kup"))
            bDatum_Otv = Konv.ObjVoDate(sqlRead("datum_otv"))
            bDatum_Zatv = Konv.ObjVoDate(sqlRead("datum_zatv"))
            bDatum_Dog = Konv.ObjVoDate(sqlRead("datum_dog"))
            bDatum_Rok = Konv.ObjVoDate(sqlRead("datum_rok"))
            bBrGotovi = Konv.ObjVoInt(sqlRead("BrGotovi"))
            If IsDBNull(sqlRead("Pomosen")) Then
                bPomosen = "N"
            Else
                bPomosen = CType(sqlRead("Pomosen"), String)
            End If
            bSemaFix = Konv.ObjVoInt(sqlRead("Sema_Fix"))
            bSemaSurovGotov = Convert.ToString(sqlRead("Sema_Surov_Gotov"))

        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' GledajBroj False checks only the organisational code, which is what SledenBroj needs before
    ''' a number exists.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifraOeTros = "" Then Return False
        If GledajBroj Then
            If bBrojRabN = "" Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads a record by the given key without first changing the current key fields. DodeliOdObj
    ''' is raised whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Broj_RabN As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim Rezultat As Boolean
        pSifra_oe = Sifra_oe
        pBrojRabN = Broj_RabN
        Rezultat = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Podigni = Rezultat
    End Function

    ''' <summary>
    ''' Loads by the current fields with PostoiNepostoi and discards any error message.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NemaGreska As Greski
        Dim PomRez As Boolean
        PomRez = Podigni(True, PodigniOpcii.PostoiNepostoi, NemaGreska)
        RaiseEvent DodeliOdObj()
        SebePodigni = PomRez
    End Function

    ''' <summary>
    ''' Clears the number and marks the record undefined. SmenetBroj fires only if there was a
    ''' number to clear, and MojRaise is called either way.
    ''' </summary>
    Private Sub SrediBroj()
        If bBrojRabN <> "" Then
            bBrojRabN = ""
            RaiseEvent SmenetBroj()
        End If
        eSostojba = SostDataObj.Nedefiniran
        MojRaise()
    End Sub

    ''' <summary>
    ''' Proposes the next number for the current Tros code as the highest stored Broj_RabN plus one.
    ''' DaliPomosen D counts only D rows, N counts rows that are not D or are NULL, and any other
    ''' value counts all rows. Example: a highest value of 41 gives 42. Without a Tros code it
    ''' returns empty, and cnTek must already be open.
    ''' </summary>
    Public Function SledenBroj(ByVal cnTek As System.Data.SqlClient.SqlConnection, ByVal DaliPomosen As String) As String
        Dim SledenBroj_1 As String
        Dim MyDataReader_1 As System.Data.SqlClient.SqlDataReader
        Dim MyCommand_1 As System.Data.SqlClient.SqlCommand

        SledenBroj = ""

        If Not KompletenKluc(False) Then
            Exit Function
        End If

        SledenBroj_1 = ""

        MyCommand_1 = New System.Data.SqlClient.SqlCommand

        With MyCommand_1
            .Connection = cnTek
            .CommandType = CommandType.Text
            If DaliPomosen = "D" Then
                .CommandText = "SELECT MAX(Broj_RabN) FROM RabNal WHERE Pomosen = 'D' and Sifra_oerab = @Sifra_oerab"
            ElseIf DaliPomosen = "N" Then
                .CommandText = "SELECT MAX(Broj_RabN) FROM RabNal WHERE (Pomosen <> 'D' or Pomosen is null) and Sifra_oerab = @Sifra_oerab"
            Else
                .CommandText = "SELECT MAX(Broj_RabN) FROM RabNal WHERE Sifra_oerab = @Sifra_oerab"
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oerab", bSifraOeTros))
            MyDataReader_1 = .ExecuteReader()
        End With
        If MyDataReader_1.Read Then
            If MyDataReader_1.Item(0) IsNot System.DBNull.Value Then
                SledenBroj_1 = System.Convert.ToString(System.Convert.ToInt32(MyDataReader_1.Item(0)) + 1)
            End If
        End If
        MyDataReader_1.Close()
        ' MAX over no matching rows returns a single NULL row, which ends up here as 1.
        If SledenBroj_1 = "" Then SledenBroj_1 = "1"
        SledenBroj = SledenBroj_1
    End Function

    ''' <summary>
    ''' Reads the unit with Postoecki. If it cannot be loaded, the previous flag values stay.
    ''' </summary>
    Private Sub NajdiParamOeTros()
        Dim NemaGreska As Greski
        Dim bazaOe As New BazaOrgEd
        If bazaOe.Podigni(bSifraOeTros, PodigniOpcii.Postoecki, NemaGreska) Then
            bOEDanCenaTros = bazaOe.CeniSoDanok
            bOEAltKolicTros = bazaOe.AltKolicDali
            bLotoviEvidTros = bazaOe.LotoviEvid
        End If
    End Sub

    Private Sub NajdiParamOeProiz()
        Dim NemaGreska As Greski
        Dim bazaOe As New BazaOrgEd
        If bazaOe.Podigni(bSifraOeProiz, PodigniOpcii.Postoecki, NemaGreska) Then
            bOEDanCenaProiz = bazaOe.CeniSoDanok
            bOEAltKolicProiz = bazaOe.AltKolicDali
            bLotoviEvidProiz = bazaOe.LotoviEvid
        End If
    End Sub

    Public Property Sifra_OeTros() As String
        Get
            Return bSifraOeTros
        End Get
        Set(ByVal Value As String)
            ' On a real change, the OE flags are reread, the number is cleared through SrediBroj,
            ' and the Tros document takes the new code. The last line rereads the flags on every
            ' non-empty assignment, even an unchanged one.
            Dim MyCode As String = Trim(Value)
            If MyCode <> bSifraOeTros Then
                bSifraOeTros = MyCode
                NajdiParamOeTros()
                SrediBroj()
                If KompletenKluc(True) Then SebePodigni()
                MojDokrTros.Sifra_oe = bSifraOeTros
            End If
            If bSifraOeTros <> "" Then NajdiParamOeTros()
        End Set
    End Property

    Public Property BrojRabN() As String
        Get
            Return bBrojRabN
        End Get
        Set(ByVal Value As String)
            ' Trims the value and reloads whenever both key parts are present, even if the number
            ' did not change. A Nothing value throws on Trim.
            bBrojRabN = Value.Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the untrimmed value, so text that differs only by surrounding
            ' spaces still counts as a change.
            If Value <> bOpis Then
                bOpis = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_OeProiz() As String
        Get
            Return bSifraOeProiz
        End Get
        Set(ByVal Value As String)
            ' Unlike the Tros code, this value is not trimmed, and the Proiz document only
            ' receives it on the next PopolniDokr.
            If Value <> bSifraOeProiz Then
                bSifraOeProiz = Value
                NajdiParamOeProiz()
                ObrabCepnat(True)
            End If
            If bSifraOeProiz <> "" Then NajdiParamOeProiz()
        End Set
    End Property

    Public Property Datum_Otv() As Date
        Get
            Return bDatum_Otv
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Otv Then
                bDatum_Otv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Datum_Zatv() As Date
        Get
            Return bDatum_Zatv
        End Get
        Set(ByVal Value As Date)
            If Value <> bDatum_Zatv Then
                bDatum_Zatv = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TekstPosle() As String
        Get
            Return bTekstPosle
        End Get
        Set(ByVal Value As String)
            If Value <> bTekstPosle Then
                bTekstPosle = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property MatTrosStavki() As Stavr()
        Get
            Return MojDokrTros.Stavki
        End Get
        Set(ByVal Value As Stavr())
            ' The new rows get the document's VlIzl and price flags before the totals are
            ' recalculated from the document's own flags.
            With MojDokrTros
                .Stavki() = Value
                PostaviVlIzl(MojDokrTros)
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
            End With

        End Set
    End Property

    Public Property MatProizStavki() As Stavr()
        Get
            Return MojDokrProiz.Stavki
        End Get
        Set(ByVal Value As Stavr())
            With MojDokrProiz
                .Stavki() = Value
                PostaviVlIzl(MojDokrProiz)
                .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
            End With
        End Set
    End Property

    Public Property MatProizMagStavr() As BazaMagStavr.MagStavrStav()
        Get
            Return MojDokrProiz.MagStavr
        End Get
        Set(ByVal Value As BazaMagStavr.MagStavrStav())
            ' PopolniDokr runs before the rows are assigned, so the document already holds the
            ' current codes, number and state when it receives them.
            PopolniDokr(MojDokrProiz, "P")
            MojDokrProiz.MagStavr = Value
        End Set
    End Property

    Public Property MatTrosMagStavr() As BazaMagStavr.MagStavrStav()
        Get
            Return MojDokrTros.MagStavr
        End Get
        Set(ByVal Value As BazaMagStavr.MagStavrStav())
            PopolniDokr(MojDokrTros, "T")
            MojDokrTros.MagStavr = Value
        End Set
    End Property

    ''' <summary>
    ''' Stamps every row with the document's VlIzl, DanDokCena and DanMagCena, then sets each row's
    ''' STNabCena. A document with no rows (UBound -1) skips the loop.
    ''' </summary>
    Private Sub PostaviVlIzl(ByVal MojDokrOpst As BazaDokr)
        If MojDokrOpst Is Nothing Then
            Exit Sub
        End If
        Dim HH As Integer
        Dim UpperBound As Integer
        Dim Stavki() As Stavr
        Dim PomDanDokCena As String
        Dim PomDanMagCena As String
        Dim PomVlIzl As String
        With MojDokrOpst
            PomVlIzl = .VlIzl
            PomDanDokCena = .DanDokCena
            PomDanMagCena = .DanMagCena
        End With
        With MojDokrOpst
            Stavki = MojDokrOpst.Stavki
            UpperBound = UBound(Stavki)
        End With
        For HH = 0 To UpperBound
            With Stavki(HH)
                .STVlIzl = (PomVlIzl)
                .STDanDokCena = (PomDanDokCena)
                .STDanMagCena = (PomDanMagCena)
            End With
        Next
        If PomDanDokCena = "D" Then 'možda ne treba tuku
            StaviNabCenaStavki(Stavki, True)
        Else
            StaviNabCenaStavki(Stavki, False)
        End If
    End Sub

    ''' <summary>
    ''' When prices include tax, STNabCena removes the rate STPOsn: a DokCena of 118 with STPOsn 18
    ''' gives 118 / 1.18 = 100. Otherwise STNabCena equals STDokCena.
    ''' </summary>
    Public Sub StaviNabCenaStavki(ByVal Stavkite() As Stavr, ByVal wDokCenaSoDanok As Boolean)
        Dim UpperBound As Integer
        Dim HH As Integer
        Dim jj As Integer
        UpperBound = UBound(Stavkite)
        For HH = 0 To UpperBound
            jj = HH
            If wDokCenaSoDanok Then
                Stavkite(jj).STNabCena = Stavkite(jj).STDokCena / (1 + Stavkite(jj).STPOsn / 100)
            Else
                Stavkite(jj).STNabCena = Stavkite(jj).STDokCena
            End If
        Next
    End Sub

    Public ReadOnly Property VlIzlTros() As String
        Get
            Return MojDokrTros.VlIzl()
        End Get
    End Property
    Public ReadOnly Property VlIzlProiz() As String
        Get
            Return MojDokrProiz.VlIzl()
        End Get
    End Property

    Public ReadOnly Property Sifra_Dok_Proiz() As String
        Get
            Return MojDokrProiz.Sifra_dok()
        End Get
    End Property

    Public ReadOnly Property Broj_Dok_Proiz() As String
        Get
            Return MojDokrProiz.Broj_dok()
        End Get
    End Property


    ''' <summary>
    ''' This and the next three properties return constants that are the same for every record.
    ''' </summary>
    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get
            Return 2
        End Get
    End Property

    Public ReadOnly Property ZaokrSumaDok() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property ZaokrSumaDokInterna() As Integer
        Get
            Return 2
        End Get
    End Property

    Public ReadOnly Property GranDanok() As Integer
        Get
            Return 15
        End Get
    End Property

    Public ReadOnly Property SoDanok() As Boolean
        Get
            Return bSoDanok
        End Get
    End Property

    Public ReadOnly Property OEDanCenaTros() As String
        Get
            Return bOEDanCenaTros
        End Get
    End Property

    Public ReadOnly Property OEDanCenaProiz() As String
        Get
            Return bOEDanCenaProiz
        End Get
    End Property

    Public ReadOnly Property AltKolicDaliTros() As String
        Get
            Return bOEAltKolicTros
        End Get
    End Property


    Public ReadOnly Property AltKolicDaliProiz() As String
        Get
            Return bOEAltKolicProiz
        End Get
    End Property

    Public ReadOnly Property LotoviEvidProiz() As String
        Get
            Return bLotoviEvidProiz
        End Get
    End Property

    Public ReadOnly Property LotoviEvidTros() As String
        Get
            Return bLotoviEvidTros
        End Get
    End Property


    ''' <summary>
    ''' These price-flag properties are plain stores. The documents only see the values when
    ''' PopolniDokr runs, and loading a document from the database overwrites them.
    ''' </summary>
    Public Property DanCenaTros() As String
        Get
            Return bDanCenaTros
        End Get
        Set(ByVal Value As String)
            bDanCenaTros = Value
        End Set
    End Property

    Public Property DanCenaProiz() As String
        Get
            Return bDanCenaProiz
        End Get
        Set(ByVal Value As String)
            bDanCenaProiz = Value
        End Set
    End Property

    Public Property DanMagCenaTros() As String
        Get
            Return bDanMagCenaTros
        End Get
        Set(ByVal Value As String)
            bDanMagCenaTros = Value
        End Set
    End Property

    Public Property DanMagCenaProiz() As String
        Get
            Return bDanMagCenaProiz
        End Get
        Set(ByVal Value As String)
            bDanMagCenaProiz = Value
        End Set
    End Property

    Public Property Pomosen() As String
        Get
            Return bPomosen
        End Get
        Set(ByVal Value As String)
            bPomosen = Value
        End Set
    End Property

    Public Property BrGotovi() As Integer
        Get
            Return bBrGotovi
        End Get
        Set(ByVal Value As Integer)
            bBrGotovi = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live document object, so changes made by callers affect what this record saves.
    ''' </summary>
    Public ReadOnly Property BazaDokrTros() As BazaMagDokRabNal
        Get
            Return MojDokrTros
        End Get
    End Property

    Public ReadOnly Property BazaDokrProiz() As BazaMagDokRabNal
        Get
            Return MojDokrProiz
        End Get
    End Property

End Class
