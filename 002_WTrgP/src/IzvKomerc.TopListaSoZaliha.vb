' Builds and launches a report backed by the stored procedure sp_Art_TopLista_So_Zaliha. The
' single shared method turns dozens of string filter arguments into SQL parameters, sending NULL
' wherever a filter is empty, and assembles two header texts from code lookups and document
' fields. An IzvPreglKomerc report receives the report name, procedure name, an upper-cased
' resource title and both trimmed header texts, plus a description array filled by
' IzvPreglOpisi.PopolniOpisi. The prepared command is attached with PostTekRep before Startuvaj
' runs, and the form is shown only for the "E" and "G" output modes.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports WTrgP.BP.Instrukcii
Partial Public Class IzvKomerc

    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means "no filter". Numeric and date
    ''' filters are converted only when non-empty. The DaNe arguments choose between inclusion and
    ''' exclusion for the Pod groups (KontraPod1 to KontraPod7) and switch grouping by
    ''' organisational unit on or off (PoOrgEd).
    ''' </summary>
    Public Shared Sub TopListaSoZaliha( _
     ByVal EkranPrinter As String, _
     ByVal OrgEd As String, _
     ByVal KoiOE As String, _
     ByVal DatOd As String, _
     ByVal DatDo As String, _
     ByVal ArtOd As String, _
     ByVal ArtDo As String, _
     ByVal ImeArtDel As String, _
     ByVal KupOd As String, _
     ByVal KupDo As String, _
     ByVal Podred As PodreduvanjeKomerc, _
     ByVal Dobav As String, _
     ByVal Grupa As String, _
     ByVal Podgr As String, _
     ByVal Lokac As String, _
     ByVal Brand As String, _
     ByVal ZBrand As String, _
     ByVal Pod1 As String, _
     ByVal Pod2 As String, _
     ByVal Pod3 As String, _
     ByVal Pod4 As String, _
     ByVal Pod5 As String, _
     ByVal Pod6 As String, _
     ByVal Pod7 As String, _
     ByVal KontraPod1 As DaNe, _
     ByVal KontraPod2 As DaNe, _
     ByVal KontraPod3 As DaNe, _
     ByVal KontraPod4 As DaNe, _
     ByVal KontraPod5 As DaNe, _
     ByVal KontraPod6 As DaNe, _
     ByVal KontraPod7 As DaNe, _
     ByVal TipKup As String, _
     ByVal Gradovi As String, _
     ByVal Regioni As String, _
     ByVal Pat As String, _
     ByVal Objekti As String, _
     ByVal KomercKako As String, _
     ByVal TipDokProd As String, _
     ByVal Drugo1 As String, _
     ByVal Drugo2 As String, _
     ByVal Drugo3 As String, _
     ByVal Drugo4 As String, _
     ByVal Drugo5 As String, _
     ByVal Drugo6 As String, _
     ByVal Drugo7 As String, _
     ByVal Nivo As String, _
     ByVal OrgEdZaliha As String, _
     ByVal OrgEdDok As String, _
     ByVal SifraDok As String, _
     ByVal BrDok As String, _
     ByVal PoOrgEd As DaNe, _
     ByVal OrgEdNar As String, _
     ByVal SifraNar As String, _
     ByVal BrNar As String)

        Dim cmd As New SqlCommand
        Dim NazivRep As String
        Dim StorProcedura As String
        Dim PomStr As String
        Dim PomStrKF As String
        Dim KF1 As String
        Dim KF2 As String
        Dim KF3 As String
        Dim KF4 As String
        Dim KF5 As String
        Dim KF6 As String
        Dim KF7 As String
        Dim S As String

        Dim Rep As IzvPreglKomerc
        Dim FlaOpisi() As String
        Dim FrmOpisi As IzvPreglOpisi
        Dim ImaGreska As Greski

        ' The report name and procedure name travel together into the IzvPreglKomerc constructor,
        ' so changing one usually means changing the matching report layout or procedure
        ' signature.
        NazivRep = "crTopListaArtZal"
        StorProcedura = "sp_Art_TopLista_So_Zaliha"
        ' The same upper-cased resource text is passed to the constructor and later assigned again
        ' to Rep.Text, so the window caption matches the report title.
        S = UCase(resOpisi.GetStrRob("rt-prod_sozal"))
        PomStr = ""
        PomStrKF = ""

        Dim _Grupir As String = "S"
        ' Becomes "D" when grouping by organisational unit is requested and "N" otherwise. The
        ' value is sent as @PoOrgEd and is also passed to Rep.GrpBy, so the query and the report
        ' grouping stay in step.
        Dim _PoMesec As String = ObjVoStr(IIf(PoOrgEd = DaNe.Da, "D", "N"))
        ' Each KF flag stays empty unless its KontraPod argument is Da. The parameter block below
        ' turns an empty flag into DBNull, so the procedure only ever sees "D" or NULL and never
        ' "N".
        KF1 = ""
        KF2 = ""
        KF3 = ""
        KF4 = ""
        KF5 = ""
        KF6 = ""
        KF7 = ""

        ' Example: with KontraPod3 = Da and the rest Ne, only KF3 becomes "D", so @KFPod3 = 'D'
        ' and the other six @KFPod parameters are NULL.
        If KontraPod1 = DaNe.Da Then
            KF1 = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            KF2 = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            KF3 = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            KF4 = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            KF5 = "D"
        End If
        If KontraPod6 = DaNe.Da Then
            KF6 = "D"
        End If
        If KontraPod7 = DaNe.Da Then
            KF7 = "D"
        End If

        If Podred = PodreduvanjeKomerc.PoIme Then
            _Grupir = "A"
        ElseIf Podred = PodreduvanjeKomerc.PoVrednost Then
            _Grupir = "3"
        ElseIf Podred = PodreduvanjeKomerc.PoKolic Then
            _Grupir = "2"
        End If


        ' Pod6, Pod7, Drugo6 and Drugo7 are added to the first header text only as descriptions. A
        ' code whose lookup through Podigni fails is silently omitted from the header. ImaGreska
        ' is shared by all lookups and never inspected.
        If Pod6 <> "" Then
            Dim B6 As New BazaKDrugo6
            If B6.Podigni(Pod6, PodigniOpcii.Postoecki, ImaGreska) Then
                If KontraPod6 = DaNe.Da Then
                    ' An excluded code is prefixed with the "p-bez" resource text. Example: Pod6 =
                    ' "12" with name X and KontraPod6 = Da yields a CrLf, then that text, then "12
                    ' X".
                    PomStr = PomStr & vbCrLf & resOpisi.GetStrRob("p-bez") & Pod6 & "  " & B6.Ime
                Else
                    PomStr = PomStr & vbCrLf & Pod6 & "  " & B6.Ime
                End If
            End If
        End If

        If Pod7 <> "" Then
            Dim B7 As New BazaKDrugo7
            If B7.Podigni(Pod7, PodigniOpcii.Postoecki, ImaGreska) Then
                If KontraPod7 = DaNe.Da Then
                    PomStr = PomStr & vbCrLf & resOpisi.GetStrRob("p-bez") & Pod7 & "  " & B7.Ime
                Else
                    PomStr = PomStr & vbCrLf & Pod7 & "  " & B7.Ime
                End If
            End If
        End If

        ' BazaDrugoX serves several Drugo lists, and KoeDrugo must be set before Podigni so that
        ' the lookup searches list 6 or list 7.
        If Drugo6 <> "" Then
            Dim BD6 As New BazaDrugoX
            BD6.KoeDrugo = "6"
            If BD6.Podigni(Drugo6, PodigniOpcii.Postoecki, ImaGreska) Then

                PomStr = PomStr & vbCrLf & Drugo6 & " " & BD6.Ime
            End If
        End If

        If Drugo7 <> "" Then
            Dim BD7 As New BazaDrugoX
            BD7.KoeDrugo = "7"
            If BD7.Podigni(Drugo7, PodigniOpcii.Postoecki, ImaGreska) Then
                PomStr = PomStr & vbCrLf & Drugo7 & " " & BD7.Ime
            End If
        End If

        ' The second header text collects the document, order and supplier filters. Each entry
        ' starts with a CrLf and a resource label. The first assignment does not concatenate, but
        ' PomStrKF is empty at this point, so the result is the same.
        If Not OrgEdDok = "" Then
            PomStrKF = vbCrLf & resOpisi.GetStrRob("p-orged") & OrgEdDok
        End If

        If Not SifraDok = "" Then
            PomStrKF = PomStrKF & vbCrLf & resOpisi.GetStrRob("p-tipdok") & SifraDok
        End If

        If Not BrDok = "" Then
            PomStrKF = PomStrKF & vbCrLf & resOpisi.GetStrRob("rt-brdok") & BrDok
        End If

        If Not OrgEdNar = "" Then
            PomStrKF = PomStrKF & vbCrLf & resOpisi.GetStrRob("p-orged_nar") & OrgEdNar
        End If

        If Not SifraNar = "" Then
            PomStrKF = PomStrKF & vbCrLf & resOpisi.GetStrRob("p-nar") & SifraNar
        End If

        If Not BrNar = "" Then
            PomStrKF = PomStrKF & vbCrLf & resOpisi.GetStrRob("fa-brnar") & BrNar
        End If

        ' The supplier appears in the header only if BazaKomint finds it. It is still sent as @Kto
        ' below whenever Dobav is non-empty.
        If Dobav <> "" Then
            Dim BK As New BazaKomint
            If BK.Podigni(Dobav, PodigniOpcii.Postoecki, ImaGreska) Then
                PomStrKF = PomStrKF & vbCrLf & resOpisi.GetStrRob("fa-dob") & Dobav & " " & BK.ImeKup
            End If
        End If

        ' Runs on the connection cn with the long timeout from TekOpc. Because the command is a
        ' stored procedure, SqlClient binds parameters by name, so the order of the Add calls
        ' below does not matter, but each name must match the procedure's signature.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            ' Clear is called on a freshly created command, so the parameter list starts empty
            ' either way.
            .Parameters.Clear()
            .CommandText = StorProcedura
            ' IIf is an ordinary function, so both branches are evaluated: ObjVoInt, and ObjVoDate
            ' further down, are called even when the argument is empty, and the result is simply
            ' discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@ImeArtDel", IIf(ImeArtDel = "", DBNull.Value, ImeArtDel)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(Dobav = "", DBNull.Value, Dobav)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, ObjVoInt(Brand))))
            .Parameters.Add(New SqlParameter("@Sifra_ZBrand", IIf(ZBrand = "", DBNull.Value, ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlParameter("@Pod1", IIf(Pod1 = "", DBNull.Value, ObjVoInt(Pod1))))
            .Parameters.Add(New SqlParameter("@Pod2", IIf(Pod2 = "", DBNull.Value, ObjVoInt(Pod2))))
            .Parameters.Add(New SqlParameter("@Pod3", IIf(Pod3 = "", DBNull.Value, ObjVoInt(Pod3))))
            .Parameters.Add(New SqlParameter("@Pod4", IIf(Pod4 = "", DBNull.Value, ObjVoInt(Pod4))))
            .Parameters.Add(New SqlParameter("@Pod5", IIf(Pod5 = "", DBNull.Value, ObjVoInt(Pod5))))
            ' The KF flags use explicit If blocks rather than IIf, but the effect is the same as
            ' in the surrounding lines: empty becomes DBNull, otherwise "D" is sent.
            If KF1 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", KF1))
            End If
            If KF2 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", KF2))
            End If
            If KF3 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod3", KF3))
            End If
            If KF4 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod4", KF4))
            End If
            If KF5 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod5", KF5))
            End If
            If KF6 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod6", KF6))
            End If
            If KF7 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod7", KF7))
            End If
            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Pat)))
            ' KomercKako is the only filter sent as-is, with no empty-to-NULL mapping, so an empty
            ' value reaches the procedure as an empty string.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(Objekti = "", DBNull.Value, ObjVoInt(Objekti))))
            .Parameters.Add(New SqlParameter("@Drugo1", IIf(Drugo1 = "", DBNull.Value, ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlParameter("@Drugo3", IIf(Drugo3 = "", DBNull.Value, ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlParameter("@Drugo4", IIf(Drugo4 = "", DBNull.Value, ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlParameter("@Drugo5", IIf(Drugo5 = "", DBNull.Value, ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlParameter("@Drugo6", IIf(Drugo6 = "", DBNull.Value, ObjVoInt(Drugo6))))
            .Parameters.Add(New SqlParameter("@Drugo7", IIf(Drugo7 = "", DBNull.Value, ObjVoInt(Drugo7))))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@ZalihaOdOE", IIf(OrgEdZaliha = "", DBNull.Value, OrgEdZaliha)))

            ' The document and order identifiers are sent as integers through ObjVoInt, while the
            ' same values appear in the header text in their original string form.
            .Parameters.Add(New SqlParameter("@Sifra_OeDok", IIf(OrgEdDok = "", DBNull.Value, ObjVoInt(OrgEdDok))))
            .Parameters.Add(New SqlParameter("@Sifra_DokDok", IIf(SifraDok = "", DBNull.Value, ObjVoInt(SifraDok))))
            .Parameters.Add(New SqlParameter("@Broj_DokDok", IIf(BrDok = "", DBNull.Value, ObjVoInt(BrDok))))
            ' Despite the variable's name, this is the "D"/"N" flag derived from PoOrgEd.
            .Parameters.Add(New SqlParameter("@PoOrgEd", _PoMesec))

            .Parameters.Add(New SqlParameter("@Sifra_OeNar", IIf(OrgEdNar = "", DBNull.Value, ObjVoInt(OrgEdNar))))
            .Parameters.Add(New SqlParameter("@Sifra_NarNar", IIf(SifraNar = "", DBNull.Value, ObjVoInt(SifraNar))))
            .Parameters.Add(New SqlParameter("@Broj_NarNar", IIf(BrNar = "", DBNull.Value, ObjVoInt(BrNar))))

        End With

        ' Trim removes the leading CrLf that every header entry starts with. A string built from a
        ' single entry therefore begins directly with its text.
        Rep = New IzvPreglKomerc(NazivRep, StorProcedura, S, PomStr.Trim, PomStrKF.Trim)
        Rep.ImaFlaOpisi = True
        FrmOpisi = New IzvPreglOpisi
        ' The argument list is positional and long. Most slots are filled with "" or DaNe.Ne, and
        ' only the filters this report supports are passed. Shifting one argument would mislabel
        ' every later description. FlaOpisi is declared without a value, handed to this call, and
        ' stored on the report afterwards.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", _
                                   DatOd, DatDo, "", "", "", "", "", "", _
                                   ArtOd, ArtDo, "", _
                                   DaNe.Ne, KupOd, DaNe.Ne, KupDo, _
                                   DaNe.Ne, "", DaNe.Ne, "", "", _
                                   DaNe.Ne, Grupa, "", _
                                   DaNe.Ne, Podgr, "", _
                                   DaNe.Ne, TipKup, "", "", _
                                   TipDokProd, "", "", "", _
                                   Brand, _
                                   DaNe.Ne, "", Pod1, KontraPod1, _
                                   "", Pod2, KontraPod2, _
                                   "", Pod3, KontraPod3, _
                                   "", Pod4, KontraPod4, _
                                   "", Pod5, KontraPod5, _
                                   "", ZBrand, DaNe.Ne, "", _
                                   "", DaNe.Ne, Pat, Lokac, _
                                   DaNe.Ne, Nivo, _
                                   DaNe.Ne, "", DaNe.Ne, Gradovi, _
                                   "", DaNe.Ne, Regioni, _
                                   Drugo1, DaNe.Ne, "", _
                                   Drugo2, DaNe.Ne, "", _
                                   Drugo3, DaNe.Ne, "", _
                                   Drugo4, DaNe.Ne, "", _
                                   Drugo5, DaNe.Ne, "", _
                                   "", DaNe.Ne, "", "", DaNe.Ne, "", _
                                   "", "", "", "", "", _
                                   KomercKako, _
                                   "", _
                                   "", _
                                   "", _
                                   Objekti, _
                                   "", _
                                   "", _
                                   DaNe.Ne, "", FlaOpisi, "", "")


        ' The description array is assigned after ImaFlaOpisi was set to True on the report.
        Rep.FlaOpisi = FlaOpisi
        Rep.Text = S
        Rep.OutPutNa = EkranPrinter
        ' The command must be attached, and the grouping and TopKomercPoMes settings applied,
        ' before Startuvaj runs, because Startuvaj is called last.
        Rep.PostTekRep(cmd)
        Rep.GrpBy(_PoMesec)
        Rep.TopKomercPoMes(OrgEdZaliha)
        Rep.Startuvaj()
        ' Or does not short-circuit in VB, but both sides are plain comparisons. For output modes
        ' other than "E" and "G" the report is started without showing the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub
End Class
