' Each shared method on IzvMatic builds a stored-procedure SqlCommand on the shared connection cn,
' adds the caller's filters as parameters and passes the command to a report form. All of them
' follow the same order: set the timeout and command type, add parameters, create the form with a
' layout name, procedure name, title and two extra texts, set Text and OutPutNa, hand over the
' command with PostTekRep, apply any extra options, call Startuvaj, then call Show only for output
' "E" or "G". Most filter strings that are empty are sent as DBNull rather than as an empty
' string. Five methods use TimeOutStd and six use TimeOutGolem().
Imports WTrgP.RegMatic

Imports WTrgP.Util
Imports System.Data.SqlClient

Partial Public Class IzvMatic

    ''' <summary>
    ''' Runs sp_Pregled_GrKup_OdObj filtered by a customer code and an object code, and shows it on
    ''' the crPrGrKup layout with the standard timeout.
    ''' </summary>
    Public Overloads Shared Sub PregGrKupOdObj(ByVal EkranPrinter As String, ByVal Kup As String, ByVal Obj As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String
        Dim oFrm As IzvPreglMatic

        With Cmd
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_Pregled_GrKup_OdObj"
            NazvTab = "PREGLED NA GRUPI OBJEKTI ZA DADEN KOMINTENT"
            .CommandText = SPName
            ' IIf returns Object, so the name/value SqlParameter constructor infers the type from
            ' the value; Kup "" gives @Sifra_Kup = NULL, while Kup "105" is sent as the text
            ' "105".
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(Obj = "", DBNull.Value, Obj)))

            ' The last two constructor arguments stay empty here; PregOperatori is the method that
            ' fills them, with its criteria text and activity text.
            oFrm = New IzvPreglMatic("crPrGrKup", SPName, NazvTab, "", "")
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            ' PostTekRep receives the command after Text and OutPutNa are set and before
            ' Startuvaj, in the same order every method in this class uses.
            oFrm.PostTekRep(Cmd)
            oFrm.Startuvaj()
            ' Show is called only when EkranPrinter is "E" or "G"; any other value, such as "P",
            ' still runs Startuvaj but never shows the form.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()
        End With
    End Sub

    Public Overloads Shared Sub PregGrArt(ByVal EkranPrinter As String, ByVal GrArt As String, _
                                          ByVal Diviz As String, ByVal Prikazi As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String
        Dim oFrm As IzvPreglOpst

        With Cmd
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_Pregled_GrArt"
            NazvTab = "PREGLED NA GRUPI ARTIKLI"
            .CommandText = SPName
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrArt", IIf(GrArt = "", DBNull.Value, GrArt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Diviz = "", DBNull.Value, Diviz)))
            ' Prikazi is not mapped to DBNull, so an empty Prikazi reaches the procedure as an
            ' empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Prikazi", Prikazi))

            oFrm = New IzvPreglOpst("crPrGrKup", SPName, NazvTab, "", "")
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)

            ' Only "N", "K" and "D" are forwarded to Startuvaj; any other value, for example "" or
            ' "X", calls the parameterless Startuvaj, although @Prikazi still carries it.
            If Prikazi = "N" Then
                oFrm.Startuvaj("N")
            ElseIf Prikazi = "K" Then
                oFrm.Startuvaj("K")
            ElseIf Prikazi = "D" Then
                oFrm.Startuvaj("D")
            Else
                oFrm.Startuvaj()
            End If

            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()
        End With
    End Sub

    ''' <summary>
    ''' Runs sp_PregledSostavPelveLin with no parameters and TimeOutGolem(), on the crPrNormGOrgEd
    ''' layout, passing the empty Partneri and Aktiven strings as the form's last two arguments.
    ''' </summary>
    Public Overloads Shared Sub PreglSostavPelveLin(ByVal EkranPrinter As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String, Aktiven As String
        Dim oFrm As IzvPreglMatic
        Dim Partneri As String = ""
        Aktiven = ""

        With Cmd
            ' TimeOutGolem() is used instead of TimeOutStd, as in every method here that runs with
            ' the longer timeout.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_PregledSostavPelveLin"
            NazvTab = "PREGLED NA SOSTAVNICI PO BOI"
            .CommandText = SPName

            oFrm = New IzvPreglMatic("crPrNormGOrgEd", SPName, NazvTab, Partneri, Aktiven)
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()

        End With
    End Sub

    ''' <summary>
    ''' Same steps as PreglSostavPelveLin, with only the procedure and title changed. Both use the
    ''' crPrNormGOrgEd layout.
    ''' </summary>
    Public Overloads Shared Sub PreglFazi(ByVal EkranPrinter As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String, Aktiven As String
        Dim oFrm As IzvPreglMatic
        Dim Partneri As String = ""
        Aktiven = ""

        With Cmd
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_PregledFazi"
            NazvTab = "PREGLED NA FAZI"
            .CommandText = SPName

            oFrm = New IzvPreglMatic("crPrNormGOrgEd", SPName, NazvTab, Partneri, Aktiven)
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()

        End With
    End Sub

    ''' <summary>
    ''' Follows the same steps as PreglFazi, but with sp_PregledVelicSkala as the procedure and its
    ''' own title, still on the crPrNormGOrgEd layout.
    ''' </summary>
    Public Overloads Shared Sub PreglVelicSkala(ByVal EkranPrinter As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String, Aktiven As String
        Dim oFrm As IzvPreglMatic
        Dim Partneri As String = ""
        Aktiven = ""

        With Cmd
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_PregledVelicSkala"
            NazvTab = "PREGLED NA ..."
            .CommandText = SPName

            oFrm = New IzvPreglMatic("crPrNormGOrgEd", SPName, NazvTab, Partneri, Aktiven)
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()

        End With
    End Sub

    ''' <summary>
    ''' Before it builds the command, this method prepares two texts for the form: Kriter from the
    ''' org unit and operator group, and Partneri from the activity flag. It also maps the
    ''' GrupirajPo value to a one-letter code for the form.
    ''' </summary>
    Public Overloads Shared Sub PregOperatori(ByVal EkranPrinter As String, ByVal OrgEd As String,
                                              ByVal GrOper As String, ByVal Aktiven As String, ByVal GrpBy As GrupirajPo)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String, Partneri As String = ""
        Dim oFrm As IzvPreglMatic
        Dim Kriter As String = "", GroupBy As String
        Dim zz As Greski
        ' The default is "X". PoGrupa gives "G" and PoLokacija gives "O"; any other GrupirajPo
        ' value leaves "X".
        GroupBy = "X"
        If GrpBy = GrupirajPo.PoGrupa Then
            GroupBy = "G"
        ElseIf GrpBy = GrupirajPo.PoLokacija Then
            GroupBy = "O"
        End If
        ' The org unit is looked up with BazaOrgEd.Podigni in Postoecki mode. Its code and ImeOE
        ' are added to Kriter only if Podigni returns True, but @Sifra_Oe is sent either way.
        If OrgEd <> "" Then
            Dim ooe As New BazaOrgEd
            If ooe.Podigni(OrgEd, PodigniOpcii.Postoecki, zz) Then
                ' With OrgEd "12", Kriter becomes "12", a space, then the unit's ImeOE.
                Kriter = Kriter & OrgEd & " " & ooe.ImeOE
            End If
        End If

        If GrOper <> "" Then
            ' The group text always starts with vbCrLf, so when there is no org-unit text Kriter
            ' begins with a blank line, for example vbCrLf & "Grupa na operatori: 3".
            Kriter = Kriter & vbCrLf & "Grupa na operatori: " & GrOper
        End If

        ' Only "D" and "N" produce a caption. Any other non-empty Aktiven leaves Partneri empty
        ' but is still sent unchanged as @Aktiven.
        If Aktiven = "D" Then
            Partneri = "Aktivni operatori"
        ElseIf Aktiven = "N" Then
            Partneri = "Neaktivni operatori"
        End If

        With Cmd
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_PregledOperatori"
            NazvTab = "PREGLED NA OPERATORI"
            .CommandText = SPName
            If OrgEd <> "" Then
                ' The org-unit code is converted to an integer with Konv.ObjVoInt, and only when
                ' it is non-empty, while GrOper and Aktiven are sent as text.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", System.DBNull.Value))
            End If
            If GrOper <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrOper", GrOper))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrOper", DBNull.Value))
            End If
            If Aktiven <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", Aktiven))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", DBNull.Value))
            End If

            ' Kriter and Partneri become the form's fourth and fifth arguments, and the layout is
            ' crPreglOperatori.
            oFrm = New IzvPreglMatic("crPreglOperatori", SPName, NazvTab, Kriter, Partneri)
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            ' The grouping code is handed to the form after PostTekRep and before Startuvaj, so it
            ' is already set when the report starts.
            oFrm.GrpBy(GroupBy)

            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()
        End With
    End Sub

    ''' <summary>
    ''' Runs sp_Pregled_GrArt_OdArtikal for one article code (empty gives NULL) on the crPrGrKup
    ''' layout with the standard timeout.
    ''' </summary>
    Public Shared Sub PregGrArtOdArt(ByVal EkranPrinter As String, ByVal Art As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String
        Dim oFrm As IzvPreglMatic

        With Cmd
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_Pregled_GrArt_OdArtikal"
            NazvTab = "PREGLED NA GRUPI ARTIKLI ZA DADEN ARTIKAL"
            .CommandText = SPName

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))

            oFrm = New IzvPreglMatic("crPrGrKup", SPName, NazvTab, "", "")
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()
        End With
    End Sub

    ''' <summary>
    ''' Text filters (article range, group, subgroup, location) go as strings or DBNull. The seven
    ''' APod values and Div are converted to integers with Konv.ObjVoInt, and each of them also
    ''' becomes DBNull when empty.
    ''' </summary>
    Public Shared Sub PreglABarPak(ByVal EkranPrinter As String, ByVal ArtOd As String, ByVal Artdo As String, _
                                   ByVal Gr As String, ByVal Podg As String, ByVal Div As String, _
                                   ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, _
                                   ByVal APod4 As String, ByVal APod5 As String, ByVal APod6 As String, _
                                   ByVal APod7 As String, ByVal Lok As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String, Partneri As String
        Dim oFrm As IzvPreglMatic

        Partneri = ""

        With Cmd
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_Pregl_ABarPak"
            NazvTab = "PREGLED NA BARKODOVI ZA ARTIKLI"
            .CommandText = SPName
            ' The explicit If/Else blocks and the IIf calls below have the same effect here: an
            ' empty string becomes DBNull and anything else is sent unchanged.
            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            End If
            If Artdo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", Artdo))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            End If
            If Podg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            End If
            If Gr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            End If
            If Lok <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            End If
            ' IIf evaluates both branches, so Konv.ObjVoInt(APod1) runs even when APod1 is "", and
            ' its result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod6", IIf(APod6 = "", DBNull.Value, Konv.ObjVoInt(APod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod7", IIf(APod7 = "", DBNull.Value, Konv.ObjVoInt(APod7))))
            ' Here the division code is sent as an integer, whereas PregGrArt sends its division
            ' code to the same-named @Sifra_Div as text.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            ' The layout is crNemaTakov, and the fourth argument is left empty because this method
            ' builds no criteria text.
            oFrm = New IzvPreglMatic("crNemaTakov", SPName, NazvTab, "", Partneri)
            oFrm.Text = NazvTab

            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            ' FixniColVoExcel is set between PostTekRep and Startuvaj; only this method and
            ' PregKatSpecPakuv set it.
            oFrm.FixniColVoExcel = True
            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()
        End With
    End Sub

    ''' <summary>
    ''' Runs sp_list_TipKatPakuv with no parameters on the crPrGrKup layout with the standard
    ''' timeout.
    ''' </summary>
    Public Shared Sub PregTipKatPakuv(ByVal EkranPrinter As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String
        Dim oFrm As IzvPreglMatic

        With Cmd
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_list_TipKatPakuv"
            NazvTab = "PREGLED NA TIPOVI NA PAKUVAWA NA ARTIKAL"
            .CommandText = SPName

            oFrm = New IzvPreglMatic("crPrGrKup", SPName, NazvTab, "", "")
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()

        End With
    End Sub

    ''' <summary>
    ''' Same steps as PregTipKatPakuv, running sp_list_TIPkatstatus under its own title.
    ''' </summary>
    Public Shared Sub PregTipKatStatus(ByVal EkranPrinter As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String
        Dim oFrm As IzvPreglMatic

        With Cmd
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_list_TIPkatstatus"
            NazvTab = "PREGLED NA TIPOVI NA STATUS NA ARTIKAL"
            .CommandText = SPName

            oFrm = New IzvPreglMatic("crPrGrKup", SPName, NazvTab, "", "")
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            oFrm.PostTekRep(Cmd)
            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()

        End With
    End Sub

    ''' <summary>
    ''' Collects the widest set of filters in the class, reads one setting from TekParam, and is the
    ''' only method here that sets landscape orientation and calls PrikPoSo.
    ''' </summary>
    Public Shared Sub PregKatSpecPakuv(ByVal EkranPrinter As String, ByVal ArtOd As String, ByVal Artdo As String, _
                                       ByVal Gr As String, ByVal Podg As String, ByVal Dob As String, _
                                       ByVal Brand As String, ByVal ZBrand As String, ByVal Div As String, _
                                       ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, _
                                       ByVal APod4 As String, ByVal APod5 As String, ByVal APod6 As String, _
                                       ByVal APod7 As String, ByVal TipMat As String, ByVal Lok As String)
        Dim Cmd As New SqlClient.SqlCommand("", cn)
        Dim SPName As String, NazvTab As String, Partneri As String
        Dim oFrm As IzvPreglMatic
        Dim SoSlog As String
        Partneri = ""

        ' The setting is read once per call, before the form exists, and is later passed unchanged
        ' to PrikPoSo.
        SoSlog = TekParam.ZemiStr("SpecPakuv_NaEdProizv")

        With Cmd
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            SPName = "sp_PreglKatSpecPakuv"
            NazvTab = "PROIZVODSTVENA SPECIFIKACIJA"
            .CommandText = SPName

            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            End If
            If Artdo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", Artdo))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            End If
            If Podg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            End If
            If Gr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            End If
            If Div <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", Konv.ObjVoInt(Div)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))
            End If
            If Brand <> "" Then
                ' Brand and ZBrand are converted with Konv.TxtVoInt16, unlike the other numeric
                ' codes, which use ObjVoInt. Brand is sent as @Sifra_Drg rather than under a brand
                ' name.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
            End If
            If ZBrand <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(ZBrand)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            End If
            ' The APod1 to APod7 arguments go to @Drugo1 to @Drugo7 here, while PreglABarPak sends
            ' the same kind of values as @APod1 to @APod7.
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(APod6 = "", DBNull.Value, Konv.ObjVoInt(APod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(APod7 = "", DBNull.Value, Konv.ObjVoInt(APod7))))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
            ' The Dob argument is sent as text in @Kto, or as NULL when empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipMat", IIf(TipMat = "", DBNull.Value, Konv.ObjVoInt(TipMat))))

            oFrm = New IzvPreglMatic("crPrKatSpecPakuv", SPName, NazvTab, "", Partneri)
            oFrm.Text = NazvTab
            oFrm.OutPutNa = EkranPrinter
            ' Orientacija is set to "L" before PostTekRep; no other method in this class sets it.
            oFrm.Orientacija = "L"
            oFrm.PostTekRep(Cmd)
            oFrm.FixniColVoExcel = True

            ' PrikPoSo is called after FixniColVoExcel and before Startuvaj, so the TekParam value
            ' is in place when the report starts.
            oFrm.PrikPoSo(SoSlog)

            oFrm.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then oFrm.Show()
        End With

    End Sub

End Class
