' Holds three record types that load from and save to SQL Server through stored procedures. Each
' one plugs its key handling, command parameters, validation and field mapping into the shared
' load and save cycle of BazaOpstObj. BazaPelveLinSostav keys a composition by article code plus
' color code and keeps its component rows in an array. That array is read after the header,
' deleted and reinserted on update, and can be filled from another article and color through
' DrugPodigni. BazaBankSmetki and BazaBanki are flat records that load through a generic procedure
' taking the key and a table name. Their field setters, and StavkiSur, call ObrabCepnat(True) only
' when the stored value differs.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.ComponentModel

''' <summary>
''' Composition record keyed by article code plus color code. The header insert and update run
''' SP_ZacuvajNisto with no parameters, so the saved content is the component rows written by
''' DodatnoNov.
''' </summary>
Public Class BazaPelveLinSostav
    Inherits BazaOpstObj

    ''' <summary>
    ''' One component row as read by PodigniDodatno. Only Sifra_Sur, Sifra_Sur_Boja, Kolicina and
    ''' Oznaka_Boja are written back; the name and unit fields come only from the read procedure.
    ''' </summary>
    Public Structure SostavPelveLin
        Public Sifra_Sur As String
        Public ImeSur As String
        ''' <summary>
        ''' Kept as text. DodatnoNov sends an empty value as NULL and otherwise converts it with
        ''' Konv.ObjVoInt.
        ''' </summary>
        Public Sifra_Sur_Boja As String
        Public ImeSurBoja As String
        Public Kolicina As Decimal
        Public Edm As String
        Public Oznaka_Boja As String
    End Structure

    ''' <summary>
    ''' Carries the loaded color name to listeners. DrugoReset sends an empty string so they clear
    ''' it.
    ''' </summary>
    Public Event DodeliOdObj(ByVal ImeBoja As String)
    Public Event SmenetBroj()

    ''' <summary>
    ''' Own key: bSifArt and bSifBoja together identify the record, and KompletenKluc requires both
    ''' to be non-empty.
    ''' </summary>
    Private bSifArt As String
    Private bSifBoja As String
    Private bImeBoja As String

    ''' <summary>
    ''' Component rows: reset to a zero-length array, filled by PodigniDodatno, replaced through
    ''' StavkiSur.
    ''' </summary>
    Private bStavki() As SostavPelveLin

    ''' <summary>
    ''' Key given to the public Podigni overload. ParamPodigni uses it only when neither a self-load
    ''' nor an other-record load is running.
    ''' </summary>
    Private pSifArt As String
    Private pSifBoja As String

    ''' <summary>
    ''' Other-record key, set only for the duration of DrugPodigni. While either part is non-empty,
    ''' Smesti keeps the own key and color name, and ParamPodigni routes through ParamKluc.
    ''' </summary>
    Private sOdArt As String
    Private sOdBoja As String

    Public Overrides Function InternoIme() As String
        Return "SostavPelveLin"
    End Function

    Protected Overrides Sub KlucReset()
        bSifArt = ""
        bSifBoja = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifArt = Sifra
    End Sub

    ''' <summary>
    ''' Empties the rows to a zero-length array rather than Nothing, so UBound gives -1 and the loop
    ''' in DodatnoNov runs zero times.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeBoja = ""
        sOdArt = ""
        sOdBoja = ""
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj("")
    End Sub


    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj(bImeBoja)
    End Sub

    ''' <summary>
    ''' Public way to flag the record as changed without editing any field.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' Header insert and update both run the same parameterless procedure; the rows themselves go
    ''' through DodatnoNov and DodatnoIzm.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
    End Sub


    ''' <summary>
    ''' An undefined state fails with the literal message Nedefiniran. A missing color code fails
    ''' with a message built from the not-entered, field and color resource strings. The article
    ''' code is not checked here.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Opisce As String
        Dim strobr As String
        Dim strpole As String

        With resTek
            strobr = .GetStrRob("nevneseno")
            strpole = .GetStrRob("pole")
        End With
        Opisce = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If
        If bSifBoja = "" Then
            Opisce = resTek.GetStrRob("boja")
        End If
        If Opisce <> "" Then
            NasaGreska.Poraka = strobr & strpole & Opisce
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Header fields are taken from the reader only when no other-record load is running, so
    ''' DrugPodigni brings in rows without changing this record's key or color name. Read errors are
    ''' shown in a message box and then swallowed.
    ''' </summary>
    Protected Overloads Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Dim iDojde As Integer = -1
        Try
            If DaliSifra AndAlso sOdArt = "" AndAlso sOdBoja = "" Then
                bSifArt = Convert.ToString(sqlRead.Item("Sifra_Art"))
                bSifBoja = Convert.ToString(sqlRead.Item("Sifra_Boja"))
            End If
            If sOdArt = "" AndAlso sOdBoja = "" Then bImeBoja = Convert.ToString(sqlRead.Item("ImeBoja"))

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Reads the component rows for the key chosen by ParamKluc into bStavki. The array starts with
    ''' bound 20 and grows by 100 whenever the next index passes the bound, then is trimmed to the
    ''' row count. Example: 25 rows raise the bound to 120 at index 21 and end trimmed to bound 24.
    ''' No rows leave bound -1, which is an empty array.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand()
        Dim iDojdeTranD As Integer = -1
        Dim iMaxStav As Integer = 20
        Dim ijat As Integer
        Dim sqlRead As SqlDataReader
        ReDim bStavki(iMaxStav)
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniSostPelveLinStavki"
            ParamKluc(MojCmd)
        End With
        sqlRead = MojCmd.ExecuteReader()
        While sqlRead.Read
            iDojdeTranD += 1
            If iDojdeTranD > iMaxStav Then
                iMaxStav = iMaxStav + 100
                ReDim Preserve bStavki(iMaxStav)
            End If
            ijat = iDojdeTranD
            bStavki(ijat).Sifra_Sur = Convert.ToString(sqlRead.Item("Sifra_Sur"))
            bStavki(ijat).ImeSur = Convert.ToString(sqlRead.Item("ImeSur"))
            bStavki(ijat).Sifra_Sur_Boja = Convert.ToString(sqlRead.Item("Sifra_Boja_Sur"))
            bStavki(ijat).ImeSurBoja = Convert.ToString(sqlRead.Item("ImeBojaSur"))
            bStavki(ijat).Kolicina = Konv.ObjVoDec(sqlRead.Item("Kolic"))
            bStavki(ijat).Edm = Convert.ToString(sqlRead.Item("EdMera"))
            bStavki(ijat).Oznaka_Boja = Convert.ToString(sqlRead.Item("Oznaka_Boja"))
        End While
        ' Closed after the loop so the same connection can run later commands.
        sqlRead.Close()
        ReDim Preserve bStavki(iDojdeTranD)
    End Sub


    ''' <summary>
    ''' A self-load or an other-record load uses ParamKluc, while a load through the public Podigni
    ''' overload uses the stored pSif* key. Example: DrugPodigni sets sOdArt, so the other key is
    ''' sent even when SebePodigni is False.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniSostavPelveLin"
            If SebePodigni OrElse sOdArt <> "" OrElse sOdBoja <> "" Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Inserts one row per entry with a non-empty Sifra_Sur, reusing the caller's command.
    ''' ParamKluc clears the parameters on each pass, so the row parameters are appended to a fresh
    ''' key. Entries with an empty material code are skipped without notice.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStavki)
                If bStavki(i).Sifra_Sur <> "" Then
                    .CommandText = "SP_ZacuvajSostavPelveLin"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Sifra_sur", bStavki(i).Sifra_Sur))
                    .Parameters.Add(New SqlParameter("@Sifra_Boja_Sur", IIf(bStavki(i).Sifra_Sur_Boja = "", DBNull.Value, Konv.ObjVoInt(bStavki(i).Sifra_Sur_Boja))))
                    .Parameters.Add(New SqlParameter("@Kolic", bStavki(i).Kolicina))
                    ' An empty color mark is sent as NULL; any other value is sent as the text
                    ' itself.
                    .Parameters.Add(New SqlParameter("@Oznaka_Boja", IIf(bStavki(i).Oznaka_Boja = "", DBNull.Value, bStavki(i).Oznaka_Boja)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Updates by deleting every stored row for the key and inserting the current array again, so
    ''' removed and reordered rows follow bStavki.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Deletes all rows for the key chosen by ParamKluc in a single call.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiSostPelveLinStavki"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function


    ''' <summary>
    ''' The other-record key is used only when both of its parts are non-empty; if just one is set,
    ''' the own key is sent. The color code is converted with Konv.ObjVoInt, and the article code
    ''' stays text.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            If sOdArt <> "" AndAlso sOdBoja <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art", sOdArt))
                .Parameters.Add(New SqlParameter("@Sifra_Boja", Konv.ObjVoInt(sOdBoja)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art", bSifArt))
                .Parameters.Add(New SqlParameter("@Sifra_Boja", Konv.ObjVoInt(bSifBoja)))
            End If
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", pSifArt))
            .Parameters.Add(New SqlParameter("@Sifra_Boja", Konv.ObjVoInt(pSifBoja)))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is not consulted; the key is complete once both parts are non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifBoja = "" OrElse bSifArt = "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads by a key the caller supplies without first changing bSifArt or bSifBoja. The key
    ''' travels through pSifBoja and pSifArt to ParamKluc_OdParam.
    ''' </summary>
    Public Overloads Function Podigni(ByRef Sifra_Boja As String, ByRef Sif_Art As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifBoja = Sifra_Boja
        pSifArt = Sif_Art
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Reloads by the own key with option PostoiNepostoi and no error object. The key setters call
    ''' it once both parts are filled.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function

    ''' <summary>
    ''' Loads the rows of another article and color into this record. sOd* are set for the call, so
    ''' ParamKluc sends them and Smesti leaves the header alone. They are cleared afterwards so
    ''' later saves use the own key. eCepnat is cleared before the load.
    ''' </summary>
    Public Function DrugPodigni(ByRef Sifra_Boja As String, ByRef Sif_Art As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        sOdBoja = Sifra_Boja
        sOdArt = Sif_Art
        Me.eCepnat = False
        DrugPodigni = Podigni(False, OpcPostoi, NasaGreska)
        sOdArt = ""
        sOdBoja = ""
    End Function


    ''' <summary>
    ''' Setting either key part trims it and, once both parts are present, reloads the record at
    ''' once. This setter does not call ObrabCepnat.
    ''' </summary>
    Public Property Sif_Art() As String
        Get
            Return bSifArt
        End Get
        Set(ByVal Value As String)
            bSifArt = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Boja() As String
        Get
            Return bSifBoja
        End Get
        Set(ByVal Value As String)
            bSifBoja = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set

    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, so element edits made through it skip the
    ''' change flag.
    ''' </summary>
    Public Property StavkiSur() As SostavPelveLin()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As SostavPelveLin())
            ' Nothing clears the rows. The change is flagged only if there were rows to lose or
            ' the array was Nothing.
            If Value Is Nothing Then
                If bStavki Is Nothing OrElse bStavki.Length > 0 Then
                    ObrabCepnat(True)
                End If
                ReDim bStavki(-1)
            Else
                Dim i As Integer
                Dim iMax As Integer = UBound(Value)
                Dim bNovStavki(iMax) As SostavPelveLin
                ' Copies the incoming rows, so later changes the caller makes to its array do
                ' not reach bStavki. This holds because SostavPelveLin is a structure.
                Array.Copy(Value, bNovStavki, iMax + 1)
                ' A different length reallocates bStavki without Preserve, so every slot starts at
                ' its default value before the loop below compares them.
                If bStavki Is Nothing OrElse bNovStavki.Length <> bStavki.Length Then
                    ReDim bStavki(iMax)
                End If
                For i = 0 To iMax
                    ' Equals on a structure compares all fields, so only rows with a changed field
                    ' are replaced, and each replacement flags the record as changed.
                    If Not bNovStavki(i).Equals(bStavki(i)) Then
                        bStavki(i) = bNovStavki(i)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

End Class


''' <summary>
''' Bank account record keyed by bKojaSmetka. It loads through the shared SP_PodigniMatic with table
''' name BankSmetki and saves through its own insert, update and delete procedures.
''' </summary>
Public Class BazaBankSmetki
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bKojaSmetka As String

    Private bBanka As String
    Private bSmetka As String
    Private bSwift As String
    Private bIBAN As String



    Public Overrides Function InternoIme() As String
        Return "BankSmetki"
    End Function

    Protected Overrides Sub KlucReset()
        bKojaSmetka = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bKojaSmetka = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bBanka = ""
        bSmetka = ""
        bSwift = ""
        bIBAN = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The key passed ByRef is sent unchanged together with the table name.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_pod As String)
        With MojCmd
            pSifra_pod = pSifra_pod
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_pod))
            .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajBankSmetki"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniBankSmetki"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Insert and update send the same five parameters, key included.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@KojaSmetka", bKojaSmetka))
            .Parameters.Add(New SqlParameter("@Banka", bBanka))
            .Parameters.Add(New SqlParameter("@Smetka", bSmetka))
            .Parameters.Add(New SqlParameter("@Swift", bSwift))
            .Parameters.Add(New SqlParameter("@IBAN", bIBAN))
        End With

    End Sub

    ''' <summary>
    ''' Adds only the key to the command used for deletion.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiBankSmetki"
            .Parameters.Add(New SqlParameter("@KojaSmetka", bKojaSmetka))
        End With
    End Sub


    ''' <summary>
    ''' Fails for an undefined record or an empty bank name. The message joins the not-entered and
    ''' field resource strings with the bank label.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Opisce As String
        Dim strobr As String
        Dim strpole As String

        With resTek
            strobr = .GetStrRob("nevneseno")
            strpole = .GetStrRob("pole")
        End With
        Opisce = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If
        If bBanka = "" Then
            Opisce = resTek.GetStrRob("m-banka")
        End If
        If Opisce <> "" Then
            NasaGreska.Poraka = strobr & strpole & Opisce
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The key is taken from the reader only when DaliSifra is set, and all text fields are trimmed
    ''' on load. If a column read fails, the fields after it keep their previous values.
    ''' </summary>
    Protected Overloads Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bKojaSmetka = Convert.ToString(sqlRead.Item("KojaSmetka")).Trim()
            End If
            bBanka = Convert.ToString(sqlRead.Item("Banka")).Trim()
            bSmetka = Convert.ToString(sqlRead.Item("Smetka")).Trim()
            bSwift = Convert.ToString(sqlRead.Item("Swift")).Trim()
            bIBAN = Convert.ToString(sqlRead.Item("IBAN")).Trim()

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Private Sub SmestiBarKodovi(ByVal sqlReadbark As SqlDataReader)
    End Sub


    ''' <summary>
    ''' Read-only: the key changes only through SmestiKluc, KlucReset and loading.
    ''' </summary>
    Public ReadOnly Property KojaSmetka() As String
        Get
            Return bKojaSmetka
        End Get
    End Property

    Public Property Banka() As String
        Get
            Return bBanka
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            nVrednost = Trim(Value)
            ' The comparison uses the trimmed value, so input that differs only in outer spaces
            ' does not flag a change. Example: with ABC stored, input " ABC " leaves the record
            ' unflagged.
            If nVrednost <> bBanka Then
                bBanka = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Smetka() As String
        Get
            Return bSmetka
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            ' Unlike the other setters, Smetka is stored untrimmed, so a value differing only by
            ' spaces counts as a change, while Smesti trims it on load.
            nVrednost = Value

            If nVrednost <> bSmetka Then
                bSmetka = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Swift() As String
        Get
            Return bSwift
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            nVrednost = Trim(Value)
            If nVrednost <> bSwift Then
                bSwift = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property IBAN() As String
        Get
            Return bIBAN
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            nVrednost = Trim(Value)
            If nVrednost <> bIBAN Then
                bIBAN = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property


End Class

''' <summary>
''' Bank record keyed by bSifra_Ban. Loads and deletes go through the generic SP_PodigniMatic and
''' SP_BrisiMatic with table name Banki; insert and update use their own procedures.
''' </summary>
Public Class BazaBanki
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifra_Ban As String

    Private bImeBan As String
    Private bZiro As String
    Private bZabel As String
    Private bDDVBroj As String

    Public Overrides Function InternoIme() As String
        Return "Banki"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Ban = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Ban = Sifra
    End Sub

    ''' <summary>
    ''' Unlike the other two classes, reset raises no DodeliOdObj event; listeners hear only through
    ''' DodatnoRaise.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeBan = ""
        bZiro = ""
        bZabel = ""
        bDDVBroj = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The key is normalized with TekProm.SrediSifra and written back through ByRef, so the caller
    ''' sees the same code that is sent to the procedure.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Ban As String)
        With MojCmd
            pSifra_Ban = Convert.ToString(TekProm.SrediSifra(pSifra_Ban, 6))
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_Ban))
            .Parameters.Add(New SqlParameter("@Tabela", "Banki"))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajBanki"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniBanki"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Ban", bSifra_Ban))
            .Parameters.Add(New SqlParameter("@ImeBanka", bImeBan))
            .Parameters.Add(New SqlParameter("@ZiroSkaNBRM", bZiro))
            .Parameters.Add(New SqlParameter("@Zabeleska", bZabel))
            .Parameters.Add(New SqlParameter("@DanocenBr", bDDVBroj))
        End With

    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Ban))
            .Parameters.Add(New SqlParameter("@Tabela", "Banki"))
        End With
    End Sub


    ''' <summary>
    ''' Requires a bank name. The label for the missing field comes from resource key m-ImePodGr.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Opisce As String
        Dim strobr As String
        Dim strpole As String

        With resTek
            strobr = .GetStrRob("nevneseno")
            strpole = .GetStrRob("pole")
        End With
        Opisce = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If
        If bImeBan = "" Then
            Opisce = resTek.GetStrRob("m-ImePodGr")
        End If
        If Opisce <> "" Then
            NasaGreska.Poraka = strobr & strpole & Opisce
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Values pass through Konv.ObjVoStr before trimming. If a read fails, the error is shown in a
    ''' message box and the fields not yet read keep their previous values.
    ''' </summary>
    Protected Overloads Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Ban = Konv.ObjVoStr(sqlRead.Item("Sifra_Ban")).Trim()
            End If
            bImeBan = Konv.ObjVoStr(sqlRead.Item("ImeBanka")).Trim()
            bZiro = Konv.ObjVoStr(sqlRead.Item("ZiroSkaNBRM")).Trim()
            bZabel = Konv.ObjVoStr(sqlRead.Item("Zabeleska")).Trim()
            bDDVBroj = Konv.ObjVoStr(sqlRead.Item("DanocenBr")).Trim()

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Private Sub SmestiBarKodovi(ByVal sqlReadbark As SqlDataReader)
    End Sub


    ''' <summary>
    ''' Read-only: the key changes only through SmestiKluc, KlucReset and loading.
    ''' </summary>
    Public ReadOnly Property SifBan() As String
        Get
            Return bSifra_Ban
        End Get
    End Property

    Public Property ImeBan() As String
        Get
            Return bImeBan
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            nVrednost = Trim(Value)
            If nVrednost <> bImeBan Then
                bImeBan = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Ziro() As String
        Get
            Return bZiro
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            nVrednost = Trim(Value)
            If nVrednost <> bZiro Then
                bZiro = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Zabel() As String
        Get
            Return bZabel
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            nVrednost = Trim(Value)
            If nVrednost <> bZabel Then
                bZabel = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DDVBroj() As String
        Get
            Return bDDVBroj
        End Get
        Set(ByVal Value As String)
            Dim nVrednost As String
            nVrednost = Trim(Value)
            If nVrednost <> bDDVBroj Then
                bDDVBroj = nVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
