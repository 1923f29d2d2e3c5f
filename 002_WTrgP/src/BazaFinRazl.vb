' Holds one financial-difference document: a key made of an organizational-unit code and a
' document number, header fields (order code, order number, document date) and an array of item
' rows. Setting Broj_dok normalizes the number and loads the document through SebePodigni once the
' key is complete, while setting Sifra_oe clears the number and marks the object undefined.
' ParamPodigni records in pOdParam which key the load uses, and PodigniDodatno reads that flag to
' fetch the rows with the same key. Saving sends a parameterless main command, and the rows are
' written afterwards, row by row, in DodatnoNov and DodatnoIzm.
Option Strict On
Option Explicit On 
Public Class BazaFinRazl
  Inherits BazaOpstObj

' Ova pole pretstavuva kolekcija od objekti so podatoci
' Stavki od dokumentot
Public Structure FinRazlStavki
    ' Priate da bidat javno dostapni
    Public StSifra_Art As String
    ''' <summary>
    ''' On save, a nonzero StVlez makes the row an entry ("V") and only StVlez is sent; otherwise it
    ''' is an exit ("I") with StIzlez. On load, exactly one of the two is filled and the other is
    ''' zero.
    ''' </summary>
    Public StVlez As Decimal
    Public StIzlez As Decimal
    Public StPTar As String
    Public StPOsn As Decimal
    Public StImeArt As String
    Public StEdMera As String
End Structure

  ' Izvestuva deka vrednostite se dodeleni od objektot
  Public Event DodeliOdObj()
  ' Izvestuva deka brojot e smenet
  Public Event SmenetBroj()

  ' Polinja za klucot
  Private bSifra_oe As String
  Private bBroj_dok As String
  ' Polinja za ureduvanje na drug
  Private bSifra_Nal As String
  ''' <summary>
  ''' Used only when bSifra_Nal is not empty; with an empty order code both order parameters are
  ''' sent as DBNull.
  ''' </summary>
  Private bBroj_Nal As Integer
  Private bDatum_Dok As Date
  ' Polinja za klucot pri podiganje od parametri
  Private pSifra_oe As String
  ''' <summary>
  ''' Set only by the public Podigni overload and converted with Convert.ToInt16 and
  ''' Convert.ToInt32, so they must hold numeric text within those ranges.
  ''' </summary>
  Private pBroj_dok As String
  ' Dali posledno podiganje bese spored parametrite
  Private pOdParam As Boolean
  
''' <summary>
''' An empty document is ReDim(-1), whose UBound is -1, so the loops over it run zero times.
''' CistoDodatnoNov calls UBound on it, so it must hold an array, possibly empty, when saving.
''' </summary>
Private bFinRazlStavki() As FinRazlStavki
    
Public Overrides Function InternoIme() As String
    Return "FinRazl"
End Function

  ' Za vnes reset (da se vratat site vrednosti onakvi do pred da se limitirani)
Protected Overrides Sub KlucReset()
    ' Clears both key parts; SmestiKluc below sets only the unit code and leaves the number as it
    ' is.
    bSifra_oe = ""
    bBroj_dok = ""
  End Sub

  Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
    bSifra_oe = Sifra
  End Sub
  ' Vnes reset (vrakjanje na site vrednosti za vneseniot klucot)
  Public Overrides Sub DrugoReset()
    bSifra_Nal = ""
    bBroj_Nal = 0
    ' Resets the header to today's date and leaves no rows.
    bDatum_Dok = Today
    ReDim bFinRazlStavki(-1)
  End Sub

  Protected Overrides Sub DodatnoRaise()
  End Sub
  ' Vrakjanje na parametri za komanda za podiganje 
  Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
    With MojCmd
      .CommandText = "SP_PodigniRazlFin"
      .Parameters.Clear()
      ' Remembers which key this load uses, because PodigniDodatno runs as a separate command and
      ' must read the rows with the same key as the header.
      pOdParam = Not SebePodigni
      If SebePodigni Then
        ParamKluc(MojCmd)
      Else
        ParamKluc_OdParam(MojCmd)
      End If
    End With
  End Sub

  ' Ja vrakja komandata za pravenje nov zapis
  Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
    With MojCmd
      .CommandText = "SP_ZacuvajNisto"
      ' The main new, edit and delete commands do nothing with data; the rows are written by
      ' DodatnoNov, DodatnoIzm and DodatnoBrisi.
      ParamOpst(MojCmd, True)
    End With
  End Sub
  ' Ja vrakja komandata za menuvanje na postoecki zapis
  Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
    With MojCmd
      .CommandText = "SP_ZacuvajNisto"
      ParamOpst(MojCmd, False)
    End With
  End Sub
  ' Ja vrakja komandata za brisenje
  Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
    With MojCmd
      .CommandText = "SP_ZacuvajNisto"
      .Parameters.Clear()
    End With
  End Sub
  ' Ja vrakja komandata za izmena (edit)
  Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand,ByVal DaliDokrId As Boolean)
        MojCmd.Parameters.Clear()
  End Sub
  ' Ova dava dodatna sostojba posle snimuvanje nov zapis
  Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
    If Not DodatnoNovIzm(MojCmd) Then
      Return False
    End If

    Return True
  End Function
  ' Ova dava dodatna sostojba posle snimuvanje nov zapis
  Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
    ' DodBrs runs first so the rows stored under the key are cleared before the current array is
    ' written; if it fails, nothing is inserted.
    If DodBrs(MojCmd) Then
      If Not DodatnoNovIzm(MojCmd) Then
        Return False
      End If
    Else
      Return False
    End If

    Return True
  End Function
  Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
    Dim Rezult As Boolean
    Dim WKod As Integer

    Rezult = False
    ' Povikuvanje na sp koja gi brise stavkite i vrakja kod za greska
    Try
      With MojCmd
        .CommandText = "sp_BrisiRazlFin"
        .Parameters.Clear()
        ParamKluc(MojCmd)
        .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.Output
        .ExecuteNonQuery()
        WKod = Convert.ToInt32(.Parameters("@Greska").Value)
        If WKod = 0 Then
          Rezult = True
        Else
          Rezult = False
        End If
      End With
    Catch ex As Exception
      MsgBox("DodBrs: " & ex.Message)
    End Try
    Return Rezult
  End Function
  ' Ova dava dodatna funkcionalnost pri snimanje za vnesuvanje parametri
  ' pri snimanje (nov ili izmena) na zapis
  ' Funkcija povikana od DodatnoNov i DodatnoIzm
  Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
    Return CistoDodatnoNov(MojCmd)
  End Function
  ' Dodatno brisenje na stavkite
  Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
    If Not DodBrs(MojCmd) Then
      Return False
    End If
    Return True
  End Function

  Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
    Dim i As Integer

    With MojCmd
      ' The same command object is reused for each row, so its parameters and text are rebuilt
      ' every pass; three rows mean three sp_ZacuvajRazlFin calls. Exceptions are not caught here
      ' and reach the caller, and the function otherwise always returns True.
      For i = 0 To UBound(bFinRazlStavki)
        .Parameters.Clear()
        .CommandText = "sp_ZacuvajRazlFin"
        ParamKluc(MojCmd)
        If bFinRazlStavki(i).StVlez <> 0 Then
          .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", "V"))
          .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Razl", bFinRazlStavki(i).StVlez))
        Else
          .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", "I"))
          .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Razl", bFinRazlStavki(i).StIzlez))
        End If
        If bSifra_Nal = "" Then
          .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", DBNull.Value))
          .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", DBNull.Value))
        Else
          .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nal", bSifra_Nal))
          .Parameters.Add(New SqlClient.SqlParameter("@Broj_nal", bBroj_Nal))
        End If
        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", bDatum_Dok))
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bFinRazlStavki(i).StSifra_Art))
        .Parameters.Add(New SqlClient.SqlParameter("@PTar", bFinRazlStavki(i).StPTar))
        .Parameters.Add(New SqlClient.SqlParameter("@POsn", bFinRazlStavki(i).StPOsn))
        .ExecuteNonQuery()
      Next
    End With
    Return True
  End Function
  Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
    With MojCmd
      ' Convert.ToInt16 throws for an empty or non-numeric unit code or one above 32767.
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
      .Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin", Konv.TxtVoInt(bBroj_dok)))
    End With
  End Sub
  Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
    With MojCmd
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
      ' Unlike ParamKluc, this uses Convert.ToInt32, so the number must be numeric text.
      .Parameters.Add(New SqlClient.SqlParameter("@Broj_RazlFin", Convert.ToInt32(pBroj_dok)))
    End With
  End Sub

  Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
    Dim cmCmd As New SqlClient.SqlCommand
    Dim sqlRead As SqlClient.SqlDataReader = Nothing

    Try
      With cmCmd
        .Connection = cnTek
        .CommandType = CommandType.StoredProcedure
        .CommandText = "SP_PodigniRazlFin"
        .Parameters.Clear()
        If pOdParam Then
          ParamKluc_OdParam(cmCmd)
        Else
          ParamKluc(cmCmd)
        End If
        .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
        .Parameters("@Greska").Direction = ParameterDirection.Output
      End With
      ' The reader is closed before @Greska is read, because ADO.NET fills output parameters only
      ' after the reader is closed. The rows are already assigned by then, so a nonzero error code
      ' leaves them in the array.
      sqlRead = cmCmd.ExecuteReader(CommandBehavior.Default)
      DodeliStavkiOdReader(sqlRead)
      sqlRead.Close()
      If Convert.ToInt32(cmCmd.Parameters("@Greska").Value) <> 0 Then
        MsgBox("Greska - Stavki")
        Exit Sub
      End If

    Catch exPod As Exception
      MessageBox.Show(exPod.GetBaseException.ToString & " " & exPod.Message)

      ' Closes the reader only when the failure happened after it was opened and before the normal
      ' close.
      If (Not (sqlRead Is Nothing)) AndAlso (Not sqlRead.IsClosed) Then
        sqlRead.Close()
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Returns False with the message "Nedefiniran" when the state is undefined, or False when
  ''' NasaGreska already carries a message; otherwise True.
  ''' </summary>
  Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

    Dim msNevneseno As String
    Dim msPole As String
    Dim msRezult As Boolean
    Dim msGreskaTekst As String

    msRezult = False

    msNevneseno = resTek.GetStrRob("nevneseno")
    msPole = resTek.GetStrRob("pole")
    msGreskaTekst = ""

    ' Prvo ja proveruvame sostojbata
    If eSostojba = SostDataObj.Nedefiniran Then
      NasaGreska.Poraka = "Nedefiniran"
      Return False
    End If


    ' Ako najkrajot ima nesto to znaci deka vo nekoe pole ima gresika
    If msGreskaTekst <> "" Then
      NasaGreska.Poraka = msNevneseno & msPole & msGreskaTekst
      Return False
    End If

    If NasaGreska.Poraka <> "" Then
      Return False
    End If

    Return True
  End Function


Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlClient.SqlDataReader)
    Dim RCount As Integer

    RCount = -1
    ReDim bFinRazlStavki(-1)
    
    While sqlRead.Read
      RCount = RCount + 1
      ' The array grows by one element per row; ReDim Preserve keeps the rows already read.
      ReDim Preserve bFinRazlStavki(RCount)
      With bFinRazlStavki(RCount)
        Dim wTip As String
        .StSifra_Art = sqlRead.Item("sifra_art").ToString()
        .StPTar = sqlRead.Item("ptar").ToString()
        .StPOsn = Konv.ObjVoDec(sqlRead.Item("posn"))

        wTip = Konv.ObjVoStr(sqlRead.Item("VlIzl"))
        ' Any VlIzl other than "V" counts as an exit; for example a row with "I" and amount 150
        ' gives StVlez 0 and StIzlez 150.
        If wTip = "V" Then
          .StVlez = Konv.ObjVoDec(sqlRead.Item("iznos_razl"))
          .StIzlez = 0
        Else
          .StVlez = 0
          .StIzlez = Konv.ObjVoDec(sqlRead.Item("iznos_razl"))
        End If

        .StImeArt = sqlRead.Item("imeart").ToString()
        .StEdMera = sqlRead.Item("sedmera").ToString()

        ' The header is taken from the first row only; if the reader returns no rows, the date and
        ' order fields keep their previous values.
        If RCount = 0 Then
          bDatum_Dok = Konv.ObjVoDate(sqlRead.Item("datum_dok"))
          bSifra_Nal = Konv.ObjVoStr(sqlRead.Item("sifrA_nal"))
          bBroj_Nal = Konv.ObjVoInt(sqlRead.Item("broj_nal"))
        End If

      End With
    End While
  End Sub
  Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
  End Sub
  ' Funkcijata vrakja true ako klucot e kompletno vnesen
  ' Ovaa funkcija treba da go proveri toj uslov, zatoa sto ima 
  ' objekti kaj koit klu~ot se sostoi od samo edno pole a ima 
  ' objekti kade klucot ima povekje polinja, pa treba da se 
  ' provei dali se vneseni i dvete polinja
  Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
    ' With GledajBroj False only the unit code is required, which is what SledenBroj needs before
    ' a number exists.
    If bSifra_oe = "" Then
      Return False
    End If
    If GledajBroj AndAlso Me.bBroj_dok = "" Then
      Return False
    End If
    Return True
  End Function
  Public Overloads Function Podigni(ByVal wSifra_oe As String, ByVal wBroj_Dok As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
    ' Gi zacuvuvame parametrite za podiganje
    pSifra_oe = wSifra_oe
    pBroj_dok = wBroj_Dok

    ' Passing False makes ParamPodigni set pOdParam, so the stored parameters are used instead of
    ' the fields. DodeliOdObj is raised whatever the result.
    Podigni = Podigni(False, OpcPostoi, NasaGreska)
    RaiseEvent DodeliOdObj()
  End Function
  ' Go podiga zapisot spored site vneseni vrednosti za klucot
  Private Function SebePodigni() As Boolean
    Dim liGreska As Greski = Nothing
    ' Uses the object's own key; the error details go into a local variable and are discarded, so
    ' callers see only the Boolean.
    SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, liGreska)
    RaiseEvent DodeliOdObj()
    Exit Function
  End Function
  Private Sub SrediBroj()
    ' ja ponistuvame vnesenata vrednost
    If bBroj_dok <> "" Then
      bBroj_dok = ""
      RaiseEvent SmenetBroj()
    End If

    eSostojba = SostDataObj.Nedefiniran
    MojRaise()
  End Sub
  Public Function SledenBroj(ByVal cnTek As SqlClient.SqlConnection) As String
    Dim SledB As String = ""
    Dim sqlRead As SqlClient.SqlDataReader
    Dim sqlPrv As SqlClient.SqlCommand

    If Not KompletenKluc(False) Then
      Return ""
    End If

    sqlPrv = New SqlClient.SqlCommand
    With sqlPrv
      .Connection = cnTek
      .CommandType = CommandType.Text
      ' The next number is the highest one below 400000 plus one; for example, a maximum of 125
      ' gives "126", and no matching rows (MAX returns NULL) gives "1". Without a unit code it
      ' returns "".
      .CommandText = "SELECT MAX(Broj_RazlFin) FROM RazlFin WHERE Sifra_oe = @Sifra_oe and Broj_RazlFin < 400000 "
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", bSifra_oe))
      sqlRead = .ExecuteReader
    End With

    If sqlRead.Read Then
      If sqlRead(0) IsNot DBNull.Value Then
        SledB = Convert.ToString(Convert.ToInt32(sqlRead(0)) + 1)
      End If
    End If
    sqlRead.Close()

    If SledB = "" Then
      SledB = "1"
    End If

    Return SledB
  End Function

  Public Property Sifra_oe() As String
    Get
      Return bSifra_oe
    End Get
    Set(ByVal Value As String)
      Dim wSifra_oe As String

      wSifra_oe = Trim(Value)

      ' go zapisuvame dodaden zapis
      bSifra_oe = wSifra_oe
      ' Changing the unit code always clears the document number through SrediBroj.
      SrediBroj()
      If KompletenKluc(True) Then
        SebePodigni()
      End If
    End Set
  End Property
  Public Property Broj_dok() As String
    Get
      Return bBroj_dok
    End Get
    Set(ByVal Value As String)
      Dim wBroj_ekstroNaz As String
      Dim wBroj As Integer
      wBroj_ekstroNaz = Trim(Value)
      ' Stores the number in canonical text: " 007 " becomes "7", and any text that Konv.TxtVoInt
      ' turns into 0 becomes "". A load starts only once the unit code is also set.
      wBroj = Konv.TxtVoInt(wBroj_ekstroNaz)
      If wBroj = 0 Then
        wBroj_ekstroNaz = ""
      Else
        wBroj_ekstroNaz = wBroj.ToString
      End If
      ' vo bBroja pravime kanonski txt , go snimame
      ' odnosno edinstven zapis za vneseniot int
      bBroj_dok = wBroj_ekstroNaz

      If KompletenKluc(True) Then
        SebePodigni()
      End If
    End Set
  End Property
  Public Property Sifra_nal() As String
    Get
      Return bSifra_Nal
    End Get
    Set(ByVal Value As String)
      ' ObrabCepnat(True) runs only on a real change, so assigning the same order code again has
      ' no effect.
      If Value <> bSifra_Nal Then
        bSifra_Nal = Value
        ObrabCepnat(True)
      End If
    End Set
  End Property

  Public Property Broj_nal() As Integer
    Get
      Return bBroj_Nal
    End Get
    Set(ByVal Value As Integer)
      ' Same rule as Sifra_nal: only a different value marks the object as changed.
      If Value <> bBroj_Nal Then
        bBroj_Nal = Value
        ObrabCepnat(True)
      End If
    End Set
  End Property

  Public Property Datum_dok() As Date
    Get
      Return bDatum_Dok
    End Get
    Set(ByVal Value As Date)
      ' Same rule: only a different date marks the object as changed.
      If Value <> bDatum_Dok Then
        bDatum_Dok = Value
        ObrabCepnat(True)
      End If
    End Set
  End Property

  ' Stavki od razlikite
Public Property FinRazlikiStav() As FinRazlStavki()
  Get
    ' Returns the internal array itself, so changing an element through the returned array changes
    ' the document directly.
    Return bFinRazlStavki
  End Get
  Set(ByVal Value() As FinRazlStavki)
    Dim Ref As Integer
    Dim i As Integer
    ' Nothing sets the rows to Nothing; otherwise the elements are copied as structure values, and
    ' the array is reallocated only when the length differs.
    If Value Is Nothing Then
      bFinRazlStavki = Nothing
      Exit Property
    End If
    Ref = UBound(Value)
    If bFinRazlStavki Is Nothing OrElse Value.Length <> bFinRazlStavki.Length Then
      ReDim bFinRazlStavki(Ref)
    End If

    For i = 0 To Ref
      bFinRazlStavki(i) = Value(i)
    Next

  End Set
End Property
End Class
