' BazaPromet holds one record keyed by four parts (Sifra_oe, Grp_Kasa, BrKasa, Broj_Ska), along
' with its header fields and two arrays of lines, and it reads and writes them through SQL Server
' stored procedures. It overrides BazaOpstObj hooks. ParamPodigni, ParamNov, ParamIzm and
' ParamBrisi fill the header command, and SmestiID reads back the generated Broj_Ska. DodatnoNov,
' DodatnoIzm and DodatnoBrisi write or delete the lines. Smesti and PodigniDodatno load the header
' and then both line arrays. Changing a key property clears Broj_Ska through SrediBroj, and a load
' starts only once all four key parts are filled. Changing a header property calls
' ObrabCepnat(True).
Imports System.Data.SqlClient

Public Class BazaPromet
    Inherits BazaOpstObj

#Region "polinja"
    ''' <summary>
    ''' The key parts are kept as trimmed strings, and an empty string means unset for
    ''' KompletenKluc. They are converted to Int16 or Int32 only when ParamKluc builds parameters,
    ''' so text that is not numeric fails at that point rather than when it is assigned.
    ''' </summary>
    Private bSifra_oe As String
    Private bGrp_Kasa As String
    Private bBrKasa As String
    Private bBroj_Ska As String

    ''' <summary>
    ''' bTekstPosle lives only in memory: ParamOpst sends no parameter for it and Smesti never loads
    ''' it.
    ''' </summary>
    Private bTekstPosle As String

    Private bSifra_Oper As String
    ''' <summary>
    ''' DrugoReset sets these fields to today and to now. DatumVreme is loaded by Smesti, but
    ''' ParamOpst sends no parameter for it, so changes to it are not written by the header
    ''' procedures.
    ''' </summary>
    Private bDatum_Evid As Date
    Private bDatumVreme As Date
    ''' <summary>
    ''' bRasknizen defaults to "N" and is always sent as it is. Sifra_Oper, Departm and Otvoren are
    ''' different: an empty value for any of them becomes DBNull.
    ''' </summary>
    Private bRasknizen As String
    Private bDepartm As String
    Private bBrSmena As Integer
    Private bBrMasa As Integer
    Private bPecTreb As Integer
    Private bPecSmetka As Integer
    Private bTekNaracka As Integer

    ''' <summary>
    ''' Both arrays are emptied to zero length by DrugoReset and rebuilt from readers. The Stavki
    ''' and StavkiPlkProm setters can set them to Nothing, which the save and sum code treat as
    ''' having no lines.
    ''' </summary>
    Private bStavki() As PrometStavki
    Private bPlkPromStavki() As PlkPromStavki

    ' Privatni promenlivi za sam objekt
    Private bSamoNoviStavki As Boolean
    Private bOtvoren As String
#End Region

    Public Structure PrometStavki
        Public STRBr As Integer
        Public STSifra_Art As String
        Public STKolic As Decimal
        Public STCena As Decimal
        Public STProc_Osn As Decimal
        Public STPopust As Decimal
        Public STDatumVreme As Date
        Public STKoja_Naracka As Integer
        Public STPec_Treb As Integer
        Public STPec_Smetka As Integer
        Public STImeArt As String
        Public STSEdmera As String
    End Structure

    ''' <summary>
    ''' STRBr is loaded but is not sent by CistoZacuvajPlkProm. A blank STSifra_Kup, STBroj_Nac or
    ''' STOpis is saved as DBNull.
    ''' </summary>
    Public Structure PlkPromStavki
        Public STRBr As Integer
        Public STSifra_Nac As String
        Public STIznos As Decimal
        Public STSifra_Kup As String
        Public STBroj_Nac As String
        Public STOpis As String
        Public STKamata As Decimal
    End Structure

    ''' <summary>
    ''' These fields hold a key passed to the public Podigni overload, kept apart from the b key.
    ''' ParamKluc_OdParam reads them, so a record can be requested without first overwriting the
    ''' current key fields.
    ''' </summary>
    Private pSifra_oe As String
    Private pGrp_Kasa As String
    Private pBrKasa As String
    Private pBroj_Ska As String

    ''' <summary>
    ''' SmenetBroj fires only when SrediBroj clears a Broj_Ska that was not empty. DodeliOdObj fires
    ''' after every load attempt made by the Podigni overload or by SebePodigni, whether or not the
    ''' load succeeded.
    ''' </summary>
    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "Promet"
    End Function

    ''' <summary>
    ''' KlucReset also turns SamoNoviStavki off, so after a reset the next edit save deletes the
    ''' stored lines and rewrites them all.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bGrp_Kasa = ""
        bBrKasa = ""
        bBroj_Ska = ""

        bSamoNoviStavki = False
    End Sub

    ''' <summary>
    ''' Only the first key part is replaced; Grp_Kasa, BrKasa and Broj_Ska keep their values.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_oe = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bSifra_Oper = ""
        bDatum_Evid = Date.Today
        bDatumVreme = Date.Now
        bRasknizen = "N"
        bDepartm = ""
        bBrSmena = 0
        bBrMasa = 0
        bPecTreb = 0
        bPecSmetka = 0
        bTekNaracka = 0
        bOtvoren = ""
        bTekstPosle = ""

        ReDim bStavki(-1)
        ReDim bPlkPromStavki(-1)
    End Sub

    Protected Overrides Sub DodatnoRaise() '18JAN08
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "RK_PodigniKPromet"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd, DaliBrojSmetka.SoBrojSmetka)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "RK_ZacuvajKPromet"
            ParamOpst(MojCmd, True)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "RK_IzmeniKPromet"
            ParamOpst(MojCmd, False)
        End With
    End Sub

    ''' <summary>
    ''' Only the header delete is set up here. The line rows are removed separately by DodBrs
    ''' through DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "RK_BrisiKPromet"
            .Parameters.Clear()
            ParamKluc(MojCmd, DaliBrojSmetka.SoBrojSmetka)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal DaliDokrId As Boolean)
        With MojCmd
            .Parameters.Clear()
            If DaliDokrId Then
                ParamKluc(MojCmd, DaliBrojSmetka.BezBrojSmetka)
            Else
                ParamKluc(MojCmd, DaliBrojSmetka.SoBrojSmetka)
            End If

            ' IIf returns Object, which lets DBNull.Value and a String share one expression. An
            ' empty string is sent as SQL NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(bSifra_Oper = "", DBNull.Value, bSifra_Oper)))
            .Parameters.Add(New SqlParameter("@Rasknizen", bRasknizen))
            .Parameters.Add(New SqlParameter("@Departm", IIf(bDepartm = "", DBNull.Value, bDepartm)))
            .Parameters.Add(New SqlParameter("@Datum_Evid", bDatum_Evid))
            .Parameters.Add(New SqlParameter("@BrSmena", bBrSmena))
            .Parameters.Add(New SqlParameter("@BrMasa", bBrMasa))
            .Parameters.Add(New SqlParameter("@Pec_Treb", bPecTreb))
            .Parameters.Add(New SqlParameter("@Pec_Smetka", bPecSmetka))
            .Parameters.Add(New SqlParameter("@Tek_Naracka", bTekNaracka))

            .Parameters.Add(New SqlParameter("@Otvoren", IIf(bOtvoren = "", DBNull.Value, bOtvoren)))

            If DaliDokrId Then
                .Parameters.Add(New SqlParameter("@Broj_Ska", SqlDbType.Int))
                .Parameters("@Broj_Ska").Direction = ParameterDirection.Output
            End If
        End With
    End Sub

    ''' <summary>
    ''' The procedure's output becomes the bill number. A DBNull output converts to an empty string,
    ''' which leaves KompletenKluc(True) False. ParalDok is not used.
    ''' </summary>
    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)
        bBroj_Ska = Convert.ToString(NovCmd.Parameters("@Broj_Ska").Value)
    End Sub

    ''' <summary>
    ''' The same command is reused for every line. Parameters are cleared and CommandText is reset
    ''' on each pass, because ParamKluc only appends. A zero-length array has UBound -1, so the loop
    ''' does not run. Exceptions are not caught here, and the method returns True whenever it
    ''' finishes.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        '
        ' Premostena
        '
        Dim i As Integer

        If bStavki IsNot Nothing Then
        With MojCmd
            For i = 0 To UBound(bStavki)
                .Parameters.Clear()
                .CommandText = "RK_ZacuvajKSPromet"
                ParamKluc(MojCmd, DaliBrojSmetka.SoBrojSmetka)

                .Parameters.Add(New SqlParameter("@Rbr", bStavki(i).STRBr))
                .Parameters.Add(New SqlParameter("@Sifra_Art", bStavki(i).STSifra_Art))
                .Parameters.Add(New SqlParameter("@Kolic", bStavki(i).STKolic))
                .Parameters.Add(New SqlParameter("@Cena", bStavki(i).STCena))
                .Parameters.Add(New SqlParameter("@Popust", bStavki(i).STPopust))

                .Parameters.Add(New SqlParameter("@Proc_Osn", bStavki(i).STProc_Osn))
                .Parameters.Add(New SqlParameter("@Koja_Naracka", bStavki(i).STKoja_Naracka))
                .Parameters.Add(New SqlParameter("@Pec_Treb", bStavki(i).STPec_Treb))
                .Parameters.Add(New SqlParameter("@Pec_Smetka", bStavki(i).STPec_Smetka))

                .ExecuteNonQuery()
            Next
        End With
        End If

        ' The payment lines are written after the item lines, on the same command; their Boolean
        ' result is not checked.
        CistoZacuvajPlkProm(MojCmd)

        Return True
    End Function

    ''' <summary>
    ''' Sends one RK_ZacuvajKPlkProm call per element, keyed with the full key including Broj_Ska.
    ''' STSifra_Kup, STBroj_Nac and STOpis must not be Nothing, because .Trim is called on each of
    ''' them.
    ''' </summary>
    Private Function CistoZacuvajPlkProm(ByVal MojCmd As SqlCommand) As Boolean
        Dim i As Integer

        If bPlkPromStavki Is Nothing Then Return True
        With MojCmd
            For i = 0 To UBound(bPlkPromStavki)
                .Parameters.Clear()
                .CommandText = "RK_ZacuvajKPlkProm"
                ParamKluc(MojCmd, DaliBrojSmetka.SoBrojSmetka)

                .Parameters.Add(New SqlParameter("@Sifra_Nac", bPlkPromStavki(i).STSifra_Nac))
                .Parameters.Add(New SqlParameter("@Iznos", bPlkPromStavki(i).STIznos))

                If bPlkPromStavki(i).STSifra_Kup.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", bPlkPromStavki(i).STSifra_Kup))
                End If

                If bPlkPromStavki(i).STBroj_Nac.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Broj_Nac", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Broj_Nac", bPlkPromStavki(i).STBroj_Nac))
                End If

                If bPlkPromStavki(i).STOpis.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Opis", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Opis", bPlkPromStavki(i).STOpis))
                End If

                .Parameters.Add(New SqlParameter("@Kamata", bPlkPromStavki(i).STKamata))

                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' A new record and an edit share one writer, which inserts every line held in memory.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' With SamoNoviStavki True, stored lines are not deleted first, so every line now in the
    ''' arrays is inserted again on top of them; the arrays must then hold only the new lines.
    ''' Otherwise DodBrs deletes the stored lines first, and a failed delete returns False before
    ''' anything is inserted.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If bSamoNoviStavki Then '14JAN08
            If Not (DodatnoNovIzm(MojCmd)) Then
                Return False
            End If
        Else
            If DodBrs(MojCmd) Then
                If Not (DodatnoNovIzm(MojCmd)) Then
                    Return False
                End If
            Else
                Return False
            End If
        End If

        Return True
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlCommand) As Boolean
        Dim Greska As Integer
        Dim Uspeh As Boolean = False

        Try
            With MojCmd
                .CommandText = "RK_BrisiKSPromet"
                .Parameters.Clear()
                ParamKluc(MojCmd, DaliBrojSmetka.SoBrojSmetka)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Greska = Convert.ToInt32(.Parameters("@Greska").Value)
                If Greska = 0 Then Uspeh = True Else Uspeh = False
            End With
        Catch ex As Exception
            MsgBox("DodBrs: " & ex.Message)
        End Try

        Return Uspeh
    End Function

    ''' <summary>
    ''' Wraps CistoDodatnoNov; since that method returns True whenever it completes, failure reaches
    ''' the caller only as an exception.
    ''' </summary>
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlCommand) As Boolean
        If Not CistoDodatnoNov(MojCmd) Then Return False

        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then Return False
        Return True
    End Function

    Private Enum DaliBrojSmetka
        SoBrojSmetka
        BezBrojSmetka
    End Enum

    ''' <summary>
    ''' Appends parameters without clearing the collection, so callers clear it first. Sifra_oe goes
    ''' through Convert.ToInt16 and throws on an empty string. With SoBrojSmetka, an empty Broj_Ska
    ''' throws in Convert.ToInt32. That is why an insert, where the number is still empty, uses
    ''' BezBrojSmetka.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand, ByVal DaliBrojSka As DaliBrojSmetka)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@Grp_Kasa", Konv.TxtVoInt16(bGrp_Kasa)))
            .Parameters.Add(New SqlParameter("@BrKasa", Konv.TxtVoInt16(bBrKasa)))

            If DaliBrojSka = DaliBrojSmetka.SoBrojSmetka Then
                .Parameters.Add(New SqlParameter("@Broj_Ska", Convert.ToInt32(bBroj_Ska)))
            End If

        End With
    End Sub

    ''' <summary>
    ''' Unlike ParamKluc, this version converts BrKasa with Convert.ToInt16. That means Sifra_oe,
    ''' BrKasa and Broj_Ska all throw here on empty or non-numeric text.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(pSifra_oe)))
            .Parameters.Add(New SqlParameter("@Grp_Kasa", Konv.TxtVoInt16(pGrp_Kasa)))
            .Parameters.Add(New SqlParameter("@Brkasa", Convert.ToInt16(pBrKasa)))
            .Parameters.Add(New SqlParameter("@Broj_Ska", Convert.ToInt32(pBroj_Ska)))
        End With
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim NovCmd As New SqlCommand
        Dim CitRead As SqlDataReader = Nothing

        Try
            With NovCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "RK_PodigniKSPromet"

                .Parameters.Clear()
                ParamKluc(NovCmd, DaliBrojSmetka.SoBrojSmetka)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            ' The old array is kept so it can be restored if the procedure reports an error after
            ' DodeliStavkiOdReader has already replaced it.
            Dim StariStavki() As PrometStavki = bStavki
            CitRead = NovCmd.ExecuteReader()
            DodeliStavkiOdReader(CitRead)
            CitRead.Close()

            ' A nonzero return value throws away the rows just read and restores the previous
            ' lines.
            If Convert.ToInt32(NovCmd.Parameters("@Greska").Value) <> 0 Then bStavki = StariStavki

            ' Podigni KPlkProm
            PodigniPlkPromStavki(cnTek)

        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If CitRead IsNot Nothing AndAlso (Not CitRead.IsClosed) Then CitRead.Close()
        End Try
    End Sub

    Protected Sub PodigniPlkPromStavki(ByVal cnTek As SqlClient.SqlConnection)
        Dim NovCmd As New SqlCommand
        Dim CitRead As SqlDataReader = Nothing

        Try
            With NovCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "RK_PodigniKPlkProm"

                .Parameters.Clear()
                ParamKluc(NovCmd, DaliBrojSmetka.SoBrojSmetka)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            CitRead = NovCmd.ExecuteReader()

            If Convert.ToInt32(NovCmd.Parameters("@Greska").Value) <> 0 Then Exit Sub
            DodeliStavkiOdReaderPlkProm(CitRead)
            CitRead.Close()

        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If CitRead IsNot Nothing AndAlso (Not CitRead.IsClosed) Then CitRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False with the message "Nedefiniran" when eSostojba is Nedefiniran, and also returns
    ''' False when the caller passes in a non-empty Poraka. Otherwise it returns True without
    ''' checking any field values.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Nevnes As String = resTek.GetString("nevneseno")
        Dim Pole As String = resTek.GetString("pole")
        Dim PoraNaPrazno As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
        If PoraNaPrazno <> "" Then NasaGreska.Poraka = Nevnes & Pole & PoraNaPrazno : Return False
        If NasaGreska.Poraka <> "" Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The array is rebuilt from scratch, growing by one element per row through ReDim Preserve. An
    ''' empty result leaves a zero-length array. kolic goes through Convert.ToDecimal and throws on
    ''' DBNull; the other numeric columns go through Konv helpers.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)
        Dim i As Integer = -1
        ReDim bStavki(-1)

        Do While sqlRead.Read
            i = i + 1
            ReDim Preserve bStavki(i)
            With bStavki(i)
                .STRBr = Konv.ObjVoInt(sqlRead.Item("Rbr"))
                .STSifra_Art = sqlRead.Item("sifra_art").ToString
                .STKolic = Convert.ToDecimal(sqlRead.Item("kolic"))
                .STCena = Konv.ObjVoDec(sqlRead.Item("cena"))
                .STPopust = Konv.ObjVoDec(sqlRead.Item("popust"))
                .STProc_Osn = Konv.ObjVoDec(sqlRead.Item("Proc_Osn"))
                .STDatumVreme = Konv.ObjVoDate(sqlRead.Item("Datum_Vreme"))
                .STKoja_Naracka = Konv.ObjVoInt(sqlRead.Item("Koja_Naracka"))
                .STPec_Treb = Konv.ObjVoInt(sqlRead.Item("Pec_Treb"))
                .STPec_Smetka = Konv.ObjVoInt(sqlRead.Item("Pec_Smetka"))

                .STImeArt = sqlRead.Item("imeart").ToString
                .STSEdmera = sqlRead.Item("edmera").ToString
            End With
        Loop
    End Sub

    ''' <summary>
    ''' Same rebuild pattern as DodeliStavkiOdReader. Iznos goes through Convert.ToDecimal, so a
    ''' NULL in that column throws and stops the loop.
    ''' </summary>
    Private Sub DodeliStavkiOdReaderPlkProm(ByVal sqlRead As SqlDataReader)
        Dim i As Integer = -1
        ReDim bPlkPromStavki(-1)

        Do While sqlRead.Read
            i = i + 1
            ReDim Preserve bPlkPromStavki(i)
            With bPlkPromStavki(i)
                .STRBr = Konv.ObjVoInt(sqlRead.Item("Rbr"))
                .STSifra_Nac = sqlRead.Item("Sifra_Nac").ToString
                .STIznos = Convert.ToDecimal(sqlRead.Item("Iznos"))
                .STSifra_Kup = Konv.ObjVoStr(sqlRead.Item("Sifra_Kup"))
                .STBroj_Nac = Konv.ObjVoStr(sqlRead.Item("Broj_Nac"))
                .STOpis = Konv.ObjVoStr(sqlRead.Item("Opis"))
                .STKamata = Konv.ObjVoDec(sqlRead.Item("Kamata"))
            End With
        Loop
    End Sub

    ''' <summary>
    ''' DaliSifra decides whether the key is also copied from the row. The header fields are always
    ''' overwritten, but the line arrays and bTekstPosle are left alone. If an exception occurs, it
    ''' is shown and the fields assigned before it keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        'OVA DA TI SMESTI VREDNOSTI VO OBJEKT DODELENO
        Try
            If DaliSifra Then
                bSifra_oe = Convert.ToString(sqlRead.Item("Sifra_oe")).Trim
                bGrp_Kasa = Convert.ToString(sqlRead.Item("Grp_kasa")).Trim
                bBrKasa = Convert.ToString(sqlRead.Item("BrKasa")).Trim
                bBroj_Ska = Convert.ToString(sqlRead.Item("Broj_ska")).Trim
            End If

            bSifra_Oper = Konv.ObjVoStr(sqlRead.Item("Sifra_Oper"))
            bDatum_Evid = Konv.ObjVoDate(sqlRead.Item("Datum_Evid"))
            bDatumVreme = Konv.ObjVoDate(sqlRead.Item("DatumVreme"))
            bRasknizen = Konv.ObjVoStr(sqlRead.Item("Rasknizen"))
            bDepartm = Konv.ObjVoStr(sqlRead.Item("Departm"))
            bBrSmena = Konv.ObjVoInt(sqlRead.Item("BrSmena"))
            bBrMasa = Konv.ObjVoInt(sqlRead.Item("BrMasa"))
            bPecTreb = Konv.ObjVoInt(sqlRead.Item("Pec_Treb"))
            bPecSmetka = Konv.ObjVoInt(sqlRead.Item("Pec_Smetka"))
            bTekNaracka = Konv.ObjVoInt(sqlRead.Item("Tek_Naracka"))
            bOtvoren = Konv.ObjVoStr(sqlRead.Item("Otvoren")).Trim

        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sifra_oe, Grp_Kasa and BrKasa must all be non-empty. Broj_Ska is required only when
    ''' GledajBroj is True, which is how every property setter calls it.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        '
        'ova vraka TRUE ksoga gi ima site bitni polinjata
        'za kluc i FALSE inaku
        '
        If _
            bSifra_oe = "" OrElse _
            bGrp_Kasa = "" OrElse _
            bBrKasa = "" Then

            ' nema kompletno prazno
            Return False
        End If

        If GledajBroj Then
            ' The double negative is True exactly when bBroj_Ska is empty.
            If Not bBroj_Ska <> "" Then
                ' ima prazno
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Stores the requested key in the p fields and calls the base Podigni with False, so that
    ''' ParamPodigni reads the key from them. DodeliOdObj is raised whatever the outcome, and the
    ''' Boolean result is returned to the caller.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_oe As String, ByVal wGrp_Kasa As String, ByVal wBrKasa As String, ByVal wBroj_Ska As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        'brakasa prosleduvaj go kako int16
        Dim vr As Boolean

        pSifra_oe = wSifra_oe
        pGrp_Kasa = wGrp_Kasa
        pBrKasa = wBrKasa
        pBroj_Ska = wBroj_Ska

        vr = Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj()
        Return vr
    End Function

    ''' <summary>
    ''' Loads using the current b key fields. The property setters call this but ignore its result,
    ''' so a failed load is visible only through NasaGreska inside this method.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski

        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)

        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Any change to one of the first three key parts ends here. The old bill number is cleared, so
    ''' it cannot stay paired with a different register key. The state is then set to Nedefiniran
    ''' until Broj_Ska is given again.
    ''' </summary>
    Private Sub SrediBroj()
        If bBroj_Ska <> "" Then
            ' IZMENA ZASTO SO VAKA IMA PRASANJE SO BROJOT
            ' NA SMETKATA KOGA VNESUVAS IZVOD 

            bBroj_Ska = ""
            RaiseEvent SmenetBroj()
        End If

        eSostojba = SostDataObj.Nedefiniran
        MojRaise()  ' vo sebe go refreshira i ImaVoRed i gi dava dostapni/nedostapni kontrolite
    End Sub

    ''' <summary>
    ''' Turns DodatnoIzm into insert-only mode for lines. KlucReset clears it.
    ''' </summary>
    Public Property SamoNoviStavki() As Boolean ' 14JAN08
        Get
            Return bSamoNoviStavki
        End Get
        Set(ByVal Value As Boolean)
            bSamoNoviStavki = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets three key parts directly, with no trimming, no SrediBroj, no events and no reload;
    ''' Broj_Ska keeps its value.
    ''' </summary>
    Public Overloads Sub PostaviKlucevi(ByVal wSifOe As String, ByVal wGrpKasa As String, ByVal wBrKasa As String)
        bSifra_oe = wSifOe
        bGrp_Kasa = wGrpKasa
        bBrKasa = wBrKasa
    End Sub

    ''' <summary>
    ''' The value is trimmed before comparing, so assigning the same code with extra spaces changes
    ''' nothing. A real change clears Broj_Ska through SrediBroj, so KompletenKluc(True) stays False
    ''' until a bill number is set again.
    ''' </summary>
    Public Property Sifra_oe() As String
        ' =====SIFRA_OE======================================================================================================================================
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value <> bSifra_oe Then
                bSifra_oe = Value
                SrediBroj()
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property Grp_Kasa() As String
        ' =====GRP_KASA=====================================================================================================================================
        Get
            Return bGrp_Kasa
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value <> bGrp_Kasa Then
                bGrp_Kasa = Value
                SrediBroj()
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    Public Property BrKasa() As String
        ' =====BROJ KASA====================================================================================================================================
        Get
            Return bBrKasa
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value <> bBrKasa Then
                bBrKasa = Value
                SrediBroj()
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The text is normalised through Konv.TxtVoInt. For example, " 007 " becomes 7 and is stored
    ''' as "7", and a result of 0 stores an empty string. Equal numbers written differently
    ''' therefore do not count as a change. This setter does not call SrediBroj, and it loads the
    ''' record once all four key parts are filled.
    ''' </summary>
    Public Property Broj_Ska() As String
        ' =====BROJ SMETKA============================================== = ============================================================================================
        Get
            Return bBroj_Ska
        End Get
        Set(ByVal Value As String)
            Dim vrTxt As String : Dim vrBroj As Integer
            vrTxt = Value.Trim
            vrBroj = Konv.TxtVoInt(vrTxt)
            If vrBroj = 0 Then vrTxt = "" Else vrTxt = vrBroj.ToString

            If vrTxt <> bBroj_Ska Then
                bBroj_Ska = vrTxt
                If KompletenKluc(True) Then SebePodigni()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each header setter stores the value and calls ObrabCepnat(True) only when the value really
    ''' differs. Assigning an equal value leaves the object's state unchanged.
    ''' </summary>
    Public Property Sifra_Oper() As String
        Get
            Return bSifra_Oper
        End Get
        Set(ByVal Value As String)
            Value = Value.Trim
            If Value <> bSifra_Oper Then bSifra_Oper = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Datum_Evid() As Date
        Get
            Return bDatum_Evid
        End Get

        Set(ByVal Value As Date)
            ' Date comparison includes the time part, so a value with the same day but a different
            ' time counts as a change.
            If Value <> bDatum_Evid Then bDatum_Evid = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property DatumVreme() As Date
        Get
            Return bDatumVreme
        End Get

        Set(ByVal Value As Date)
            If Value <> bDatumVreme Then bDatumVreme = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Rasknizen() As String
        Get
            Return bRasknizen
        End Get

        Set(ByVal Value As String)
            Value = Value.Trim
            If Value <> bRasknizen Then
                bRasknizen = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Departm() As String
        Get
            Return bDepartm
        End Get

        Set(ByVal Value As String)
            Value = Value.Trim
            If Value <> bDepartm Then bDepartm = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property BrSmena() As Integer
        Get
            Return bBrSmena
        End Get

        Set(ByVal Value As Integer)
            If Value <> bBrSmena Then
                bBrSmena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrMasa() As Integer
        Get
            Return bBrMasa
        End Get

        Set(ByVal Value As Integer)
            If Value <> bBrMasa Then
                bBrMasa = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Pec_Treb() As Integer
        Get
            Return bPecTreb
        End Get

        Set(ByVal Value As Integer)
            If Value <> bPecTreb Then bPecTreb = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Pec_Smetka() As Integer
        Get
            Return bPecSmetka
        End Get

        Set(ByVal Value As Integer)
            If Value <> bPecSmetka Then bPecSmetka = Value : ObrabCepnat(True)
        End Set
    End Property

    Public Property Tek_Naracka() As Integer
        Get
            Return bTekNaracka
        End Get

        Set(ByVal Value As Integer)
            If Value <> bTekNaracka Then bTekNaracka = Value : ObrabCepnat(True)
        End Set
    End Property

    ' Property ima char za brojki.
    Public Property Otvoren() As String
        Get
            Return bOtvoren
        End Get

        Set(ByVal Value As String)
            Value = Value.Trim
            If Value <> bOtvoren Then
                bOtvoren = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TekstPosle() As String
        Get
            Return bTekstPosle
        End Get

        Set(ByVal Value As String)
            ' Unlike the other string setters, this value is not trimmed, so differences in
            ' leading or trailing spaces count as a change.
            If Value <> bTekstPosle Then
                bTekstPosle = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the internal array itself, so a caller's edits to its elements change the
    ''' record without any ObrabCepnat call. The setter copies elements by value into the existing
    ''' array and reallocates only when the length differs. Nothing clears the array.
    ''' </summary>
    Public Property Stavki() As PrometStavki()
        Get
            Return bStavki
        End Get
        Set(ByVal Value() As PrometStavki)
            If Value Is Nothing Then bStavki = Nothing : Exit Property

            Dim NovOdgor As Integer = UBound(Value)
            If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then ReDim bStavki(NovOdgor)
            Dim i As Integer
            For i = 0 To NovOdgor
                bStavki(i) = Value(i)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Works the same way as Stavki. Note that CistoZacuvajPlkProm later calls .Trim on three
    ''' string fields, so they should be set, even if only to empty strings.
    ''' </summary>
    Public Property StavkiPlkProm() As PlkPromStavki()
        Get
            Return bPlkPromStavki
        End Get

        Set(ByVal Value() As PlkPromStavki)
            If Value Is Nothing Then bPlkPromStavki = Nothing : Exit Property

            Dim NovOdgor As Integer = UBound(Value)
            If bPlkPromStavki Is Nothing OrElse Value.Length <> bPlkPromStavki.Length Then ReDim bPlkPromStavki(NovOdgor)
            Dim i As Integer
            For i = 0 To NovOdgor
                bPlkPromStavki(i) = Value(i)
            Next
        End Set
    End Property

    ''' <summary>
    ''' The number of decimals PresmSuma keeps for each line total.
    ''' </summary>
    Public ReadOnly Property ZaokrStavkaDok() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' The number of decimals for the whole sum in PresmSuma, so the result is a whole number.
    ''' </summary>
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

    ''' <summary>
    ''' Each line contributes STKolic times STCena, reduced by STPopust percent and rounded to 2
    ''' places. The total is then rounded to 0 places. Example: a line of 3 × 12.50 at 10% gives
    ''' 33.75, and a line of 1 × 8.255 at 0% rounds to 8.26, for a sum of 42.01 and a result of 42.
    ''' Decimal.Round uses banker's rounding, so 42.5 would give 42. Nothing or zero lines give 0.
    ''' </summary>
    Public Function PresmSuma() As Decimal
        Dim s As Integer
        Dim i As Integer

        PresmSuma = 0
        If bStavki Is Nothing Then PresmSuma = 0 : Exit Function

        s = UBound(bStavki)
        For i = 0 To s
            With bStavki(i)
                ' Osnovica na promet za smetkata
                PresmSuma = PresmSuma + _
                    ( _
                        Decimal.Round _
                        ( _
                        (.STKolic * .STCena) * _
                        (1 - (.STPopust / 100)), _
                                            ZaokrStavkaDok _
                                            ) _
                                        )
            End With
        Next

        PresmSuma = Decimal.Round(PresmSuma, ZaokrSumaDok)
    End Function

    ''' <summary>
    ''' Runs on the shared connection cn, not on any instance, and passes the inputs as strings. The
    ''' register number and bill number come back only when the return value is 0. Otherwise the
    ''' function returns False and the ByRef arguments keep whatever the caller passed in.
    ''' </summary>
    Public Shared Function PodigniPoBrojNaMasaOtv( _
    ByVal wSifOe As String, ByVal wSifOper As String, _
    ByVal wBrMasa As String, ByVal wGrpKasa As String, _
    ByRef wBrKasa As String, ByRef wBrojSka As String) As Boolean

        Dim mojCmd As New SqlCommand
        Dim mycmd As String = "rk_PodigniKPromPoMasaOtv"

        With mojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = mycmd
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
            .Parameters.Add(New SqlParameter("@Sifra_Oper", wSifOper))
            .Parameters.Add(New SqlParameter("@BrMasa", wBrMasa))
            .Parameters.Add(New SqlParameter("@Grp_Kasa", wGrpKasa))
            ' Vtora grupa na ekstra parametri (samo izlezni)
            .Parameters.Add(New SqlParameter("@BrKasa", SqlDbType.SmallInt))
            .Parameters("@BrKasa").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Broj_Ska", SqlDbType.Int))
            .Parameters("@Broj_Ska").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            ' The procedure's return value is read as @Greska, and 0 is the only value treated as
            ' success.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            ' Pokupi gi vrednostite nazad na parametrite
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wBrKasa = Konv.ObjVoStr(mojCmd.Parameters("@BrKasa").Value)
                wBrojSka = Konv.ObjVoStr(mojCmd.Parameters("@Broj_Ska").Value)
                PodigniPoBrojNaMasaOtv = True
            Else
                PodigniPoBrojNaMasaOtv = False
            End If
        End With
    End Function
End Class
