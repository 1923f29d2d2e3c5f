''' <summary>
''' Two classes load, check and save the component list (an array of Sostav items) for an article
''' through SQL Server stored procedures, by overriding the hooks of BazaOpstObj that supply command
''' text, parameters and row handling for loading, saving and deleting. BazaSostavKontr keys its
''' rows by article code plus KontrSer, while BazaSostav keys them by article code alone and also
''' keeps a total price and a percentage. Setting the key properties starts a load through
''' SebePodigni once the key is complete. The load fills the header fields in Smesti and the item
''' array in PodigniDodatno. Saving an edit deletes every item row for the key in DodatnoBrisi and
''' then inserts one row per item in DodatnoNov. Most setters call ObrabCepnat(True) to flag the
''' object as changed.
''' </summary>
Public Class BazaSostavKontr
    Inherits BazaOpstObj
    '------------------------------- 					Data
    Private bSifArt As String
    Private bKontrSer As String
    Private bImeArt As String
    Private bDatum_Sostav As Date
    ''' <summary>
    ''' Item array. DrugoReset makes it zero-length rather than Nothing, and PodigniDodatno trims it
    ''' to the exact row count, so UBound is -1 when there are no items.
    ''' </summary>
    Private bStavki() As Sostav
    ''' <summary>
    ''' Defaults to 1 in DrugoReset; VoRed refuses to save when it is zero or negative.
    ''' </summary>
    Private bZa_Kolku As Decimal
    '------------------------------- 					Events
    Public Event DodeliOdObj(ByVal ImeArt As String)
    Public Event SmenetBroj()
    '------------------------------- 					Overrides
    Public Overrides Function InternoIme() As String
        Return "Sostav"
    End Function
    ''' <summary>
    ''' Clears both key parts, so KompletenKluc returns False until both are set again.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifArt = ""
        bKontrSer = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifArt = Sifra
    End Sub
    ''' <summary>
    ''' Resets only the non-key fields. Raising DodeliOdObj with an empty name lets listeners clear
    ''' the displayed article name right away.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeArt = ""
        bDatum_Sostav = Today
        bZa_Kolku = 1
        ' ReDim to -1 gives an empty array, so the For loop in DodatnoNov runs zero times and
        ' StavkiSur returns an empty array instead of Nothing.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj("")      'Za Brzo Menuvanje Ako Nema nicanje
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj(bImeArt)
    End Sub
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    ''' <summary>
    ''' Only sets the procedure name and passes no parameters; the item rows themselves are written
    ''' by DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniSostav"
            .Parameters.Clear()
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniSostav"
            .Parameters.Clear()
        End With
    End Sub
    ''' <summary>
    ''' Clears the collection first because the same command object is reused from call to call, so
    ''' parameters must not pile up. Both key parts go in under fixed names.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", bKontrSer))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiSostavKontr"
            Call ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Checks run in order and only the first failure is reported; for example, an empty article
    ''' code together with Za_Kolku = 0 yields just the article-code message. The message is built
    ''' from resource strings: "not entered", then "field", then the field name.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNevnes As String = resTek.GetStrRob("nevneseno")
        Dim sPole As String = resTek.GetStrRob("pole")
        Dim sPorNaz As String = ""

        If Me.eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        ElseIf bSifArt = "" Then
            sPorNaz = resTek.GetStrRob("m-sifart")
        ElseIf bZa_Kolku <= 0 Then
            sPorNaz = resTek.GetStrRob("m-zakolku")
        End If
        If sPorNaz <> "" Then NasaGreska.Poraka = sNevnes & sPole & sPorNaz : Return False
        Return True
    End Function
    ''' <summary>
    ''' When DaliSifra is True the key columns are also copied from the row. An exception is shown
    ''' in a message box and swallowed, so fields assigned before the failing column keep their new
    ''' values and later ones keep their old values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim n As Integer = -1
        Try
            If DaliSifra = True Then
                bSifArt = sqlRead.Item("Sifra_Art")
                bKontrSer = sqlRead.Item("KontrSer")
            End If
            bZa_Kolku = Konv.ObjVoDec(sqlRead.Item("Za_Kolku"))
            bDatum_Sostav = sqlRead.Item("Datum_Sostav")
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens its own reader on the given connection with the current key and rebuilds bStavki from
    ''' every returned row. The array starts with 21 slots (0 to 20) and is trimmed to the row count
    ''' at the end.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim cmTek As New SqlClient.SqlCommand
        Dim wBroj As Integer = -1
        Dim wMax As Integer = 20
        ReDim bStavki(wMax)

        With cmTek
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSostavKontr"
            Call ParamOpst(cmTek)
        End With

        Dim sqlRead As SqlClient.SqlDataReader = cmTek.ExecuteReader
        Do Until sqlRead.Read = False
            wBroj += 1
            ' Growth example: rows 1 to 21 fill indexes 0 to 20. On the 22nd row wBroj is 21,
            ' which exceeds wMax, so wMax becomes 120 and the array is resized while keeping its
            ' contents.
            If wBroj > wMax Then wMax += 100 : ReDim Preserve bStavki(wMax)
            With bStavki(wBroj)
                .Sifra_Sur = sqlRead.Item("Sifra_Sur")
                .ImeSur = sqlRead.Item("Imesur")
                .Kolicina = sqlRead.Item("Ima_kolic")
                .VodeckiArtikl = Konv.ObjVoStr(sqlRead.Item("VodeckiArtikal"))
                .EdMeraSur = Konv.ObjVoStr(sqlRead.Item("EdMeraSur"))
            End With
        Loop
        ' Trims to the rows actually read; with no rows wBroj stays -1, which gives an empty
        ' array.
        sqlRead.Close() : ReDim Preserve bStavki(wBroj)
    End Sub
    ''' <summary>
    ''' SebePodigni True loads by the object's own key fields. False loads by pSifArt and pKontrSer,
    ''' which the public Podigni overload stores just before calling the base class.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniSostavKontr"
            If SebePodigni = True Then
                Call ParamOpst(MojCmd)
            Else
                Call ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Runs one stored procedure call per item whose Sifra_Sur is not empty, and skips blank items.
    ''' Example: with three items where the middle one is blank, two calls run. ParamOpst clears the
    ''' parameters on every pass, so each call carries only its own row plus the repeated header
    ''' values.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            For n As Integer = 0 To UBound(bStavki)
                If bStavki(n).Sifra_Sur <> "" Then
                    .CommandText = "SP_ZacuvajSostavKontr"
                    Call ParamOpst(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Sostav", bDatum_Sostav))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_sur", bStavki(n).Sifra_Sur))
                    .Parameters.Add(New SqlClient.SqlParameter("@Ima_Kolic", bStavki(n).Kolicina))
                    .Parameters.Add(New SqlClient.SqlParameter("@VodeckiArtikal", bStavki(n).VodeckiArtikl))
                    .Parameters.Add(New SqlClient.SqlParameter("@Za_Kolku", bZa_Kolku))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' The order matters: deleting first removes every stored row for the key, so DodatnoNov leaves
    ''' exactly the current items. Inserting first would have the new rows removed by the delete.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Call DodatnoBrisi(MojCmd)
        Call DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiSostavKontr"
            Call ParamOpst(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", pKontrSer))
        End With
    End Sub
    ''' <summary>
    ''' Both key parts must be non-empty; GledajBroj is not used here.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifArt = "" OrElse bKontrSer = "" Then Return False
        Return True
    End Function
    Private pSifArt As String
    Private pKontrSer As String
    ''' <summary>
    ''' Key values are copied into pSifArt and pKontrSer before the base load. Passing False makes
    ''' ParamPodigni read the key from these fields rather than from the object's own key.
    ''' </summary>
    Public Overloads Function Podigni(ByRef Sifra_Art As String, _
                            ByRef KontrSer As String, _
                              ByVal OpcPostoi As PodigniOpcii, _
                              ByRef NasaGreska As Greski) As Boolean
        pSifArt = Sifra_Art : pKontrSer = KontrSer
        Return MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function
    ''' <summary>
    ''' Passes Nothing as the error holder, so a failure from this self-triggered load is not
    ''' reported to the caller of the property setter.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Return MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function
    
    '------------------------------- 					Svojstva
    Public Property Sifra_Art() As String
        Get
            Return bSifArt
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before storing. A load starts as soon as both key parts are
            ' non-empty. If KontrSer already holds a value, changing Sifra_Art loads at once using
            ' the old KontrSer.
            bSifArt = Value.Trim
            If Me.KompletenKluc(True) = True Then
                Call SebePodigni()
            End If
        End Set
    End Property
    Public Property KontrSer() As String
        Get
            Return bKontrSer
        End Get
        Set(ByVal Value As String)
            bKontrSer = Value.Trim
            If Me.KompletenKluc(True) = True Then
                Call SebePodigni()
            End If
        End Set
    End Property
    Public Property StavkiSur() As Sostav()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As Sostav())
            ' Assigning Nothing stores Nothing without flagging a change. Otherwise the incoming
            ' array is copied into a new array d, and the caller's array itself is not kept.
            If Value Is Nothing Then bStavki = Nothing : Exit Property
            Dim iUBound As Integer = UBound(Value)
            Dim d(iUBound) As Sostav
            Array.Copy(Value, d, iUBound + 1)
            ' When the length differs, ReDim replaces bStavki with default elements. Every
            ' incoming item that differs from a default element is then copied in and flagged.
            If bStavki Is Nothing OrElse d.Length <> bStavki.Length Then
                ReDim bStavki(iUBound)
            End If
            For n As Integer = 0 To iUBound
                ' Only differing slots are replaced and flagged. Example: with equal lengths and
                ' only index 2 changed, one element is replaced and ObrabCepnat runs once.
                If d(n).Equals(bStavki(n)) = True Then
                Else  'Ne se isti
                    bStavki(n) = d(n) : Me.ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    Public Property Datum_Sostav() As Date
        Get
            Return bDatum_Sostav
        End Get
        Set(ByVal Value As Date)
            ' Any assignment flags the object as changed, even when the value is the same.
            bDatum_Sostav = Value : Call ObrabCepnat(True)
        End Set
    End Property
    Public Property Za_Kolku() As Decimal
        Get
            Return bZa_Kolku
        End Get
        Set(ByVal Value As Decimal)
            bZa_Kolku = Value : Call ObrabCepnat(True)
        End Set
    End Property
    
End Class
''' <summary>
''' Same pattern keyed by article code alone. The loaded rows also give a total price, a percentage
''' and formula codes. DrugPodigni can load another article's items so they are saved under the
''' current article.
''' </summary>
Public Class BazaSostav
    Inherits BazaOpstObj
    '------------------------------- 					Data
    Private bSifArt As String
    Private bImeArt As String
    Private bStavki() As Sostav
    ''' <summary>
    ''' Sum of Kolicina * Cena over the loaded items. VoRed requires it to be greater than zero.
    ''' </summary>
    Private bVkCena As Decimal
    ''' <summary>
    ''' Set from every loaded row in turn, so the value from the last row is the one kept.
    ''' </summary>
    Private bFiraProc As Decimal
    Private bZa_Kolku As Decimal
    '------------------------------- 					Events
    Public Event DodeliOdObj(ByVal ImeArt As String)
    Public Event SmenetBroj()
    '------------------------------- 					Overrides
    Public Overrides Function InternoIme() As String
        Return "Sostav"
    End Function
    Protected Overrides Sub KlucReset()
        bSifArt = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifArt = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bVkCena = 0
        bImeArt = ""
        bFiraProc = 0
        bZa_Kolku = 1
        sOdart = ""
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj("")      'Za Brzo Menuvanje Ako Nema nicanje
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj(bImeArt)
    End Sub
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    ''' <summary>
    ''' ParamOpst in this class only clears the parameters, so the header procedure gets no
    ''' arguments here.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniSostav"
            Call ParamOpst(MojCmd)
        End With
       
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniSostav"
            Call ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
        End With
    End Sub
    ''' <summary>
    ''' The order is article code, then total price, then Za_Kolku; for example, a zero total price
    ''' is reported even when Za_Kolku is also zero.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNevnes As String = resTek.GetStrRob("nevneseno")
        Dim sPole As String = resTek.GetStrRob("pole")
        Dim sPorNaz As String = ""
        
        If Me.eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        ElseIf bSifArt = "" Then
            sPorNaz = resTek.GetStrRob("m-sifart")
        ElseIf bVkCena <= 0 Then
            sPorNaz = resTek.GetStrRob("meni-cena")
        ElseIf bZa_Kolku <= 0 Then
            sPorNaz = resTek.GetStrRob("m-zakolku")
        End If
        If sPorNaz <> "" Then NasaGreska.Poraka = sNevnes & sPole & sPorNaz : Return False
        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim n As Integer = -1
        Try
            If DaliSifra = True Then bSifArt = sqlRead.Item("Sifra_Art")
            bZa_Kolku = Konv.ObjVoDec(sqlRead.Item("Za_Kolku"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The total price is reset to 0 before the rows are read, so a reload does not add onto an old
    ''' sum. The Finally block closes the reader even when reading a column throws.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim cmTek As New SqlClient.SqlCommand
        Dim wBroj As Integer = -1
        Dim wMax As Integer = 20
        ReDim bStavki(wMax)
        bVkCena = 0
        
        With cmTek
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
        End With

        Dim sqlRead As SqlClient.SqlDataReader = cmTek.ExecuteReader
        Try
        Do Until sqlRead.Read = False
            wBroj += 1
            If wBroj > wMax Then wMax += 100 : ReDim Preserve bStavki(wMax)
            With bStavki(wBroj)
                .Sifra_Sur = sqlRead.Item("Sifra_Sur")
                .ImeSur = sqlRead.Item("Imesur")
                .Kolicina = sqlRead.Item("Ima_kolic")
                .Cena = sqlRead.Item("Cena")
                .VodeckiArtikl = Konv.ObjVoStr(sqlRead.Item("VodeckiArtikal"))
                .KolicZbir = Konv.ObjVoStr(sqlRead.Item("KolicZbir"))
                bFiraProc = Konv.ObjVoDec(sqlRead.Item("FiraProc"))
                .EdMeraSur = Konv.ObjVoStr(sqlRead.Item("EdMeraSur"))
                .Sifra_Formula = Konv.ObjVoStr(sqlRead.Item("Sifra_Formula"))
                ' Example: rows with quantity 2 at price 1.5 and quantity 3 at price 4 give a
                ' total of 3 + 12 = 15.
                bVkCena += (.Kolicina * .Cena)
            End With
        Loop
        Finally
            sqlRead.Close()
        End Try
        ' Trims to the rows read; with no rows the array becomes empty and bVkCena stays 0.
        ReDim Preserve bStavki(wBroj)
    End Sub
    
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniSostav"
            .Parameters.Clear()
            If SebePodigni = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
            Else
                Call ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Writes one row per non-blank item. The total price, percentage and Za_Kolku are repeated on
    ''' every row.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            For n As Integer = 0 To UBound(bStavki)
                If bStavki(n).Sifra_Sur <> "" Then
                    .CommandText = "SP_ZacuvajSostav"
                    .Parameters.Clear()
                    ' While sOdart holds a value, the rows are written under that article code
                    ' instead of bSifArt; DrugPodigni fills it and DrugoReset clears it.
                    If sOdart = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bSifArt))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", sOdart))
                    End If
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_sur", bStavki(n).Sifra_Sur))
                    .Parameters.Add(New SqlClient.SqlParameter("@Ima_Kolic", bStavki(n).Kolicina))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", bStavki(n).Cena))
                    .Parameters.Add(New SqlClient.SqlParameter("@Vkcena", bVkCena))
                    .Parameters.Add(New SqlClient.SqlParameter("@VodeckiArtikal", bStavki(n).VodeckiArtikl))
                    .Parameters.Add(New SqlClient.SqlParameter("@KolicZbir", bStavki(n).KolicZbir))
                    .Parameters.Add(New SqlClient.SqlParameter("@FiraProc", bFiraProc))
                    .Parameters.Add(New SqlClient.SqlParameter("@Za_Kolku", bZa_Kolku))
                    ' An empty formula code is sent as a database NULL rather than an empty
                    ' string.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Formula", IIf(bStavki(n).Sifra_Formula = "", DBNull.Value, bStavki(n).Sifra_Formula)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Call DodatnoBrisi(MojCmd)
        Call DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiSostav"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSifArt))
        End With
    End Sub
    ''' <summary>
    ''' Does not clear the parameters itself; ParamPodigni clears them before calling it.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", pSifArt))
        End With
    End Sub
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifArt = "" Then Return False
        Return True
    End Function
    Private pSifArt As String
    Public Overloads Function Podigni(ByRef Sifra_Art As String, _
                              ByVal OpcPostoi As PodigniOpcii, _
                              ByRef NasaGreska As Greski) As Boolean
        pSifArt = Sifra_Art
        Return MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function
    Private Function SebePodigni() As Boolean
        Return MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function
    ''' <summary>
    ''' Article code held by DrugPodigni while another article's composition is loaded, so that
    ''' DodatnoNov can save the items under it.
    ''' </summary>
    Private sOdart As String
    ''' <summary>
    ''' Copies the current article code into sOdart and the article to load from into pSifArt. The
    ''' load then goes through the base class using pSifArt as its key.
    ''' </summary>
    Public Function DrugPodigni(ByRef wSifra_Art As String, _
                              ByVal OpcPostoi As PodigniOpcii, _
                              ByRef NasaGreska As Greski) As Boolean
        ' eCepnat is set to False before the load starts.
        sOdart = bSifArt : pSifArt = wSifra_Art : eCepnat = False
        Return MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function
    '------------------------------- 					Svojstva
    Public Property Sifra_Art() As String
        Get
            Return bSifArt
        End Get
        Set(ByVal Value As String)
            bSifArt = Value.Trim
            If Me.KompletenKluc(True) = True Then
                Call SebePodigni()
            End If
        End Set
    End Property
    Public Property StavkiSur() As Sostav()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As Sostav())
            If Value Is Nothing Then bStavki = Nothing : Exit Property
            Dim iUBound As Integer = UBound(Value)
            Dim d(iUBound) As Sostav
            Array.Copy(Value, d, iUBound + 1)
            If bStavki Is Nothing OrElse d.Length <> bStavki.Length Then
                ReDim bStavki(iUBound)
            End If
            For n As Integer = 0 To iUBound
                If d(n).Equals(bStavki(n)) = True Then
                Else  'Ne se isti
                    bStavki(n) = d(n) : Me.ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

    Public Property VkCena() As Decimal
        Get
            Return bVkCena
        End Get
        Set(ByVal Value As Decimal)
            ' Assigning a value here does not call ObrabCepnat, unlike StavkiSur, so it does not
            ' on its own flag the object as changed.
            bVkCena = Value
        End Set
    End Property
    Public Property FiraProc() As Decimal
        Get
            Return bFiraProc
        End Get
        Set(ByVal Value As Decimal)
            bFiraProc = Value
        End Set
    End Property
    Public Property Za_Kolku() As Decimal
        Get
            Return bZa_Kolku
        End Get
        Set(ByVal Value As Decimal)
            bZa_Kolku = Value
        End Set
    End Property
    Public Shared Function Potreben_Li_e_Dezen(ByVal wSifArt As String) As Boolean
        Dim Poteb As Boolean = False
        Dim MojCmd As New SqlClient.SqlCommand
        Dim wBroj As Integer
        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Potreben_Li_E_Dezen"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolku_So_Dezen", SqlDbType.Int))
                .Parameters.Item("@Kolku_So_Dezen").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                ' The return value is read through the parameter marked ReturnValue; the output
                ' count is read only when it is 0.
                If Convert.ToInt32(.Parameters.Item("@Greska").Value) = 0 Then
                    wBroj = Konv.ObjVoInt(MojCmd.Parameters.Item("@Kolku_So_Dezen").Value)
                    If wBroj > 0 Then Poteb = True Else Poteb = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        Return Poteb
    End Function
End Class
