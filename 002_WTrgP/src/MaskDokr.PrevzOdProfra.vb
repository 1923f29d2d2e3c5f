' Validates the open document, collects the source of a copy and passes it to CistoPrevOdProfra.
' The source is an org unit, an order type and a document number, plus a location on one path. On
' the location path it comes from the NorrelorNarLok dialog. On the other path it comes from the
' Izbor.Opcii prompt. Every refusal shows a message and exits before CistoPrevOdProfra is reached.
Partial Public Class MaskDokr
    Inherits MaskOpst

    Private Sub PrevzOdProfra()
        Dim SifOrgEd, SifNar, prevz_dok_broj, lokac As String
        ' Copying is refused for a document loaded from the database or still undefined, each with
        ' its own message.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        End If
        If MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If

        ' Parameter defaults for the source org unit and order type, which the branches below may
        ' replace.
        SifOrgEd = TekParam.ZemiStr("prof_prevz_oe")
        SifNar = TekParam.ZemiStr("prof_prevz_dok")
        If TekParam.KojaFirma.Trim = "CALNOREL" Then
            ' For CALNOREL, a type 71 document defaults to copying from order type 11.
            If txtSifra_dok.Text.Trim = "71" Then SifNar = "11"
        End If

        Dim Znaci() As Stavr
        Dim NemaZnaci() As BazaDokr.NemaStavr
        Dim DaBarakZN As Boolean = False

        ' This path applies only when NarPoLokac is "D" and the document's Sifra_Za is "3"; the
        ' source org unit is then the document's Sifra_prim, which must be filled first.
        If NarPoLokac = "D" AndAlso MojDokr.Sifra_Za = "3" Then

            If MojDokr.Sifra_Za = "3" Then ' Ako se dokum za naplata od prodažba
                If MojDokr.Sifra_prim = "" Then
                    Msg.Por("prvovnprorged")
                    txtSifra_prim.Focus()
                    Exit Sub
                End If
                SifOrgEd = MojDokr.Sifra_prim
            Else ' na sigurno da bide stavki na maloprodažba, postavi se fiksno
                SifNar = "96"
                SifOrgEd = txtSifra_oe.Text
            End If

            Using P As New NorrelorNarLok("qwe", SifNar, SifOrgEd)
            Dim BrojPoslDok As Integer
            With P
                ' The dialog opens with the last order number found for this org unit and type; a
                ' result of 0 leaves the number box empty.
                BrojPoslDok = UnvMater.NajdiPoslNar(SifOrgEd, SifNar)
                If BrojPoslDok > 0 Then
                    .txtBrDok.Text = BrojPoslDok.ToString
                Else
                    .txtBrDok.Text = ""
                End If
                .txtLokac.Text = "S"

                P.ShowDialog()

                ' Cancelling the dialog exits without copying.
                If P.Izbra = False Then Exit Sub
                SifNar = .txtSifNar.Text.Trim : prevz_dok_broj = .txtBrDok.Text
                lokac = .txtLokac.Text.ToString.Trim
                ' Only this path sets DaBarakZN and passes the location and current item arrays;
                ' the other path leaves them False or Nothing.
                DaBarakZN = True
                Znaci = MojDokr.Stavki : NemaZnaci = MojDokr.NemaStavki
            End With
            End Using
        Else

            If Not Izbor.Opcii("prevz-dok", "OrgEd", SifOrgEd, "OrgEd", 3, "tipdok", _
                SifNar, "TipNarac", 3, "prevz-dok-broj", prevz_dok_broj, 8) Then
                Msg.Por("neizbra")
                Exit Sub
            End If

            ' All three codes must convert to values above zero; for example a number converting
            ' to 0 stops the copy.
            If Konv.TxtVoInt(prevz_dok_broj) <= 0 OrElse Konv.TxtVoInt(SifOrgEd) <= 0 OrElse Konv.TxtVoInt(SifNar) <= 0 Then
                Msg.Por("neispbrdok")
                Exit Sub
            End If

            If TekParam.KojaFirma.Trim = "CALNOREL" Then
                If TekParam.CigFirma <> "D" Then
                    ' For CALNOREL, unless CigFirma is "D", type 1 copies only from order types 10, 86
                    ' and 13, and type 71 only from 10, 11 and 88.
                    If txtSifra_dok.Text.Trim = "1" AndAlso SifNar <> "10" AndAlso SifNar <> "86" AndAlso SifNar <> "13" Then
                        Msg.Por("tipdokodgnar")
                        Exit Sub
                    End If

                    If txtSifra_dok.Text.Trim = "71" AndAlso SifNar <> "10" AndAlso SifNar <> "11" AndAlso SifNar <> "88" Then
                        Msg.Por("tipdokodgnar")
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Namesti ja maskata so podatoci
        CistoPrevOdProfra(SifOrgEd, SifNar, prevz_dok_broj, DaBarakZN, lokac, Znaci, NemaZnaci)
    End Sub

End Class
