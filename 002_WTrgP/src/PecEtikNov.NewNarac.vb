' Builds the label list for one order document and then prints it. The constructor checks the
' unit, order type and order number, then calls the stored procedure sp_Pregled_Narac_Art for that
' single order number. Each returned article row is expanded into as many KojTekstEtiketa entries
' as labels are needed, each holding codes, names and prices computed from a percentage.
' PecatiOpst(1) runs only when at least one entry was filled, and an interrupt flag on bVoForm can
' stop the expansion early.
Imports System.Math
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.GC

Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form


    Public Sub New(ByVal VoForma As WTrgP.EkranOpst, ByVal OrgEd As String, ByVal SifraNar As String, _
    ByVal BrojNar As String, ByVal brEtik As Integer, ByVal KolicPoDok As WTrgP.DaNe, _
    ByVal KojaCena As WTrgP.KojaCena, ByVal ImeFajl As String, ByVal ImePrinter As String, _
    ByVal AltIme2 As String, ByVal wKurs As Decimal)
        MyBase.New()

        Dim wCommand As SqlClient.SqlCommand
        Dim Sql As String
        Dim citac As SqlClient.SqlDataReader
        Dim i As Integer
        Dim tr, KolUStek As Decimal
        Dim ZemiStr As String

        bImePret = TekParam.ImePret.Trim
        Sql = "sp_Pregled_Narac_Art"
        ZemiStr = TekParam.ZemiStr("PecAltIme")

        ' Built before validation, so it is set even when the constructor exits early; "5", "12",
        ' "300" gives "5-12/300".
        BrDokPecVrednost = ObjVoStr(OrgEd) + "-" + ObjVoStr(SifraNar) + "/" + ObjVoStr(BrojNar)

        bVoForm = VoForma
        Kurs = wKurs


        ' Any empty key shows a message and returns, leaving the form with no labels and no print.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If SifraNar = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojNar = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        bImeFajl = ImeFajl
        bImePrinter = ImePrinter
        bVoForm = VoForma

        wCommand = New SqlClient.SqlCommand

        With wCommand
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = Sql
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", ObjVoInt(SifraNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            ' The same number is passed as both range ends, so only one order is read.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", ObjVoInt(BrojNar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", "R"))
            ' Only the Krajna price choice sends @DajTekCena; other choices omit the parameter.
            If KojaCena = WTrgP.KojaCena.Krajna Then
                .Parameters.Add(New SqlClient.SqlParameter("@DajTekCena", "D"))
            End If
            ' An empty AltIme2 is sent as DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Alt_Ime2", IIf(AltIme2 = "", DBNull.Value, AltIme2)))
        End With

        citac = wCommand.ExecuteReader
        ' Starting at -1 puts the first label at index 0, and makes i >= 0 later mean at least one
        ' label exists.
        i = -1
        While citac.Read
            KolUStek = Abs(ObjVoDec(citac("Kolic")))
            ' Kolic -2.5 with KolicPoDok Da and brEtik 3 gives 7.5, and the loop runs for tr 1 to
            ' 7, so 7 labels. A quantity below 1, or KolicPoDok Ne, counts as 1. A brEtik of 0
            ' makes no labels.
            If KolUStek < 1 OrElse KolicPoDok = WTrgP.DaNe.Ne Then
                KolUStek = 1
            End If
            KolUStek = KolUStek * brEtik
            For tr = 1 To KolUStek
                i = i + 1
                ' The array grows by one element per label, and Preserve keeps the earlier
                ' entries.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(i)
                Else
                    ReDim Preserve KojTekstEtiketa(i)
                End If
                With KojTekstEtiketa(i)
                    .bSif_art = ObjVoStr(citac("Sifra_Art")).Trim
                    ' "TAC" uses the article code, "BIL" uses Nomen with a fallback to the article
                    ' code, and any other value uses Nomen even when it is empty.
                    If TekParam.KojaFirma = "TAC" Then
                        .bSif_bar = .bSif_art
                    ElseIf TekParam.KojaFirma = "BIL" Then
                        .bSif_bar = ObjVoStr(citac("Nomen")).Trim
                        If .bSif_bar = "" Then
                            .bSif_bar = .bSif_art
                        End If
                    Else
                        .bSif_bar = ObjVoStr(citac("Nomen")).Trim
                    End If

                    .bImeart = UCase(ObjVoStr(citac("ImeArt"))).Trim
                    .bImeArt2 = UCase(ObjVoStr(citac("ImeArt2"))).Trim
                    .bDDVProc = ObjVoDouble(citac("POsn"))
                    .bDeklArt = ObjVoStr(citac("DeklArt")).Trim
                    .bImePodg = ObjVoStr(citac("Ime_Podg")).Trim
                    .bAltIme2 = ObjVoStr(citac("Alt_ime2")).Trim
                    .bIme_3 = ObjVoStr(citac("Ime_3")).Trim
                    .bIme_4 = ObjVoStr(citac("Ime_4")).Trim

                    ' "3" or "4" take one name, "34" and "43" join both with two spaces, and "3/4"
                    ' only uppercases both while leaving bTekst empty.
                    .bTekst = ""
                    If ZemiStr = "3" Then
                        .bTekst = UCase(.bIme_3)
                    ElseIf ZemiStr = "4" Then
                        .bTekst = UCase(.bIme_4)
                    ElseIf ZemiStr = "3/4" Then
                        .bIme_3 = UCase(.bIme_3)
                        .bIme_4 = UCase(.bIme_4)
                    ElseIf ZemiStr = "34" Then
                        .bTekst = UCase(.bIme_3 & Chr(32) & Chr(32) & .bIme_4)
                    ElseIf ZemiStr = "43" Then
                        .bTekst = UCase(.bIme_4 & Chr(32) & Chr(32) & .bIme_3)
                    End If

                    If KojaCena = WTrgP.KojaCena.Krajna Then
                        .bCena = ObjVoDouble(citac("CenaTekovna"))
                        ' A "D" flag means the price already includes the percentage. Price 118
                        ' with 18 gives 100.00 and 118.00. Without the flag it gives 118.00 and
                        ' 139.24. bCena keeps the price unrounded.
                        If ObjVoStr(citac("DanCenatek")) = "D" Then
                            .bCenaBezDDV = Round(ObjVoDouble(citac("CenaTekovna")) / (1 + .bDDVProc / 100), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("CenaTekovna")), 2)
                        Else
                            .bCenaBezDDV = Round(ObjVoDouble(citac("CenaTekovna")), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("CenaTekovna")) * (1 + .bDDVProc / 100), 2)
                        End If
                    Else
                        .bCena = ObjVoDouble(citac("DokCena"))
                        If ObjVoStr(citac("DanDokCena")) = "D" Then
                            .bCenaBezDDV = Round(ObjVoDouble(citac("DokCena")) / (1 + .bDDVProc / 100), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("DokCena")), 2)
                        Else
                            .bCenaBezDDV = Round(ObjVoDouble(citac("DokCena")), 2)
                            .bCenaSoDDV = Round(ObjVoDouble(citac("DokCena")) * (1 + .bDDVProc / 100), 2)
                        End If
                    End If

                End With
                ' Checked after every label, the jump leaves both loops, and the labels already
                ' built are still printed.
                If bVoForm.SakaPrekin Then
                    GoTo IzlezOdFunkcija
                End If
            Next
        End While
IzlezOdFunkcija:
        ' Reached both at the end of the rows and after an interrupt.
        citac.Close()
        If i >= 0 Then
            PecatiOpst(1)
        End If
    End Sub

End Class
