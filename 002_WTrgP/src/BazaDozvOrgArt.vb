' Holds the permission rows for one organisational group code and loads and saves them through
' stored procedures, with the key in bSifGrOrg and the rows in bStavki. The code type (PODG, GR,
' DR1 to DR5 or SIF) is fixed when the object is created and decides both the column
' PodigniDodatno reads and the parameter DodatnoNov sends. Setting Sif_GrOrg to a non-empty value
' reloads the object through SebePodigni. The public Podigni overload instead passes its code
' through pSifGrOrg, without setting the key. On change, DodatnoIzm deletes every row of the group
' and then re-inserts the permitted ones.
Imports System.Data.SqlClient

Public Class BazaDozvOrgArt
    Inherits BazaOpstObj

    ''' <summary>
    ''' One permission row. Sifra holds the code for the PODG, GR and DR types, while Sifra_Od,
    ''' Sifra_Do and ImeDo are filled only for SIF. Dozv set to "D" marks the row to be saved.
    ''' </summary>
    Public Structure KoiVred
        Dim Sifra As String
        Dim Ime As String
        Dim Dozv As String
        Dim Sifra_Od As String
        Dim Sifra_Do As String
        Dim ImeDo As String
    End Structure

    Event DodeliOdObj() 'Ja zema svoj PodOb(ite)

    ''' <summary>
    ''' PodigniDodatno and DrugoReset size bStavki to exactly the rows held, so UBound gives the
    ''' last row. pSifGrOrg is used only by the public Podigni overload.
    ''' </summary>
    Dim bSifGrOrg As String, bStavki() As KoiVred
    Dim pSifGrOrg As String 'pomoshna

	''' <summary>
	''' Read once in New, so a later change to TekParam.Tip_DozvOrgArt does not affect an object
	''' that already exists.
	''' </summary>
	Dim bTip_DozvOrgArt As String

    ' ***************************************************************
    ' ******** Interni Rutini i Metodi
    ' ***************************************************************
    Sub New()
		bTip_DozvOrgArt = TekParam.Tip_DozvOrgArt
    End Sub
    Public Overrides Function InternoIme() As String
        Return "DozvOrgArt"
    End Function
    Protected Overrides Sub KlucReset()
        bSifGrOrg = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
    End Sub
    Public Overrides Sub DrugoReset()
        'Reset na svoite polinja
        Redim bStavki(-1)
        ' ReDim to -1 leaves an empty array rather than Nothing, so the UBound loop in DodatnoNov
        ' runs zero times.
        RaiseEvent DodeliOdObj()

    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' This command is sent with no parameters, since ParamOpst only clears them. The rows
            ' themselves are written afterwards by DodatnoNov.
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
        With MojCmd
            .CommandText = "sp_BrisiDozvOrgArt"
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        ' vo slucaj da podatocite se vo ispravna sostojba funkcijava vrakjja true
        ' Ako vo recinicava ima param znaci na greska i ja setira porakata vo NasaGreska.Poraka

        ' Localni na funkcijava
        Dim sPorNedefin As String = resTek.GetStrRob("nevneseno")
        Dim sPorPole As String = resTek.GetStrRob("pole")
        Dim sPor As String

        sPor = ""
        ' An undefined object fails before the key check, with a fixed message rather than a
        ' resource string.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' ZADOLZITELNI SE :
        If bSifGrOrg = "" Then sPor = resTek.GetStrRob("p-gr_orged")
        ' PROVERKI :

        If sPor <> "" Then
            ' The message joins three resource strings: the not-entered text, the field text and
            ' the name of the missing group field.
            NasaGreska.Poraka = sPorNedefin & sPorPole & sPor
            Return False
        End If

        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Dim dVr As Integer = -1
        Try

            If DaliSifra Then
                ' Only the key column is read here; the rows come from PodigniDodatno. Any error
                ' is shown in a message box and swallowed, which leaves the key unchanged.
                bSifGrOrg = Convert.ToString(sqlRead.Item("Sif_GrOrg"))
            End If


        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)

        End Try
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        ' Ovde stavete kod vo koj namesto cel Podig se koristi nekoj drug 
        ' specificen kod. Ova moze da ima sluchaj koga postoi nekoja relacija
        Dim cmdSqlSugest As New SqlCommand
        Dim Vtor As Integer = -1
        Dim vToc As Integer = 100
        ' Rows are gathered in a buffer that grows by 100 at a time and is trimmed at the end.
        ' With 250 rows the buffer starts at indices 0 to 100, grows to 200 when Vtor reaches 101
        ' and to 300 at 201, then is trimmed to 0 to 249. With no rows Vtor stays -1 and the array
        ' ends up empty.
        ReDim bStavki(vToc)
        With cmdSqlSugest
            Dim sqlSugest As SqlDataReader
            Dim sl As Integer
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_PodigniDozvOrgArt"
			Call ParamKluc(cmdSqlSugest)
			' Added after ParamKluc because ParamKluc clears the parameter list first.
			.Parameters.Add(New SqlParameter("@Tip_DozvOrgArt", bTip_DozvOrgArt))
		
            sqlSugest = .ExecuteReader
            'Setiranje na STAVKITE
            Do While sqlSugest.Read
                Vtor += 1
                If Vtor > vToc Then
                    vToc += 100
                    ReDim Preserve bStavki(vToc)
                End If
                sl = Vtor
				' The type picks which code column is read. An unlisted type leaves every code
				' field empty, although Ime and Dozv are still read.
				If bTip_DozvOrgArt = "PODG" Then
		   		   bStavki(sl).Sifra = Konv.ObjVoStr(sqlSugest.Item("Sifra_Podg"))
				ElseIf bTip_DozvOrgArt = "GR" Then
                   bStavki(sl).Sifra = Konv.ObjVoStr(sqlSugest.Item("Sifra_Gr"))
 				ElseIf bTip_DozvOrgArt = "DR1" OrElse bTip_DozvOrgArt = "DR2" OrElse bTip_DozvOrgArt = "DR3" OrElse bTip_DozvOrgArt = "DR4" OrElse bTip_DozvOrgArt = "DR5" Then
                   	bStavki(sl).Sifra = Konv.ObjVoStr(sqlSugest.Item("Sifra_Sini"))
				   Elseif bTip_DozvOrgArt = "SIF" then
				   bStavki(sl).Sifra_Od = Konv.ObjVoStr(sqlSugest.Item("Sifra_Od"))
                   bStavki(sl).Sifra_Do = Konv.ObjVoStr(sqlSugest.Item("Sifra_Do"))
				   bStavki(sl).ImeDo = Konv.ObjVoStr(sqlSugest.Item("ImeDo")) 
				   End If
                bStavki(sl).Ime = Konv.ObjVoStr(sqlSugest.Item("Ime"))
 				bStavki(sl).Dozv = Konv.ObjVoStr(sqlSugest.Item("DOzv"))
            Loop
            ReDim Preserve bStavki(Vtor)
            sqlSugest.Close()
        End With
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            ' Ovde specificniot kod sto treba da go naprajte
            .CommandText = "sp_PodigniDozvorgArt"
			' When the object loads itself, the stored key is sent. Otherwise the list is cleared
			' and the code that the public Podigni overload left in pSifGrOrg is sent instead.
			If SebePodigni Then
				Call ParamKluc(MojCmd)
			Else
				.Parameters.Clear()
				Call ParamKluc_OdParam(MojCmd)
			End If
			.Parameters.Add(New SqlParameter("@Tip_DozvOrgArt", bTip_DozvOrgArt))

		End With
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        ' Ovde stavete kod koj ke se izvrsi prilikom Nov
        ' Ako vrakja False se signalizira greska
        With MojCmd
            Dim I As Integer
            For I = 0 To UBound(bStavki)

                   ' Only rows marked "D" that carry a code (Sifra, or Sifra_Od for SIF) are
                   ' inserted, with one stored procedure call per row.
                   If bStavki(I).Dozv <> "D" Then Continue For
                   If bStavki(I).Sifra <> "" OrElse bStavki(I).Sifra_Od <> "" Then

				        .CommandText = "SP_ZacuvajDozvOrgArt"
						' ParamKluc clears the previous row's parameters on each pass, so every
						' call carries just the key and the current row's codes.
						Call ParamKluc(MojCmd)
						If bTip_DozvOrgArt = "PODG" Then
					     	.Parameters.Add(New SqlParameter("@Sifra_Podg", bStavki(I).Sifra))
						Elseif bTip_DozvOrgArt = "GR" Then
					     	.Parameters.Add(New SqlParameter("@Sifra_Gr", bStavki(I).Sifra))
						Elseif bTip_DozvOrgArt = "DR1" OrElse bTip_DozvOrgArt = "DR2" OrElse bTip_DozvOrgArt = "DR3" OrElse bTip_DozvOrgArt = "DR4" OrElse bTip_DozvOrgArt = "DR5" Then
					     	.Parameters.Add(New SqlParameter("@Tuga_Sini", bStavki(I).Sifra))
						Elseif bTip_DozvOrgArt = "SIF" then
					     	.Parameters.Add(New SqlParameter("@Sifra_Od", bStavki(I).Sifra_Od))
					     	.Parameters.Add(New SqlParameter("@Sifra_Do", bStavki(I).Sifra_Do))
		             	End If
                    	.ExecuteNonQuery()
                   End If
            Next
        End With
        Return True
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        ' Ovde stavete kod koj ke se izvrsi prilikom Izmeni
        ' Ako vrakja False se signalizira greska
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        ' Ovde stavete kod koj ke se izvrsi prilikom Brisi,
        ' MOZETE DA NAPRAVITE SE DODATNO. Ako vrakja False se signalizira greska
        With MojCmd
            .CommandText = "sp_BrisiDozvOrgArt"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        ' Ova funkcija ke go vrati mojcmd so @parametrite za spoj
        With MojCmd
            .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", bSifGrOrg))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", pSifGrOrg))
        End With
    End Sub
    ''' <summary>
    ''' GledajBroj is not used; the key counts as complete whenever the group code is non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifGrOrg = "" Then Return False

        Return True
    End Function
    ' *************************************************************************
    ' ******************* Public Rutini i Metodi *******************
    ' *************************************************************************
    Public Overloads Function Podigni(ByRef Sifra As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        ' The code travels through pSifGrOrg rather than the key field, so bSifGrOrg is not set
        ' before the load.
        pSifGrOrg = Sifra

        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function
    Private Function SebePodigni() As Boolean
        Dim VremGreska As Greski
        ' Any error from this reload is kept in a local variable and discarded, so the caller of
        ' the Sif_GrOrg setter gets no error report.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, VremGreska) ' So ova setiranje na Spored i CepnatSpored !!!
    End Function
    ' *************************************************************************
    ' ************** Properties za sekoe svo Primary Key POLE *****************
    ' *************************************************************************
    'Properties za svecniot klud
    Public Property Sif_GrOrg() As String
        Get
            Return bSifGrOrg
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed, so a value of spaces only becomes empty and does not trigger a
            ' reload.
            bSifGrOrg = Value.Trim
            If KompletenKluc(True) Then Call SebePodigni()
        End Set
    End Property
    'Properties za referentnata tabela
    Public Property StavkiSifri() As KoiVred()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As KoiVred())
            Dim lPom As Integer, I As Integer
            ' Nothing removes the rows entirely, whereas DrugoReset leaves an empty array.
            If Value Is Nothing Then bStavki = Nothing : Exit Property
            lPom = UBound(Value)
            ' The incoming structures are copied first, so later changes to the caller's array do
            ' not reach bStavki.
            Dim Temp(lPom) As BazaDozvOrgArt.KoiVred
            Array.Copy(Value, Temp, lPom + 1)
            ' When the length differs, bStavki is recreated with empty rows, so every non-empty
            ' incoming row then counts as changed. For example, with 3 held rows and 5 incoming,
            ' bStavki becomes 5 fresh rows, and ObrabCepnat(True) is called once for each incoming
            ' row that differs from an empty one.
            If bStavki Is Nothing OrElse (Temp.Length <> bStavki.Length) Then ReDim bStavki(lPom)
            For I = 0 To lPom
                If Not Temp(I).Equals(bStavki(I)) Then
                    bStavki(I) = Temp(I)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

End Class
