' Two shared report helpers run stored procedures on the shared connection cn, using the large
' timeout from TekOpc. PreglPDDGIOZT builds a parameterised command for sp_PDDGIOZP and hands it
' to a new IzvPreglMater form together with the report names and a period caption. VratiZbDokr
' runs sp_Pregl_SamoZbDok with optional filters and fills the caller's OeDokBroj array with one
' entry per returned row.
Imports System.Data.SqlClient
Imports WTrgP.Konv
Imports WTrgP.Konstante
Imports WTrgP.VarGlob
Imports WTrgP.modPri

Imports WTrgP.modPrv
Imports WTrgP.modSpec

Partial Public Class IzvMater
 
 
#Region "Preglednica na PDDGI/OZP"
 
  Public Shared Sub PreglPDDGIOZT(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal SifDok As String, ByVal KoiOe As String, ByVal Sifra As String)

 

    Dim cmd As New SqlCommand

    Dim Frm As IzvPreglMater, IzvName As String, Temp As String, sql As String

    sql = "sp_PDDGIOZP"
    IzvName = "PDD-GI/OZP"

    Dim crIzvName As String = "crPreglNagradaFors"

    Dim SqlSintaksa As String
    Dim Selekcija As String

    SqlSintaksa = ""
    Selekcija = ""
    Temp = ""

    '---------------------------------------------------------------------------------------------------------
    SqlSintaksa = resOpisi.GetStrRob("p-od") & ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & ObjVoDate(DatDo)

    'Postavuvanje na komandata
    With cmd
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure

      .Parameters.Clear()

      .CommandText = sql
      .Parameters.Add(New SqlParameter("@Datum_Od", ObjVoDate(DatOd)))
      .Parameters.Add(New SqlParameter("@Datum_Do", ObjVoDate(DatDo)))
      .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDok))
      .Parameters.Add(New SqlParameter("@KOiOE", KoiOe))
      .Parameters.Add(New SqlParameter("@Sifra", Sifra))

    End With

    ' The last argument is the period caption, built from the resource strings "p-od" and "p-do"
    ' around both converted dates; Temp is still empty here, and both strings are passed trimmed.
    Frm = New IzvPreglMater(crIzvName, sql, IzvName, Temp.Trim, SqlSintaksa.Trim)
    Frm.Text = IzvName

    Frm.OutPutNa = EkranPrinter
    ' The output target and the prepared command are set on the form before Startuvaj is called.
    Frm.PostTekRep(cmd)
    Frm.Startuvaj()

    ' The form is shown only when the output code is "E" or "G"; for any other value Show is never
    ' called.
    If EkranPrinter = "E" Or EkranPrinter = "G" Then Frm.Show()

  End Sub


  Public Shared Sub VratiZbDokr(ByVal OrgEd As String, ByVal Datum_Od As Date, ByVal Datum_Do As Date, ByVal Broj_Od As String, ByVal Broj_Do As String, _
                                ByVal Sifra_Dok As String, ByVal Sifra_Prev As String, ByVal Markiran As String, ByVal SifNal As String, ByVal BrNal As String, _
                                ByVal Grad As String, ByVal Pat As String, ByVal Komint As String, ByRef Fakturi() As OeDokBroj)

 

    Dim cmd As New SqlCommand
    Dim Sql As String
    Dim Rs As SqlDataReader
    Dim I As Integer
    Sql = "sp_Pregl_SamoZbDok"
    I = -1


    With cmd
      .Connection = cn
      .CommandTimeout = TekOpc.TimeOutGolem
      .CommandType = CommandType.StoredProcedure
      .Parameters.Clear()
      .CommandText = Sql
      ' An empty filter string becomes DBNull, so the procedure receives SQL NULL; numeric codes
      ' are converted with ObjVoInt.
      .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
      ' A date equal to Nothing leaves the parameter out entirely, so the procedure's own default
      ' applies if it declares one.
      If Datum_Od <> Nothing Then
        .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
      End If
      If Datum_Do <> Nothing Then
        .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
      End If
      .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(Broj_Od = "", DBNull.Value, Broj_Od)))
      .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(Broj_Do = "", DBNull.Value, Broj_Do)))
      .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
      .Parameters.Add(New SqlParameter("@Markiran", Markiran))
      ' @Sifra_Prev is sent only when Markiran is not "N".
      If Markiran <> "N" Then
        .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(Sifra_Prev = "", DBNull.Value, Sifra_Prev)))
      End If
      .Parameters.Add(New SqlParameter("@Sifra_Grad", IIf(Grad = "", DBNull.Value, ObjVoInt(Grad))))
      If Pat = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Pat", ObjVoInt(Pat)))
      End If
      If Komint = "" Then
        .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
      Else
        .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
      End If
      Rs = .ExecuteReader
    End With

    I = -1
    ' Fakturi starts as an empty array, so a query with no rows returns a zero-length array rather
    ' than Nothing.
    ReDim Fakturi(-1)

    With Rs
      Try
      While .Read
        I = I + 1
        ' The array grows by one element per row; for example, three rows fill indexes 0 to 2.
        ReDim Preserve Fakturi(I)
        Fakturi(I).Sifra_Dok = ObjVoInt(.Item("Sifra_Dok"))
        Fakturi(I).Sifra_OE = ObjVoInt(.Item("Sifra_Oe"))
        Fakturi(I).Broj_dok = ObjVoInt(.Item("Broj_Dok"))
      End While
      Finally
        ' The reader is closed even if reading a row or converting a column throws.
        .Close()
      End Try
    End With

  End Sub

#End Region

 

End Class
