' Builds the filter parameters and header text for a packaging report, then hands them to an
' IzvPreglMater form that runs and displays it. AnalGAmb has two modes chosen by Analitika. With
' Da it calls sp_AnalStaAmbal with report crAnalGAmb. With Ne it calls sp_AmbalazaPoKup with
' report crAAmbKartKom, sends three extra parameters, and picks a customer or supplier title.
' Looked-up names for the selected filters become two header strings. The report object then
' receives the command and the flags before Startuvaj runs.
Imports System.Data.SqlClient
Imports WTrgP.Pecatenje

Partial Public Class IzvMater

#Region "Analitika Ambalaza na gamb"
    ''' <summary>
    ''' An empty string in any filter argument means no filter and is sent to the procedure as
    ''' DBNull. Non-empty dates must parse with Convert.ToDateTime, and non-empty numeric codes must
    ''' pass through ObjVoInt.
    ''' </summary>
    Public Shared Sub AnalGAmb(ByVal EkranPrinter As String, ByVal Komint As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal SifAmb As String, ByVal SifGAmb As String, ByVal OrgEd As String, ByVal SifDok As String, ByVal Povratna As String, ByVal Analitika As DaNe, ByVal KojaAmb As String, ByVal KoiOE As String, ByVal Stavki As DaNe, ByVal PoDatum As DaNe, ByVal PoKomint As DaNe, ByVal Objekt As String, ByVal KupDob As KupuvacDobavuvac, ByVal GAmb As DaNe, ByVal Region As String, ByVal Patnik As String, ByVal Sifra_Amb As String, ByVal TipKup As String)
        Dim SqlCommand1 As New SqlCommand, _
        IzvestuvanjeMaterial As IzvPreglMater
        Dim SQLStr As String, StrPod1 As String, StrPod2 As String, Orientacija As String, _
        err As Greski, NazivSP As String, NazivRPT As String, Predmet As String
        ' These defaults serve the Analitika = Da mode; the block at 41 replaces them for Ne.
        NazivSP = "sp_AnalStaAmbal"
        NazivRPT = "crAnalGAmb"
        Predmet = "ANALITIKA NA AMBALA@A"
        Dim Stav As String, StavStavki As String, StavPoDatum As String, StavPoKomint As String, KupDob1 As String


        Orientacija = "P"
        StrPod2 = " "
        StrPod1 = ""
        ' Stav reaches the procedure as @Amb_GAmb, and only in Ne mode. The three D/N flags below
        ' are passed to AmbKartKom, not to SQL.
        Stav = "A"
        StavStavki = "D"
        StavPoDatum = "D"
        StavPoKomint = "D"
        ' "K" is kept unless KupDob is Dobavuvac, which gives "D"; both modes send this as
        ' @KupDob.
        KupDob1 = "K"

        If Stavki = DaNe.Ne Then
            StavStavki = "N"
        End If
        If PoDatum = DaNe.Ne Then
            StavPoDatum = "N"
        End If
        If PoKomint = DaNe.Ne Then
            StavPoKomint = "N"
        End If
        If KupDob = KupuvacDobavuvac.Dobavuvac Then
            KupDob1 = "D"
        End If

        ' Ne mode switches both the procedure and the report, and the title depends on KupDob.
        If Analitika = DaNe.Ne Then
            NazivRPT = "crAAmbKartKom"
            If KupDob = KupuvacDobavuvac.Kupuvac Then
                Predmet = "AMBALA@NA KARTICA NA KUPUVA^I"
            Else
                Predmet = "AMBALA@NA KARTICA NA DOBAVUVA^I"
            End If
            NazivSP = "sp_AmbalazaPoKup"
            Orientacija = "P"
        End If

        'Ispecativ uslovi
        If Komint <> "" Then
            Dim Komint1 As New BazaKomint
            ' Each lookup adds a "code name" line only when Podigni returns True. A code that
            ' fails to load is left out of the header, but it is still sent to the procedure. err
            ' is filled but not examined here.
            If Komint1.Podigni(Komint, PodigniOpcii.Postoecki, err) = True Then
                StrPod2 = StrPod2 & Komint & " " & Komint1.ImeKup.Trim & vbCrLf
            End If
        End If

        If Objekt <> "" Then
            Dim Objekt1 As New BazaKObj
            ' The object lookup is keyed on Komint as well as Objekt, so its name is resolved
            ' under the given partner code.
            If Objekt1.Podigni(Komint, Objekt, PodigniOpcii.Postoecki, err) = True Then
                StrPod2 = StrPod2 & Objekt & " " & Objekt1.ImeObj & vbCrLf
            End If
        End If

        If OrgEd <> "" Then
            Dim OrgEd1 As New BazaOrgEd
            If OrgEd1.Podigni(OrgEd, PodigniOpcii.Postoecki, err) = True Then
                StrPod2 = StrPod2 & OrgEd & " " & OrgEd1.ImeOE.Trim & vbCrLf
            End If
        End If

        If KoiOE <> "" Then
            Dim GrupOrg As New BazaGrOrg
            If GrupOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, err) = True Then
                StrPod2 = StrPod2 & KoiOE & " " & GrupOrg.ImeGrOrg.Trim & vbCrLf
            End If
        End If

        'Dokumenti
        If DatDokOd <> "" Then
            ' This assignment replaces StrPod1 rather than appending to it, so it must stay ahead
            ' of the other StrPod1 appends below.
            StrPod1 = "dok. od " & DateTimeVoDat(DatDokOd) & " do " & DateTimeVoDat(DatDokDo) & vbCrLf
        End If

        If SifDok <> "" Then
            Dim Dokum1 As New BazaTipDok
            If Dokum1.Podigni(SifDok, PodigniOpcii.Postoecki, err) = True Then
                StrPod1 = StrPod1 & SifDok & " " & Dokum1.ImeDok.Trim & vbCrLf
            End If
        End If

        If SifAmb <> "" Then
            Dim TipAmb As New BazaAmbal
            If TipAmb.Podigni(SifAmb, PodigniOpcii.Postoecki, err) = True Then
                StrPod1 = StrPod1 & SifAmb & " " & TipAmb.ImeAmb & vbCrLf
            End If
        End If

        If SifGAmb <> "" Then
            Dim GrAmb As New BazaGAmbal
            If GrAmb.Podigni(SifGAmb, PodigniOpcii.Postoecki, err) = True Then
                StrPod1 = StrPod1 & SifGAmb & " " & GrAmb.ImeGAmb & vbCrLf
            End If
        End If

        ' In Ne mode, "A" appends the quantity label. Any other KojaAmb value sets Stav to "G" and
        ' appends the other label. In Da mode the caller's KojaAmb is discarded and rebuilt from
        ' GAmb.
        If Analitika = DaNe.Ne Then
            If KojaAmb = "A" Then
                StrPod1 = StrPod1 & "KOLI^INA"
            Else
                Stav = "G"
                StrPod1 = StrPod1 & "PAKUVAWA"
            End If
        Else
            If GAmb = DaNe.Da Then
                KojaAmb = "G"
            Else
                KojaAmb = "A"
            End If
        End If
        ' The command is only prepared here on the shared connection cn; the report object
        ' receives it and runs it.
        With SqlCommand1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivSP

            ' The parameter names must match the called procedure. @Amb_GAmb, @Koi_OE and
            ' @Sifra_Obj are added only in Ne mode, so sp_AnalStaAmbal is called without them.
            .Parameters.Add(New SqlParameter("@KupDob", KupDob1))

            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If

            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Numeric codes go through ObjVoInt, while packaging codes, TipKup and Sifra_Amb
                ' are sent as strings.
                .Parameters.Add(New SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            End If

            If Analitika = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@Amb_GAmb", Stav))
                ' IIf returns Object, so the parameter value is either DBNull or the KoiOE string.
                .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
                If Objekt = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", ObjVoInt(Objekt)))
                End If
            End If

            If SifDok = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Dok", ObjVoInt(SifDok)))
            End If

            If SifAmb = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Amb", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Amb", SifAmb))
            End If

            If SifGAmb = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_GAmb", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_GAmb", SifGAmb))
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime uses the current culture and throws if the text does not
                ' parse, so the report is never reached.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))

            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If

            ' Povratna is the only optional value not mapped to DBNull when empty.
            .Parameters.Add(New SqlParameter("@Povratna", Povratna))

            If Region = "" Then
                .Parameters.Add(New SqlParameter("@Region", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Region", ObjVoInt(Region)))
            End If

            If Patnik = "" Then
                .Parameters.Add(New SqlParameter("@Patnik", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Patnik", ObjVoInt(Patnik)))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If

            If Sifra_Amb = "" Then
                .Parameters.Add(New SqlParameter("@Ambalaza", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Ambalaza", Sifra_Amb))
            End If

        End With


        ' The report is built from the chosen report and procedure names, the title, and both
        ' header strings. PostTekRep and AmbKartKom set its inputs before Startuvaj.
        IzvestuvanjeMaterial = New IzvPreglMater(NazivRPT, NazivSP, Predmet, StrPod2, StrPod1)
        IzvestuvanjeMaterial.Text = Predmet
        IzvestuvanjeMaterial.OutPutNa = EkranPrinter
        IzvestuvanjeMaterial.Orientacija = Orientacija
        IzvestuvanjeMaterial.PostTekRep(SqlCommand1)
        IzvestuvanjeMaterial.AmbKartKom(KojaAmb, StavStavki, StavPoDatum, StavPoKomint)
        IzvestuvanjeMaterial.Startuvaj()
        ' The form is shown only for output targets "E" and "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvestuvanjeMaterial.Show()
        End If

    End Sub

#End Region

End Class
