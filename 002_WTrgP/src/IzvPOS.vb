' Builds stored-procedure commands for two transaction comparison reports and hands each one to an
' IzvPreglPOS form. Both shared methods follow the same order. They choose the procedure name and
' the Komentar and Filter texts from Kod, then fill a SqlCommand on modPrv.cn with the standard
' timeout. Next they pass the command to the form with PostTekRep and call Startuvaj. The form is
' shown only when EkranPrinter is "E" or "G". The command is not executed here; the form receives
' it as built.
Imports System.Data.SqlClient

Public Class IzvPOS

    Public Shared Sub SporedbaTransakcii(ByVal EkranPrinter As String, ByVal datumOd As Date, ByVal Kod As String, ByVal Opis As String)
        Dim ImeIzvestuvac As String = "crNemaTakov"
        Dim ImeProc As String = "sp_SporedbaPOSTrans"
        Dim NaslSobMar As String = "SPOREDBA NA TRANSAKCII"
        Dim Komentar, Filter As String
        Komentar = ""
        Filter = ""
        ' Kod "Z" switches to the summing procedure, which is sent only @Datum_Od; for example,
        ' Kod="Z" with Opis="x" gives sp_SporedbaPOSTransSUM with no @Kod and no @Opis.
        If Kod = "Z" Then
            ImeProc = "sp_SporedbaPOSTransSUM"
        End If
        ' Opis becomes the report comment only for Kod "N". For any other code except "Z", a
        ' non-blank Opis is still sent as @Opis below but is not shown as a comment.
        If Opis.Trim <> "" AndAlso Kod = "N" Then
            Komentar = Opis
        End If
        Filter = "Datum: " & datumOd.ToString("dd.MM.yyyy")

        Dim SporTrans As New SqlCommand
        With SporTrans
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            .Parameters.Add(New SqlParameter("@Datum_Od", datumOd))
            If Kod <> "Z" Then
                .Parameters.Add(New SqlParameter("@Kod", Kod))
            End If
            ' A whitespace-only Opis counts as empty and is not sent.
            If Opis.Trim <> "" AndAlso Kod <> "Z" Then
                .Parameters.Add(New SqlParameter("@Opis", Opis))
            End If

        End With

        Dim Forma As New IzvPreglPOS(ImeIzvestuvac, ImeProc, NaslSobMar, Komentar, Filter)
        Forma.Text = NaslSobMar
        Forma.OutPutNa = EkranPrinter
        Forma.PostTekRep(SporTrans)
        Forma.Startuvaj()
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            Forma.Show()
        End If

    End Sub

    Public Shared Sub SporedbaMargento(ByVal EkranPrinter As String, ByVal datumOd As Date, ByVal datumDo As Date, ByVal Kod As String, ByVal Sifra_OE As String, ByVal PoeniKod As PodgIzvMargentTrans.Poeni)
        Dim ImeIzvestuvac As String = "crNemaTakov"
        Dim ImeProc As String = "sp_SporedbaMargentoTrans"
        Dim NaslSobMar As String = "SPOREDBA NA MARGENTO TRANSAKCII"
        Dim Komentar, Filter As String
        Komentar = ""
        Filter = ""
        ' Each listed Kod sets a comment text, and "P" and "T" also switch to a different
        ' procedure. Any other Kod keeps sp_SporedbaMargentoTrans with an empty comment.
        If Kod = "B" Then
            Komentar = "Razliki vo import"
        ElseIf Kod = "N" Then
            Komentar = "Razliki kaj nas"
        ElseIf Kod = "O" Then
            Komentar = "Slo`eni transakcii"
        ElseIf Kod = "S" Then
            Komentar = "Zbirno"
        ElseIf Kod = "P" Then
            Komentar = "Razliki vo sobrani poeni"
            ImeProc = "sp_MargRazlSobrPoeni"
        ElseIf Kod = "T" Then
            Komentar = "Top lista na korisnici"
            ImeProc = "sp_TopMargentoKorisnici"
        End If
        Filter = "Datum od: " & datumOd.ToString("dd.MM.yyyy") & " do " & datumDo.ToString("dd.MM.yyyy")

        Dim SporTrans As New SqlCommand
        With SporTrans
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProc
            .Parameters.Add(New SqlParameter("@Datum_Od", datumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", datumDo))
            ' A blank Sifra_OE leaves out @Sifra_OE; otherwise the text is converted with
            ' Konv.ObjVoInt before it is sent.
            If Sifra_OE.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(Sifra_OE)))
            End If
            ' For "T", @Kod is a number taken from PoeniKod (Iskoristi 1, Sobiranje 2, Storno 3),
            ' and the matching resource text is appended to the comment on a new line. If PoeniKod
            ' is none of these, no @Kod is added. Every other Kod is sent as its own text.
            If Kod.Trim = "T" Then
                If PoeniKod = PodgIzvMargentTrans.Poeni.Iskoristi Then
                    .Parameters.Add(New SqlParameter("@Kod", 1))
                    Komentar = Komentar + vbCrLf + resTek.GetStrRob("m-isplpoeni")
                ElseIf PoeniKod = PodgIzvMargentTrans.Poeni.Sobiranje Then
                    .Parameters.Add(New SqlParameter("@Kod", 2))
                    Komentar = Komentar + vbCrLf + resTek.GetStrRob("sobiranje-poeni")
                ElseIf PoeniKod = PodgIzvMargentTrans.Poeni.Storno Then
                    .Parameters.Add(New SqlParameter("@Kod", 3))
                    Komentar = Komentar + vbCrLf + resTek.GetStrRob("Storniranje")
                End If
            Else
                .Parameters.Add(New SqlParameter("@Kod", Kod))
            End If

        End With

        ' Komentar is read here, after the With block, so the resource text appended for Kod "T"
        ' reaches the form.
        Dim Forma As New IzvPreglPOS(ImeIzvestuvac, ImeProc, NaslSobMar, Komentar, Filter)
        Forma.Text = NaslSobMar
        Forma.OutPutNa = EkranPrinter
        Forma.PostTekRep(SporTrans)
        Forma.Startuvaj()
        If (EkranPrinter = "E") Or (EkranPrinter = "G") Then
            Forma.Show()
        End If
    End Sub

End Class
