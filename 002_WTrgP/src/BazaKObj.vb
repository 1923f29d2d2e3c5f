''' <summary>
''' Holds one record keyed by the pair Sifra_Kup plus Sifra_Obj, loads and saves it through stored
''' procedures, and carries two side sets with it: a list of Sifra_Pat codes and an optional
''' picture. The base BazaOpstObj drives the work through the overridden hooks. On save, ParamNov or
''' ParamIzm fills the main command through ParamOpst, then DodatnoNov or DodatnoIzm reuse that same
''' command for the Sifra_Pat rows and the picture. On load, ParamPodigni picks the key source,
''' Smesti copies the reader columns into the fields, and PodigniDodatno reads the side data.
''' Setting both key properties triggers a load through SebePodigni, and most other setters call
''' ObrabCepnat(True) only when the trimmed value really changes.
''' </summary>
Public Class BazaKObj
    Inherits BazaOpstObj

    ''' <summary>
    ''' Shadows hides any same-named base member inside this class. Most text fields hold trimmed
    ''' strings, and an empty string stands for "not set": ParamOpst turns empty code fields into
    ''' DBNull or leaves their parameter out.
    ''' </summary>
    Private Shadows bSifra_Kup, bSifObj, bImeObj, bImeObj2, bAdresa, bAdresa2, bPosta, bSMesto, bZemja As String
    Private Shadows bTelefon, bTel1, bTel2, bTelMob, bFax, bEMail, bKontakt As String
    Private Shadows bSifPat, bSifPat2, bSifGrad, bTipKup, bSifReg As String
    Private Shadows bSifKDrugo1, bSifKDrugo2, bSifKDrugo3, bSifKDrugo4, bSifKDrugo5, bSifKDrugo6, bSifKDrugo7 As String
    Private Shadows bSifKDrugo11, bSifKDrugo12 As String
    Private Shadows bSifNivo, bSifTip, bStar_kup, bZabel, bAktiven As String
    ''' <summary>
    ''' The Int32 counters are zeroed by DrugoReset and are sent to the procedures as they are, with
    ''' no empty-to-DBNull mapping.
    ''' </summary>
    Private Shadows bBrProdM As Int32
    Private Shadows bAktBrProdM As Int32
    Private Shadows bPrenesen As String
    Private Shadows bBrPoseti As Int32
    Private Shadows bM2 As Int32
    Private Shadows bSifra_VPJ As String
    Private Shadows bGLN As String
    Private Shadows bSifra_Kup_Cenov As String
    Private Shadows tIme_VPJ As String
    Private Shadows bEMail2 As String
    Private Shadows bEMail3 As String
    ''' <summary>
    ''' Sifra_Pat codes kept with the record. After DrugoReset this is a zero-length array, not
    ''' Nothing, while the KomintPat setter can make it Nothing. Both cases make ZacuvajKomintPat
    ''' send nothing.
    ''' </summary>
    Private Shadows bacKomintPat() As String
    ''' <summary>
    ''' Key given to the public Podigni overload and read only by ParamKluc_OdParam. Keeping it
    ''' apart from bSifra_Kup/bSifObj lets a load target a record other than the one whose key is
    ''' held.
    ''' </summary>
    Private pSifKup As String
    ''' <summary>
    ''' bDigniSlikaDali decides whether PodigniSlika queries the picture at all. bImaseSlika becomes
    ''' True only when the last picture query returned a row.
    ''' </summary>
    Private bDigniSlikaDali, bImaseSlika As Boolean
    Private bSlika() As Byte

    Private pSifObj As String
    ''' <summary>
    ''' Lookup names that come back only when a load is made with ImeTugaSifra set. They are exposed
    ''' read-only and are never sent on save.
    ''' </summary>
    Private tIme_Kdrugo1, tIme_Kdrugo2, tIme_Kdrugo3, tIme_Kdrugo4, tIme_Kdrugo5, tIme_Kdrugo6, tIme_Kdrugo7 As String, tIme_Kdrugo11, tIme_Kdrugo12 As String
    Private tIme_Region, tIme_Grad, tIme_GTipKup As String


    ''' <summary>
    ''' DodeliOdObj is raised after each Podigni overload and SebePodigni call, and from the
    ''' DodatnoRaise hook.
    ''' </summary>
    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Fixed internal name reported to the base through this override.
    ''' </summary>
    Public Overrides Function InternoIme() As String
        Return "KObjekti"
    End Function

    ''' <summary>
    ''' Clears both key parts, unlike SmestiKluc below, which sets only one.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Kup = ""
        bSifObj = ""
    End Sub

    ''' <summary>
    ''' Takes a single code, so only Sifra_Kup is filled and bSifObj keeps its value.
    ''' KompletenKluc(True) stays False until Sifra_Obj is also set.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Kup = Sifra
    End Sub

    ''' <summary>
    ''' Resets every non-key field, the Sifra_Pat list, the picture and the lookup names.
    ''' bDigniSlikaDali is left alone, so the picture-load choice survives a reset.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeObj = ""
        bImeObj2 = ""
        bAdresa = ""
        bAdresa2 = ""
        bPosta = ""
        bSMesto = ""
        bZemja = ""
        bTelefon = ""
        bTel1 = ""
        bTel2 = ""
        bTelMob = ""
        bFax = ""
        bEMail = ""
        bKontakt = ""
        bSifPat = ""
        bSifPat2 = ""
        bSifGrad = ""
        bTipKup = ""
        bSifReg = ""
        bSifKDrugo12 = ""
        bSifKDrugo11 = ""
        bSifKDrugo7 = ""
        bSifKDrugo6 = ""
        bSifKDrugo5 = ""
        bSifKDrugo4 = ""
        bSifKDrugo3 = ""
        bSifKDrugo2 = ""
        bSifKDrugo1 = ""
        bSifNivo = ""
        bSifTip = ""
        bStar_kup = ""
        bAktiven = ""
        bZabel = ""
        bBrProdM = 0
        bAktBrProdM = 0
        bPrenesen = ""
        bBrPoseti = 0
        bM2 = 0
        bSifra_VPJ = ""
        bGLN = ""
        bSifra_Kup_Cenov = ""
        bImaseSlika = False
        bSlika = Nothing
        bEMail2 = ""
        bEMail3 = ""
        ' ReDim to -1 gives an empty array whose UBound is -1. The For loop in ZacuvajKomintPat
        ' then runs zero times without needing a Nothing check.
        ReDim bacKomintPat(-1)

        PrazniTugiSifri()
    End Sub

    ''' <summary>
    ''' Called by DrugoReset and by Smesti when ImeTugaSifra is off. This stops names from an
    ''' earlier load from staying next to a record loaded without them.
    ''' </summary>
    Private Sub PrazniTugiSifri()
        tIme_VPJ = ""
        tIme_Kdrugo1 = ""
        tIme_Kdrugo2 = ""
        tIme_Kdrugo3 = ""
        tIme_Kdrugo4 = ""
        tIme_Kdrugo5 = ""
        tIme_Kdrugo6 = ""
        tIme_Kdrugo7 = ""
        tIme_Kdrugo11 = ""
        tIme_Kdrugo12 = ""
        tIme_Region = ""
        tIme_Grad = ""
        tIme_GTipKup = ""
    End Sub

    ''' <summary>
    ''' Base hook that lets the base signal listeners through this class's own DodeliOdObj event.
    ''' </summary>
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Works on the caller's command object, so each helper overwrites CommandType, CommandText and
    ''' Parameters in turn. The Sifra_Pat rows go first, then the picture. It returns True in every
    ''' path, and a failing ExecuteNonQuery surfaces only as an exception.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ZacuvajKomintPat(MojCmd)
        ZacuvajSlika(MojCmd)
        Return True
    End Function


    ''' <summary>
    ''' Writes nothing when no picture is held. Otherwise it sends the key pair, the bytes and a
    ''' DBNull file name to sp_ZacuvajKObjSliki, after clearing whatever parameters the previous
    ''' step left on the shared command.
    ''' </summary>
    Private Function ZacuvajSlika(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If bSlika Is Nothing Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajKObjSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", bSifObj))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))

            ' The parameter is created with SqlDbType.Image and no value, so the byte array is
            ' attached in a separate step and goes to the server as binary.
            .Parameters.Add(New SqlClient.SqlParameter("@SlikaKObj", SqlDbType.Image))
            .Parameters("@SlikaKObj").Value = bSlika

            .Parameters.Add(New SqlClient.SqlParameter("@ImeFile", System.DBNull.Value))
            .ExecuteNonQuery()
        End With
        Return True
    End Function


    ''' <summary>
    ''' Sends one sp_ZacuvajKomintPat call per non-blank entry. For example, {"3", " ", "7"} gives
    ''' two calls, one for "3" and one for "7". Nothing is sent when TekParam.KomintPat is "N" or
    ''' the list is Nothing.
    ''' </summary>
    Private Function ZacuvajKomintPat(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Int32

        If TekParam.KomintPat = "N" Then Return True
        If bacKomintPat Is Nothing Then Return True

        With MojCmd
            For i = 0 To UBound(bacKomintPat)
                If Not bacKomintPat(i).Trim() = "" Then
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajKomintPat"
                    ' Clearing inside the loop is needed because the previous call's parameters
                    ' are still on the shared command. ParamKluc then re-adds the key each time
                    ' before @Sifra_Pat.
                    .Parameters.Clear()
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", bacKomintPat(i)))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' Insert and update send an identical parameter set built by ParamOpst and differ only in
    ''' procedure name.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKObj"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Runs after the main read and uses bSifra_Kup/bSifObj as they stand after the load. The
    ''' Sifra_Pat list is read before the picture.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        PodigniSiteKomintPat(cnTek)
        PodigniSlika(bSifObj, bSifra_Kup, cnTek)
    End Sub

    ''' <summary>
    ''' Clears bImaseSlika first. When DigniSlikaDali is False it returns at once and leaves bSlika
    ''' untouched, so a previously held picture stays in memory. Any error while reading is absorbed
    ''' and the result is True in every path.
    ''' </summary>
    Private Function PodigniSlika(ByVal pSifra_Obj As String, ByVal pSifra_Kup As String, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim wRead As System.Data.SqlClient.SqlDataReader

        bImaseSlika = False
        If bDigniSlikaDali = False Then Return True

        'Za sliki trgovski objekti
        With Cmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKObjSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", pSifra_Obj))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", pSifra_Kup))
        End With

        Try
            wRead = Cmd.ExecuteReader()
            If wRead.Read Then
                ' A DBNull column value fails this cast. Control then goes to the Catch with
                ' bImaseSlika still False and bSlika not reassigned.
                bSlika = CType(wRead("SlikaKObj"), Byte())
                bImaseSlika = True
            Else
                bSlika = Nothing
            End If
            wRead.Close()

        Catch ex As Exception
            ' If ExecuteReader itself threw, wRead was never set and Close throws in turn. This
            ' inner Try absorbs that second exception.
            Try
                wRead.Close()
            Catch exMojEx As Exception
            End Try
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reads all Sifra_Pat codes for the current key into bacKomintPat, growing the array as rows
    ''' arrive. When TekParam.KomintPat is "N" it returns without touching the array, so the list
    ''' keeps whatever it held before.
    ''' </summary>
    Private Function PodigniSiteKomintPat(ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim j, MaxStavki As Integer
        Dim Cmd As New System.Data.SqlClient.SqlCommand
        Dim wReq As System.Data.SqlClient.SqlDataReader

        If TekParam.KomintPat = "N" Then Return True

        ' j is the index of the last filled slot, and -1 means none yet. The first ReDim gives 11
        ' slots, indices 0 to 10.
        j = -1
        MaxStavki = 10
        ReDim bacKomintPat(MaxStavki)

        With Cmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKomintPat"
            .Parameters.Clear()
            ParamKluc(Cmd)
        End With

        wReq = Cmd.ExecuteReader()
        While wReq.Read()
            j = j + 1
            ' Grows by 100 slots at a time. With 12 rows, the 12th row makes j = 11, which exceeds
            ' 10, so MaxStavki becomes 110 and the slots run 0 to 110.
            If j > MaxStavki Then
                MaxStavki = MaxStavki + 100
                ReDim Preserve bacKomintPat(MaxStavki)
            End If
            bacKomintPat(j) = Konv.ObjVoStr(wReq("Sifra_Pat"))
        End While
        wReq.Close()

        ' Trims to the rows actually read. In the 12-row case this gives indices 0 to 11. With no
        ' rows, j is -1 and the array becomes zero-length.
        ReDim Preserve bacKomintPat(j)
        Return True
    End Function

    ''' <summary>
    ''' Update of side data is delete-then-insert, so the stored Sifra_Pat rows and picture end up
    ''' matching memory. For example, if a loaded picture (bImaseSlika True) is replaced with Slika
    ''' = Nothing, the delete is sent and nothing is written back, so the picture is removed.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Also used as the first half of DodatnoIzm. It removes the Sifra_Pat rows first, then the
    ''' picture, on the same command.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        BrisiSiteKomintPat(MojCmd)
        BrisiKObjSliki(MojCmd)
        Return True
    End Function

    Private Function BrisiKObjSliki(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ' Deletes when the last load found a picture or a picture is held to write. bImaseSlika
        ' is always False after a load made with DigniSlikaDali off, so with no picture in
        ' memory no delete is sent.
        If bImaseSlika = False AndAlso bSlika Is Nothing Then Return True
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKObjSliki"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", bSifObj))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            .ExecuteNonQuery()
        End With
        Return True
    End Function


    ''' <summary>
    ''' Removes every Sifra_Pat row for the key in one call, unless TekParam.KomintPat is "N". It
    ''' mirrors the same switch in the save and load helpers.
    ''' </summary>
    Private Function BrisiSiteKomintPat(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If TekParam.KomintPat = "N" Then Return True

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiKomintPat"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Same parameter set as ParamNov through ParamOpst, with only the update procedure name
    ''' differing.
    ''' </summary>
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKObj"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)

            .Parameters.Add(New SqlClient.SqlParameter("@ImeObj", bImeObj))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeObj2", bImeObj2))
            .Parameters.Add(New SqlClient.SqlParameter("@Adresa", bAdresa))
            .Parameters.Add(New SqlClient.SqlParameter("@Adresa2", bAdresa2))
            .Parameters.Add(New SqlClient.SqlParameter("@SMesto", bSMesto))
            .Parameters.Add(New SqlClient.SqlParameter("@Posta", bPosta))
            .Parameters.Add(New SqlClient.SqlParameter("@Zemja", bZemja))

            .Parameters.Add(New SqlClient.SqlParameter("@Telefon", bTelefon))
            .Parameters.Add(New SqlClient.SqlParameter("@Tel1", bTel1))
            .Parameters.Add(New SqlClient.SqlParameter("@Tel2", bTel2))
            .Parameters.Add(New SqlClient.SqlParameter("@TelMobil", bTelMob))
            .Parameters.Add(New SqlClient.SqlParameter("@Fax", bFax))
            .Parameters.Add(New SqlClient.SqlParameter("@Telex", ""))
            .Parameters.Add(New SqlClient.SqlParameter("@EMail", bEMail))
            .Parameters.Add(New SqlClient.SqlParameter("@Kontakt", bKontakt))

            ' IIf evaluates both arguments, so Konv.ObjVoInt runs even when the field is empty.
            ' Only the chosen result becomes the parameter value.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_pat", IIf(bSifPat = "", DBNull.Value, Konv.ObjVoInt(bSifPat))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_pat2", IIf(bSifPat2 = "", DBNull.Value, Konv.ObjVoInt(bSifPat2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", IIf(bSifGrad = "", DBNull.Value, Konv.ObjVoInt(bSifGrad))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(bTipKup = "", DBNull.Value, bTipKup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_reg", IIf(bSifReg = "", DBNull.Value, bSifReg)))

            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(bSifKDrugo1 = "", DBNull.Value, Konv.ObjVoInt(bSifKDrugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", IIf(bSifKDrugo2 = "", DBNull.Value, Konv.ObjVoInt(bSifKDrugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo3", IIf(bSifKDrugo3 = "", DBNull.Value, Konv.ObjVoInt(bSifKDrugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo4", IIf(bSifKDrugo4 = "", DBNull.Value, Konv.ObjVoInt(bSifKDrugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo5", IIf(bSifKDrugo5 = "", DBNull.Value, Konv.ObjVoInt(bSifKDrugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo6", IIf(bSifKDrugo6 = "", DBNull.Value, Konv.ObjVoInt(bSifKDrugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo7", IIf(bSifKDrugo7 = "", DBNull.Value, Konv.ObjVoInt(bSifKDrugo7))))

            ' Unlike the other codes, KDrugo11 and KDrugo12 are left out of the call altogether
            ' when empty, instead of being sent as DBNull.
            If Not bSifKDrugo11 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KDrugo11", Konv.ObjVoInt(bSifKDrugo11)))
            If Not bSifKDrugo12 = "" Then .Parameters.Add(New SqlClient.SqlParameter("@KDrugo12", Konv.ObjVoInt(bSifKDrugo12)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_nivo", IIf(bSifNivo = "", DBNull.Value, bSifNivo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", IIf(bSifTip = "", DBNull.Value, bSifTip)))
            .Parameters.Add(New SqlClient.SqlParameter("@Star_kup", IIf(bStar_kup = "", DBNull.Value, bStar_kup)))

            .Parameters.Add(New SqlClient.SqlParameter("@Zabeleska", bZabel))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))


            .Parameters.Add(New SqlClient.SqlParameter("@BrProdMesta", bBrProdM))
            .Parameters.Add(New SqlClient.SqlParameter("@BrAktProdMesta", bAktBrProdM))
            .Parameters.Add(New SqlClient.SqlParameter("@Prenesen", bPrenesen))

            .Parameters.Add(New SqlClient.SqlParameter("@BrPoseti", bBrPoseti))
            .Parameters.Add(New SqlClient.SqlParameter("@m2", bM2))

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_VPJ", IIf(bSifra_VPJ = "", DBNull.Value, bSifra_VPJ)))
            .Parameters.Add(New SqlClient.SqlParameter("@GLN", IIf(bGLN = "", DBNull.Value, bGLN)))
            .Parameters.Add(New SqlClient.SqlParameter("@EMail2", bEMail2))
            .Parameters.Add(New SqlClient.SqlParameter("@EMail3", bEMail3))
            ' Tested after Trim, so a whitespace-only value is also left out of the call.
            If Not bSifra_Kup_Cenov.Trim() = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Cenov", bSifra_Kup_Cenov))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Delete of the record sends only the two key parts and clears any earlier parameters.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiKObjekti"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_kup", bSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_obj", bSifObj))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with a message in NasaGreska.Poraka when the object state is Nedefiniran, or
    ''' when a required field is blank. Only the first blank field is reported, checked in the order
    ''' Sifra_Kup, Sifra_Obj, ImeObj. For example, with Sifra_Kup set and Sifra_Obj blank, the
    ''' message is the "nevneseno", "pole" and "m-obj" resource strings joined.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim wCepnat As String
        Dim wNevneseno, wPole As String

        wNevneseno = resTek.GetStrRob("nevneseno")
        wPole = resTek.GetStrRob("pole")
        wCepnat = ""

        ' This state check comes before the field checks, so an undefined object reports only
        ' "Nedefiniran".
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If
        If bSifra_Kup.Trim() = "" Then
            wCepnat = resTek.GetStrRob("m-kupuvac")
        ElseIf bSifObj.Trim() = "" Then
            wCepnat = resTek.GetStrRob("m-obj")
        ElseIf bImeObj.Trim() = "" Then
            wCepnat = resTek.GetStrRob("Ime")
        End If

        If Not wCepnat = "" Then
            NasaGreska.Poraka = wNevneseno & wPole & wCepnat
            VoRed = False
            Exit Function
        End If

        VoRed = True
    End Function

    ''' <summary>
    ''' Copies one reader row into the fields, overwriting the key only when DaliSifra is True.
    ''' Convert.ToString turns DBNull into an empty string. Any exception is shown in a message box
    ''' and swallowed, so the fields read before the failing column hold new values and the rest
    ''' keep their old ones.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_Kup = Convert.ToString(sqlRead("Sifra_Kup"))
                bSifObj = Convert.ToString(sqlRead("Sifra_Obj"))
            End If

            bImeObj = Convert.ToString(sqlRead("ImeObj")).Trim()
            bImeObj2 = Convert.ToString(sqlRead("ImeObj2")).Trim()
            bAdresa = Convert.ToString(sqlRead("Adresa")).Trim
            bAdresa2 = Convert.ToString(sqlRead("Adresa2")).Trim
            bPosta = Convert.ToString(sqlRead("Posta")).Trim
            bSMesto = Convert.ToString(sqlRead("SMesto")).Trim
            bZemja = Convert.ToString(sqlRead("Zemja")).Trim

            bTelefon = Convert.ToString(sqlRead("Telefon")).Trim
            bTel1 = Convert.ToString(sqlRead("Tel1")).Trim
            bTel2 = Convert.ToString(sqlRead("Tel2")).Trim
            bTelMob = Convert.ToString(sqlRead("TelMobil")).Trim
            bFax = Convert.ToString(sqlRead("Fax")).Trim
            bEMail = Convert.ToString(sqlRead("EMail")).Trim
            bKontakt = Convert.ToString(sqlRead("Kontakt")).Trim

            bSifPat = Konv.ObjVoStr(sqlRead("Sifra_pat")).Trim
            bSifPat2 = Konv.ObjVoStr(sqlRead("Sifra_pat2"))
            bSifGrad = Konv.ObjVoStr(sqlRead("Sifra_grad")).Trim
            bTipKup = Konv.ObjVoStr(sqlRead("TipKup")).Trim
            bSifReg = Konv.ObjVoStr(sqlRead("Sifra_reg")).Trim

            bSifKDrugo1 = Konv.ObjVoStr(sqlRead("kdrugo1")).Trim
            bSifKDrugo2 = Konv.ObjVoStr(sqlRead("kdrugo2")).Trim
            bSifKDrugo3 = Konv.ObjVoStr(sqlRead("kdrugo3")).Trim
            bSifKDrugo4 = Konv.ObjVoStr(sqlRead("kdrugo4")).Trim
            bSifKDrugo5 = Konv.ObjVoStr(sqlRead("kdrugo5")).Trim
            bSifKDrugo6 = Konv.ObjVoStr(sqlRead("kdrugo6")).Trim
            bSifKDrugo7 = Konv.ObjVoStr(sqlRead("kdrugo7")).Trim
            bSifKDrugo11 = Konv.ObjVoStr(sqlRead("kdrugo11")).Trim
            bSifKDrugo12 = Konv.ObjVoStr(sqlRead("kdrugo12")).Trim
            bSifNivo = Konv.ObjVoStr(sqlRead("sifra_nivo")).Trim
            bSifTip = Konv.ObjVoStr(sqlRead("Sifra_tip")).Trim
            bStar_kup = Konv.ObjVoStr(sqlRead("Star_kup")).Trim

            bZabel = Konv.ObjVoStr(sqlRead("Zabeleska"))
            bAktiven = Konv.ObjVoStr(sqlRead("Aktiven"))

            bBrProdM = Konv.ObjVoInt(sqlRead("BrProdMesta"))
            bAktBrProdM = Konv.ObjVoInt(sqlRead("BrAktProdMesta"))
            bPrenesen = Konv.ObjVoStr(sqlRead("Prenesen"))

            bBrPoseti = Konv.ObjVoInt(sqlRead("BrPoseti"))
            bM2 = Konv.ObjVoInt(sqlRead("m2"))

            bSifra_VPJ = Konv.ObjVoStr(sqlRead("Sifra_VPJ"))
            bGLN = Konv.ObjVoStr(sqlRead("GLN"))
            bEMail2 = Convert.ToString(sqlRead("EMail2")).Trim
            bEMail3 = Convert.ToString(sqlRead("EMail3")).Trim
            bSifra_Kup_Cenov = Konv.ObjVoStr(sqlRead("Sifra_Kup_Cenov")).Trim

            ' The same ImeTugaSifra flag makes ParamPodigni send @ImeTugaSifra = "D". Reading the
            ' name columns only under it keeps the reads tied to a request that asked for them.
            If ImeTugaSifra Then
                tIme_VPJ = Konv.ObjVoStr(sqlRead("Ime_VPJ"))
                tIme_Kdrugo1 = Konv.ObjVoStr(sqlRead("Ime_1K"))
                tIme_Kdrugo2 = Konv.ObjVoStr(sqlRead("Ime_2K"))
                tIme_Kdrugo3 = Konv.ObjVoStr(sqlRead("Ime_3K"))
                tIme_Kdrugo4 = Konv.ObjVoStr(sqlRead("Ime_4K"))
                tIme_Kdrugo5 = Konv.ObjVoStr(sqlRead("Ime_5K"))
                tIme_Kdrugo6 = Konv.ObjVoStr(sqlRead("Ime_6K"))
                tIme_Kdrugo7 = Konv.ObjVoStr(sqlRead("Ime_7K"))

                tIme_Region = Konv.ObjVoStr(sqlRead("ImeRegion"))
                tIme_Grad = Konv.ObjVoStr(sqlRead("ImeGrad"))
                tIme_GTipKup = Konv.ObjVoStr(sqlRead("TipKup"))
            Else
                PrazniTugiSifri()
            End If

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source() + ex.GetBaseException.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' DaliSebePodigni True (from SebePodigni) loads by the held key, and False (from the public
    ''' Podigni) loads by pSifKup/pSifObj.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal DaliSebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKObj"
            .Parameters.Clear()

            If DaliSebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

            If ImeTugaSifra Then
                .Parameters.Add(New SqlClient.SqlParameter("@ImeTugaSifra", "D"))
            End If

        End With
    End Sub

    ''' <summary>
    ''' Shared by load, Sifra_Pat save/delete/load and the main save. Sifra_Kup is sent as text and
    ''' Sifra_obj is converted with Konv.TxtVoInt16.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifra_Kup))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_obj", Konv.TxtVoInt16(bSifObj)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", pSifKup))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_obj", Konv.TxtVoInt16(pSifObj)))
        End With
    End Sub


    ''' <summary>
    ''' With GledajBroj False only Sifra_Kup must be non-empty. With True both parts must be. For
    ''' example, Sifra_Kup "12" and Sifra_Obj "" gives True for False and False for True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Kup = "" Then
            KompletenKluc = False
            Exit Function
        End If
        If GledajBroj Then
            If bSifObj = "" Then
                KompletenKluc = False
                Exit Function
            End If
        End If
        KompletenKluc = True
    End Function

    ''' <summary>
    ''' Stores the requested key in pSifKup/pSifObj and asks the base Podigni to load by them.
    ''' DodeliOdObj is raised whether or not the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Kup As String, ByVal Sifra_Obj As String, Optional ByVal OpcPostoi As PodigniOpcii = PodigniOpcii.Postoecki, Optional ByRef NasaGreska As Greski = Nothing) As Boolean
        pSifKup = Sifra_Kup
        pSifObj = Sifra_Obj

        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function


    ''' <summary>
    ''' Loads by the held key with PodigniOpcii.PostoiNepostoi. The error detail in wGreska is
    ''' dropped, and only the Boolean comes back.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim wGreska As Greski

        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, wGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Every assignment reloads the record while the key is complete, even one that repeats the
    ''' current value. Setting Sifra_Kup while Sifra_Obj is still empty does not load, and the later
    ''' Sifra_Obj assignment does.
    ''' </summary>
    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifra_Kup
        End Get
        Set(ByVal Value As String)
            bSifra_Kup = Value.Trim()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sifra_Obj() As String
        Get
            Sifra_Obj = bSifObj
        End Get
        Set(ByVal Value As String)
            bSifObj = Value.Trim()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Like the text setters that follow, the value is trimmed and compared with the stored one.
    ''' ObrabCepnat(True) runs only on a real change, so assigning " A " over "A" does nothing.
    ''' </summary>
    Public Property ImeObj() As String
        Get
            ImeObj = bImeObj
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bImeObj Then
                bImeObj = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property ImeObj2() As String
        Get
            ImeObj2 = bImeObj2
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim()
            If Not wTemp = bImeObj2 Then
                bImeObj2 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Adresa() As String
        Get
            Adresa = bAdresa
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim()
            If Not wTemp = bAdresa Then
                bAdresa = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Adresa2() As String
        Get
            Adresa2 = bAdresa2
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bAdresa2 Then
                bAdresa2 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Posta() As String
        Get
            Posta = bPosta
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bPosta Then
                bPosta = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SMesto() As String
        Get
            SMesto = bSMesto
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bSMesto Then
                bSMesto = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Zemja() As String
        Get
            Zemja = bZemja
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bZemja Then
                bZemja = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Telefon() As String
        Get
            Telefon = bTelefon
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bTelefon Then
                bTelefon = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Telefon1() As String
        Get
            Telefon1 = bTel1
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bTel1 Then
                bTel1 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Telefon2() As String
        Get
            Telefon2 = bTel2
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bTel2 Then
                bTel2 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property TelMobil() As String
        Get
            TelMobil = bTelMob
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bTelMob Then
                bTelMob = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Fax() As String
        Get
            Fax = bFax
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bFax Then
                bFax = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property EMail() As String
        Get
            EMail = bEMail
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bEMail Then
                bEMail = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kontakt() As String
        Get
            Kontakt = bKontakt
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bKontakt Then
                bKontakt = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The code fields keep text here. Conversion to numbers happens only when ParamOpst builds the
    ''' save parameters, and an empty string there becomes DBNull.
    ''' </summary>
    Public Property Sifra_Pat() As String
        Get
            Sifra_Pat = bSifPat
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifPat Then
                bSifPat = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Pat2() As String
        Get
            Sifra_Pat2 = bSifPat2
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifPat2 Then
                bSifPat2 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_grad() As String
        Get
            Sifra_grad = bSifGrad
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifGrad Then
                bSifGrad = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property TipKup() As String
        Get
            TipKup = bTipKup
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bTipKup Then
                bTipKup = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Star_kup() As String
        Get
            Star_kup = bStar_kup
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim

            If Not wTemp = bStar_kup Then
                bStar_kup = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_Reg() As String
        Get
            Sifra_Reg = bSifReg
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim

            If Not wTemp = bSifReg Then
                bSifReg = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KD1() As String
        Get
            Sifra_KD1 = bSifKDrugo1
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo1 Then
                bSifKDrugo1 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KD2() As String
        Get
            Sifra_KD2 = bSifKDrugo2
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo2 Then
                bSifKDrugo2 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KD3() As String
        Get
            Sifra_KD3 = bSifKDrugo3
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo3 Then
                bSifKDrugo3 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KD4() As String
        Get
            Sifra_KD4 = bSifKDrugo4
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo4 Then
                bSifKDrugo4 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_KD5() As String
        Get
            Sifra_KD5 = bSifKDrugo5
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo5 Then
                bSifKDrugo5 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KD6() As String
        Get
            Sifra_KD6 = bSifKDrugo6
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo6 Then
                bSifKDrugo6 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KD7() As String
        Get
            Sifra_KD7 = bSifKDrugo7
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo7 Then
                bSifKDrugo7 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_KD11() As String
        Get
            Sifra_KD11 = bSifKDrugo11
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo11 Then
                bSifKDrugo11 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KD12() As String
        Get
            Sifra_KD12 = bSifKDrugo12
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifKDrugo12 Then
                bSifKDrugo12 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property Sifra_Nivo() As String
        Get
            Sifra_Nivo = bSifNivo
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifNivo Then
                bSifNivo = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Tip() As String
        Get
            Sifra_Tip = bSifTip
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bSifTip Then
                bSifTip = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The integer setters compare the raw value. ObrabCepnat(True) runs only when the number
    ''' differs from the stored one.
    ''' </summary>
    Public Property BrProdM() As Int32
        Get
            Return bBrProdM
        End Get
        Set(ByVal value As Int32)
            If Not value = bBrProdM Then
                bBrProdM = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrAktProdM() As Int32
        Get
            Return bAktBrProdM
        End Get
        Set(ByVal value As Int32)
            If Not value = bAktBrProdM Then
                bAktBrProdM = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property M2() As Int32
        Get
            Return bM2
        End Get
        Set(ByVal value As Int32)
            If Not value = bM2 Then
                bM2 = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrPoseti() As Int32
        Get
            Return bBrPoseti
        End Get
        Set(ByVal value As Int32)
            If Not value = bBrPoseti Then
                bBrPoseti = value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The comparison uses the untrimmed value and the stored value is then trimmed.
    ''' </summary>
    Public Property Zabeleska() As String
        Get
            Return bZabel
        End Get
        Set(ByVal value As String)
            If Not value = bZabel Then
                bZabel = value.Trim()
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal value As String)
            If Not value = bAktiven Then
                bAktiven = value.Trim()
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Prenesen() As String
        Get
            Return bPrenesen
        End Get
        Set(ByVal value As String)
            If Not value = bPrenesen Then
                bPrenesen = value.Trim()
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trims and stores without comparing and without calling ObrabCepnat.
    ''' </summary>
    Public Property Sifra_VPJ() As String
        Get
            Sifra_VPJ = bSifra_VPJ
        End Get
        Set(ByVal Value As String)
            bSifra_VPJ = Value.Trim
        End Set
    End Property

    Public Property GLN() As String
        Get
            GLN = bGLN
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bGLN Then
                bGLN = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Kup_Cenov() As String
        Get
            Sifra_Kup_Cenov = bSifra_Kup_Cenov
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Trim(Value)
            If Not wTemp = bSifra_Kup_Cenov Then
                bSifra_Kup_Cenov = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empty unless the last load ran with ImeTugaSifra set. PrazniTugiSifri clears it otherwise.
    ''' </summary>
    Public ReadOnly Property Ime_VPJ() As String
        Get
            Ime_VPJ = tIme_VPJ
        End Get
    End Property


    ''' <summary>
    ''' The getter hands out the internal array reference, so changing its elements changes the list
    ''' that ZacuvajKomintPat will save. The setter copies the elements and reallocates only when
    ''' the length differs. For example, a 3-entry list set to 5 values is ReDimmed to indices 0 to
    ''' 4 and then filled. The setter does not call ObrabCepnat.
    ''' </summary>
    Public Property KomintPat() As String()
        Get
            KomintPat = bacKomintPat
        End Get
        Set(ByVal Value() As String)
            If Value Is Nothing Then
                bacKomintPat = Nothing
            Else
                Dim MaxStav As Integer
                MaxStav = Value.Length()
                If (bacKomintPat Is Nothing) OrElse (bacKomintPat.Length <> MaxStav) Then
                    ReDim bacKomintPat(MaxStav - 1)
                End If
                Array.Copy(Value, bacKomintPat, MaxStav)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must be set before a load to have the picture read. DrugoReset leaves it unchanged.
    ''' </summary>
    Public Property DigniSlikaDali() As Boolean
        Get
            Return bDigniSlikaDali
        End Get
        Set(ByVal value As Boolean)
            bDigniSlikaDali = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the caller's array reference and always calls ObrabCepnat(True), with no comparison.
    ''' Setting Nothing after a loaded picture leads DodatnoIzm to delete the stored one without
    ''' writing a new one.
    ''' </summary>
    Public Property Slika() As Byte()
        Get
            Return bSlika
        End Get
        Set(ByVal value As Byte())
            bSlika = value
            ObrabCepnat(True)
        End Set
    End Property

    ''' <summary>
    ''' Read-only lookup name, filled by Smesti only under ImeTugaSifra.
    ''' </summary>
    Public ReadOnly Property Ime_KDrugo1() As String
        Get
            Return tIme_Kdrugo1
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo2() As String
        Get
            Return tIme_Kdrugo2
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo3() As String
        Get
            Return tIme_Kdrugo3
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo4() As String
        Get
            Return tIme_Kdrugo4
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo5() As String
        Get
            Return tIme_Kdrugo5
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo6() As String
        Get
            Return tIme_Kdrugo6
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo7() As String
        Get
            Return tIme_Kdrugo7
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo11() As String
        Get
            Return tIme_Kdrugo11
        End Get
    End Property

    Public ReadOnly Property Ime_KDrugo12() As String
        Get
            Return tIme_Kdrugo12
        End Get
    End Property


    ''' <summary>
    ''' Read-only, filled from the ImeGrad column when ImeTugaSifra was set for the load.
    ''' </summary>
    Public ReadOnly Property Ime_Grad() As String
        Get
            Ime_Grad = tIme_Grad
        End Get
    End Property

    Public ReadOnly Property Ime_Region() As String
        Get
            Ime_Region = tIme_Region
        End Get
    End Property


    Public ReadOnly Property Ime_GTipKup() As String
        Get
            Ime_GTipKup = tIme_GTipKup
        End Get
    End Property

    Public Property EMail2() As String
        Get
            EMail2 = bEMail2
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bEMail2 Then
                bEMail2 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property EMail3() As String
        Get
            EMail3 = bEMail3
        End Get
        Set(ByVal Value As String)
            Dim wTemp As String
            wTemp = Value.Trim
            If Not wTemp = bEMail3 Then
                bEMail3 = wTemp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared helper that deletes, in one call on the shared connection cn, every record for the
    ''' given Sifra_Kup. ExecuteNonQuery needs cn to be open. On any exception it shows the message
    ''' and returns False, and it returns True only after the call completes.
    ''' </summary>
    Public Shared Function BrisiObjektiZaKom(ByVal wSifKom As String) As Boolean
        Dim wBrisiKom As SqlClient.SqlCommand
        Dim wVrati As Boolean

        wVrati = False
        Try
            wBrisiKom = New SqlClient.SqlCommand
            With wBrisiKom
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_BrisiKObjektI_Za_Kup"
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", wSifKom))
                .ExecuteNonQuery()
            End With
            wVrati = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        BrisiObjektiZaKom = wVrati
    End Function

    ''' <summary>
    ''' Returns ImeObj for the key, or "" when either code converts through Konv.ObjVoInt to 0 or
    ''' less, or the load fails. For example, ("12", "0") returns "" without querying. A fresh
    ''' BazaKObj is created on each call.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifKup As String, ByVal wSifObj As String) As String
        Dim wObj As New BazaKObj, wGreska As Greski

        If Konv.ObjVoInt(wSifObj.Trim()) <= 0 OrElse Konv.ObjVoInt(wSifKup.Trim()) <= 0 Then Return ""
        If wObj.Podigni(wSifKup, wSifObj, PodigniOpcii.Postoecki, wGreska) Then
            Return wObj.ImeObj
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The ByRef outputs are blanked first, so a caller gets empty strings on every failing path.
    ''' On success they are read straight from the loaded instance's private fields, which Visual
    ''' Basic allows within the same class.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifKup As String, ByVal wSifObj As String, ByRef wAdresa As String, ByRef wMesto As String, ByRef wPosta As String) As String
        Dim wObj As New BazaKObj, wGreska As Greski

        wAdresa = ""
        wMesto = ""
        wPosta = ""
        If Konv.ObjVoInt(wSifObj.Trim()) <= 0 OrElse Konv.ObjVoInt(wSifKup.Trim()) <= 0 Then Return ""
        If wObj.Podigni(wSifKup, wSifObj, PodigniOpcii.Postoecki, wGreska) Then
            wAdresa = wObj.bAdresa
            wMesto = wObj.bSMesto
            wPosta = wObj.bPosta

            Return wObj.ImeObj
        End If
        Return ""
    End Function

End Class
