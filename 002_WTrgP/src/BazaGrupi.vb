' Holds one group record (code, name, optional sub-area code and optional analytic account) for
' the BazaOpstObj framework. Save and edit send all four fields, turning empty optional values
' into DBNull. Load and delete use the generic Matic procedures with the table name. Before a
' load, ParamPodigni normalizes the requested code and writes it back to the caller. The shared
' ImeDaj reads a group's name without needing an instance.
Option Strict Off
Option Explicit On

Imports System.Data.Sqlclient

Public Class BazaGrupi
	Inherits BazaOpstObj
	
	Public Event DodeliOdObj()
	
	
	Dim bSifra_Grupa As String
	Dim bImeGrupa As String
       Dim bProcOsn As Decimal
       Dim bSifraPodOblast As String
       Dim bKtoAnal As String
	
	
	Public Overrides Function InternoIme() As String
		
		InternoIme = "Grupi"
	End Function
	
	Protected Overrides Sub KlucReset()
		
		bSifra_Grupa = ""
	End Sub
	
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		
		bSifra_Grupa = Sifra
	End Sub
	
	Public Overrides Sub DrugoReset()
		
		bImeGrupa = ""
		bProcOsn = 0
           bSifraPodOblast = ""
           bKtoAnal = ""

           RaiseEvent DodeliOdObj()
       End Sub

	
	Protected Overrides Sub DodatnoRaise()
		
		
		RaiseEvent DodeliOdObj()
       End Sub
	
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		
		
		With MojCmd
			.CommandText = "SP_ZacuvajGrupa"
			ParamOpst(MojCmd)
		End With
	End Sub
	
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		
		
		With MojCmd
			.CommandText = "SP_IzmeniGrupa"
			ParamOpst(MojCmd)
		End With
	End Sub
	
	Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
		
		
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Gr", bSifra_Grupa))
               .Parameters.Add(New SqlParameter("@Ime_Gr", bImeGrupa))
               ' An empty sub-area or account is sent as DBNull rather than as an empty string.
               .Parameters.Add(New SqlParameter("@Sifra_PodOblast", IIf(bSifraPodOblast = "", DBNull.Value, bSifraPodOblast)))
               If bKtoAnal <> "" Then
                   .Parameters.Add(New SqlParameter("@Kto_Anal_Grp", bKtoAnal))
               Else
                   .Parameters.Add(New SqlParameter("@Kto_Anal_Grp", DBNull.Value))
               End If
           End With
	End Sub
	
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		
		
		With MojCmd
			.CommandText = "SP_BrisiMatic"
			.Parameters.Add(New SqlParameter("@Sifra", bSifra_Grupa))
			.Parameters.Add(New SqlParameter("@Tabela", "GRUPI"))
		End With
	End Sub
	
	
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
		
		Dim NedovrOpis As String
           Dim NevnesenoStr As String = modPrv.resTek.GetStrRob("nevneseno")
           Dim PoleStr As String = modPrv.resTek.GetStrRob("pole")

           NedovrOpis = ""
           With NasaGreska

               If eSostojba = SostDataObj.Nedefiniran Then
                   .Poraka = "Nedefiniran"
                   Return False
               End If

               ' Name first, then code; only the first missing field is reported.
               If bImeGrupa = "" Then NedovrOpis = modPrv.resTek.GetStrRob("m-ImeGr") Else If bSifra_Grupa = "" Then NedovrOpis = modPrv.resTek.GetStrRob("m-SifGr")


               If NedovrOpis <> "" Then
                   .Poraka = NevnesenoStr & PoleStr & NedovrOpis
                   Return False
               End If

           End With

           Return True
       End Function


       Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)


           Try
               With sqlRead
                   If DaliSifra Then bSifra_Grupa = Convert.ToString(.Item("Sifra_Gr")).Trim
                   bImeGrupa = Convert.ToString(.Item("Ime_gr")).Trim
                   ' Sifra_PodOblast is stored untrimmed, unlike the other columns.
                   bSifraPodOblast = Konv.ObjVoStr(.Item("Sifra_PodOblast"))
                   bKtoAnal = Konv.ObjVoStr(.Item("Kto_Anal_Grp")).Trim
               End With
           Catch x As System.Exception
               ' Shown and not rethrown, so fields read before the error keep their new values.
               MsgBox(x.Message & x.Source & x.GetBaseException().ToString())
           End Try

       End Sub
	
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Gr As String)
		
		Dim mSifra As String
		Dim LastSifra As Integer
		
		
		' The round trip through an Integer leaves no leading zeros in mSifra.
		LastSifra = Konv.ObjVoInt(pSifra_Gr)
		mSifra = LastSifra.ToString
		
		' A value of 0 or below is replaced by "999".
		If Konv.ObjVoInt(mSifra) <= 0 Then mSifra = "999"
		
		' A code longer than three characters, such as "12345", is used as is, while shorter ones
		' go through TekProm.SrediSifra with width 3. Because pSifra_Gr is ByRef, the caller gets
		' the normalized code back.
		If mSifra.Length > 3 Then
			pSifra_Gr = mSifra
		Else
			pSifra_Gr = TekProm.SrediSifra(mSifra, 3)
		End If
		
		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra", pSifra_Gr))
			.Parameters.Add(New SqlParameter("@Tabela", "Grupi"))
		End With
	End Sub
	
	Public ReadOnly Property Sifra_Grupa() As String
		Get
			
               Sifra_Grupa = bSifra_Grupa
		End Get
	End Property
	
	Public Property ImeGrupa() As String
		Get
			
               ImeGrupa = bImeGrupa
		End Get
		Set(ByVal Value As String)
			Dim mValue As String
			mValue = Trim(Value)
			' The trimmed value is compared, so input that matches after trimming does not call
			' ObrabCepnat.
			If mValue <> bImeGrupa Then
				bImeGrupa = mValue
				ObrabCepnat(True)
			End If
		End Set
       End Property

	
	Public Property Sifra_PodOblast() As String
		Get
			
               Sifra_PodOblast = bSifraPodOblast
		End Get
		Set(ByVal Value As String)
			Dim mValue As String
               mValue = Trim(Value)
               If mValue <> bSifraPodOblast Then
                   bSifraPodOblast = mValue
				ObrabCepnat(True)
			End If
		End Set
       End Property


       Public Property Kto_Anal_Grp() As String
           Get

               Kto_Anal_Grp = bKtoAnal
           End Get
           Set(ByVal Value As String)
               Dim mValue As String
               mValue = Trim(Value)
               If mValue <> bKtoAnal Then
                   bKtoAnal = mValue
                   ObrabCepnat(True)
               End If
           End Set
       End Property
	
	Public Shared Function ImeDaj(ByVal wSifGr As String) As String
		
		
		
		Dim R As SqlDataReader = Nothing
		Dim c As SqlCommand = New SqlCommand
		
		ImeDaj = ""
		
		
		' A blank code skips the query and returns an empty string.
		If wSifGr.Trim <> "" Then
			Try
				
				With c
					' ExecuteReader needs cn to be open already; if it is not, the exception is
					' caught below and "" is returned.
					.Connection = cn
					.CommandType = CommandType.StoredProcedure
					.CommandText = "sp_PodigniMatic"
					.Parameters.Clear()
					.Parameters.Add(New SqlParameter("@Sifra", wSifGr))
					.Parameters.Add(New SqlParameter("@Tabela", "Grupi"))
                       R = .ExecuteReader
                       With R
                           ' If several rows come back, the last row's name is kept; with no rows
                           ' the result stays empty.
                           While .Read
                               ImeDaj = Konv.ObjVoStr(.Item("Ime_Gr"))
                           End While
                           .Close()
                       End With
				End With
				
				
			Catch x As System.Exception
				' On any failure the reader is closed if it is still open, and the function
				' returns whatever name had been read, which is empty unless a row was read first.
				If R IsNot Nothing AndAlso Not R.IsClosed Then R.Close()
			End Try
		End If
		
	End Function

   End Class
