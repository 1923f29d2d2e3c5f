' Copies values chosen by the caller into the parameter fields of the Crystal Reports document
' held in oRpt, with one public method per group of fields. Each method first checks sOutput and
' does nothing unless it is "E", "P" or "XLS". Every method then follows the same steps: empty the
' shared pvCollection, put a value in a ParameterDiscreteValue, add it to pvCollection and pass
' that collection to ApplyCurrentValues on the field looked up by name in
' oRpt.DataDefinition.ParameterFields. oRpt, sOutput and pvCollection are declared elsewhere in
' the class and shared by all these methods, so oRpt must already refer to a report before any of
' them runs. RNLogo also cuts two long texts into halves before sending them on.
Imports WTrgP.Sys
Imports WTrgP.Konv
Imports WTrgP.Db
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
''' <summary>
''' Partial class: Modul za sekoi izvestaj vo slucaj
''' da ima vo posebna klasa zbog podobra organizacija
''' </summary>
''' <remarks></remarks>
Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

#Region "KonsDokKart"
    ''' <summary>
    ''' Sets five report fields named after its arguments: the text PrikCarObvr, the Integer ProcR
    ''' and the three Decimal amounts PrethSost, PrethVlez and PrethIzlez, in that order.
    ''' </summary>
    Public Sub KonsDokKart(ByVal PrikCarObvr As String, ByVal ProcR As Integer, ByVal PrethSost As Decimal, ByVal PrethVlez As Decimal, ByVal PrethIzlez As Decimal)

        ' This output-mode guard is repeated in every method here. For any other value of sOutput,
        ' the report's parameters keep whatever values they already had.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval1 As New ParameterDiscreteValue 'Parametri
            Dim pval0 As New ParameterDiscreteValue
            Dim pValPrethIzlez As New ParameterDiscreteValue
            Dim pValPrethVlez As New ParameterDiscreteValue
            Dim pvalPrethSost As New ParameterDiscreteValue

            ' pvCollection is one collection shared by every method in the class, so it is emptied
            ' first to drop values left over from an earlier call.
            pvCollection.Clear()

            ' A ParameterDiscreteValue holds a single value, and it only reaches the report once
            ' it is in the collection handed to ApplyCurrentValues.
            pval0.Value = PrikCarObvr
            pvCollection.Add(pval0)
            oRpt.DataDefinition.ParameterFields("PrikCarObvr").ApplyCurrentValues(pvCollection)
            ' The collection is emptied again here so that ProcR is applied without the
            ' PrikCarObvr value still sitting in the collection.
            pvCollection.Clear()

            pval1.Value = ProcR
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("ProcR").ApplyCurrentValues(pvCollection)

            pvalPrethSost.Value = PrethSost
            pvCollection.Add(pvalPrethSost)
            oRpt.DataDefinition.ParameterFields("PrethSost").ApplyCurrentValues(pvCollection)

            pValPrethVlez.Value = PrethVlez
            pvCollection.Add(pValPrethVlez)
            oRpt.DataDefinition.ParameterFields("PrethVlez").ApplyCurrentValues(pvCollection)

            pValPrethIzlez.Value = PrethIzlez
            pvCollection.Add(pValPrethIzlez)
            oRpt.DataDefinition.ParameterFields("PrethIzlez").ApplyCurrentValues(pvCollection)
        End If
    End Sub
#End Region

#Region "AmbKartKom"
    ''' <summary>
    ''' Sends four text options to the report fields KojaAmb, Stavki, PoDatum and PoKomint, each
    ''' field having the same name as its argument.
    ''' </summary>
    Public Sub AmbKartKom(ByVal KojaAmb As String, ByVal Stavki As String, ByVal PoDatum As String, ByVal PoKomint As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval0 As New ParameterDiscreteValue 'Parametri
            Dim pval1 As New ParameterDiscreteValue
            Dim pvalPoDatum As New ParameterDiscreteValue
            Dim pValPoKomint As New ParameterDiscreteValue
            pvCollection.Clear()

            pval0.Value = KojaAmb
            pvCollection.Add(pval0)
            oRpt.DataDefinition.ParameterFields("KojaAmb").ApplyCurrentValues(pvCollection)

            pval1.Value = Stavki
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            pvalPoDatum.Value = PoDatum
            pvCollection.Add(pvalPoDatum)
            oRpt.DataDefinition.ParameterFields("PoDatum").ApplyCurrentValues(pvCollection)

            pValPoKomint.Value = PoKomint
            pvCollection.Add(pValPoKomint)
            oRpt.DataDefinition.ParameterFields("PoKomint").ApplyCurrentValues(pvCollection)

    End If
    End Sub
    ''' <summary>
    ''' Turns the DaNe flag into the single letter stored in the report field ZBT. Inside the body,
    ''' ZBT means the argument, not this method.
    ''' </summary>
    Public Sub ZBT(ByVal ZBT As DaNe)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pval1 As New ParameterDiscreteValue 'Parametri

            pvCollection.Clear()

            ' DaNe.Da gives "D". Every other DaNe value, not only DaNe.Ne, falls to the Else
            ' branch and gives "N".
            If ZBT = DaNe.Da Then
                pval1.Value = "D"
            Else
                pval1.Value = "N"
            End If

            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("ZBT").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

#Region "PreglZbDokr"
    ''' <summary>
    ''' Sets the fields BezzbDokr, Stavki and Podr. Unlike ZBT, the flag here has three outcomes and
    ''' is not reduced to yes or no.
    ''' </summary>
    Public Sub PreglZbDokr(ByVal BezZbDokr As DaNe, ByVal Stavki As String, ByVal Podr As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pval0 As New ParameterDiscreteValue 'Parametri
            Dim pval1 As New ParameterDiscreteValue


            pvCollection.Clear()

            ' DaNe.Da maps to "D" and DaNe.Ne maps to "N". Any other value of the enumeration
            ' reaches the final Else and is sent as "T".
            If BezZbDokr = DaNe.Da Then
                pval0.Value = "D"
            ElseIf BezZbDokr = DaNe.Ne Then
                pval0.Value = "N"
            Else : pval0.Value = "T"
            End If
            pvCollection.Add(pval0)
            ' The field name is written BezzbDokr here, with a lower-case z, while the argument is
            ' spelled BezZbDokr.
            oRpt.DataDefinition.ParameterFields("BezzbDokr").ApplyCurrentValues(pvCollection)

            pval1.Value = Stavki
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            Dim pvalPodr As New ParameterDiscreteValue
            ' The field Podr is also filled by ZalihaSoTezina, from its argument sPodr.
            pvalPodr.Value = Podr
            pvCollection.Add(pvalPodr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

#Region "PrikKDrugo1"
    ''' <summary>
    ''' Sets the single text field PrikKDrugo1. Because the argument has the method's name,
    ''' PrikKDrugo1 inside the body refers to the argument.
    ''' </summary>
    Public Sub PrikKDrugo1(ByVal PrikKDrugo1 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval0 As New ParameterDiscreteValue 'Parametri

            pvCollection.Clear()

            pval0.Value = PrikKDrugo1
            pvCollection.Add(pval0)
            oRpt.DataDefinition.ParameterFields("PrikKDrugo1").ApplyCurrentValues(pvCollection)

        End If
    End Sub

#End Region

#Region "KontrZbDokr"
    ''' <summary>
    ''' Sets nine Decimal report fields in one call, each field having the same name as its
    ''' argument. The pval variables are not numbered in field order (pval3 carries the last field,
    ''' Danok_IspZbFakt), so match each value to its field by the name in ParameterFields, not by
    ''' the variable number.
    ''' </summary>
    Public Sub KontrZbDokr(ByVal PoIsprat As Decimal, ByVal Danok_Isprat As Decimal, ByVal Br_Isprat As Decimal, ByVal PoDok As Decimal, ByVal Danok_Dok As Decimal, ByVal Br_Isprat_Dok As Decimal, ByVal Br_Dok As Decimal, ByVal PoIspZbFakt As Decimal, ByVal Danok_IspZbFakt As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval0 As New ParameterDiscreteValue 'Parametri
            Dim pval1 As New ParameterDiscreteValue
            Dim pval2 As New ParameterDiscreteValue
            Dim pval3 As New ParameterDiscreteValue
            Dim pval4 As New ParameterDiscreteValue
            Dim pval5 As New ParameterDiscreteValue
            Dim pval6 As New ParameterDiscreteValue
            Dim pval7 As New ParameterDiscreteValue
            Dim pval8 As New ParameterDiscreteValue
            pvCollection.Clear()

            pval0.Value = PoIsprat
            pvCollection.Add(pval0)
            oRpt.DataDefinition.ParameterFields("PoIsprat").ApplyCurrentValues(pvCollection)

            pval1.Value = Danok_Isprat
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("Danok_Isprat").ApplyCurrentValues(pvCollection)

            pval2.Value = Br_Isprat
            pvCollection.Add(pval2)
            oRpt.DataDefinition.ParameterFields("Br_Isprat").ApplyCurrentValues(pvCollection)

            pval4.Value = PoDok
            pvCollection.Add(pval4)
            oRpt.DataDefinition.ParameterFields("PoDok").ApplyCurrentValues(pvCollection)

            pval5.Value = Danok_Dok
            pvCollection.Add(pval5)
            oRpt.DataDefinition.ParameterFields("Danok_Dok").ApplyCurrentValues(pvCollection)

            pval6.Value = Br_Isprat_Dok
            pvCollection.Add(pval6)
            oRpt.DataDefinition.ParameterFields("Br_Isprat_Dok").ApplyCurrentValues(pvCollection)

            pval7.Value = Br_Dok
            pvCollection.Add(pval7)
            oRpt.DataDefinition.ParameterFields("Br_Dok").ApplyCurrentValues(pvCollection)


            pval8.Value = PoIspZbFakt
            pvCollection.Add(pval8)
            oRpt.DataDefinition.ParameterFields("PoIspZbFakt").ApplyCurrentValues(pvCollection)


            pval3.Value = Danok_IspZbFakt
            pvCollection.Add(pval3)
            oRpt.DataDefinition.ParameterFields("Danok_IspZbFakt").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

#Region "Zaliha so tezina"
    ''' <summary>
    ''' Sends five text options to the report. Four fields have the same name as their argument,
    ''' while sPodr goes to the field named Podr.
    ''' </summary>
    Public Sub ZalihaSoTezina(ByVal KojaTezina As String, ByVal PrikVredn As String, ByVal EdnaOrgEd As String, ByVal Stavki As String, ByVal sPodr As String)
        'Izvestaj za zaliha so tezina
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval0 As New ParameterDiscreteValue 'Parametri
            Dim pval1 As New ParameterDiscreteValue
            Dim pval2 As New ParameterDiscreteValue
            Dim pval3 As New ParameterDiscreteValue
            Dim pval4 As New ParameterDiscreteValue

            pvCollection.Clear()

            ' KojaTezina, PrikVredn, EdnaOrgEd and Stavki are applied in the same order as the
            ' arguments.
            pval0.Value = KojaTezina
            pvCollection.Add(pval0)
            oRpt.DataDefinition.ParameterFields("KojaTezina").ApplyCurrentValues(pvCollection)

            pval1.Value = PrikVredn
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)

            pval2.Value = EdnaOrgEd
            pvCollection.Add(pval2)
            oRpt.DataDefinition.ParameterFields("EdnaOrgEd").ApplyCurrentValues(pvCollection)

            pval3.Value = Stavki
            pvCollection.Add(pval3)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            pval4.Value = sPodr
            pvCollection.Add(pval4)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

#End Region

#Region "RNLogo_dod"
    ''' <summary>
    ''' Fills header and text fields of a report from string arguments. Tekst2 and Tekst3 are each
    ''' spread over two fields, with the second piece going to Tekst2a or Tekst3a. ImePret, Adresa,
    ''' Smetka, Banka, DDVBroj, Telefon, EMail and Tekst4 to Tekst7 go to fields of the same name.
    ''' Mesto goes to SMesto and sIznosSoBukvi goes to IznosSoBukvi.
    ''' </summary>
    Public Sub RNLogo(ByVal BrojDok As String, ByVal Podred As String, ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, ByVal Smetka As String, ByVal Banka As String, ByVal DDVBroj As String, ByVal Telefon As String, ByVal EMail As String, ByVal Tekst2 As String, ByVal Tekst3 As String, ByVal Tekst4 As String, ByVal Tekst5 As String, ByVal Tekst6 As String, ByVal sIznosSoBukvi As String, ByVal Tekst7 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' iLen and iLen2 hold the trimmed lengths of Tekst2 and Tekst3. iPol and iDolz hold
            ' the positions where each text is cut.
            Dim iDolz As Integer, iPol As Integer, iLen As Integer, iLen2 As Integer

            Dim pval As New ParameterDiscreteValue 'Parametri
            Dim pval1 As New ParameterDiscreteValue
            Dim pval3 As New ParameterDiscreteValue
            Dim pval4 As New ParameterDiscreteValue
            Dim pval5 As New ParameterDiscreteValue
            Dim pval6 As New ParameterDiscreteValue
            Dim pval8 As New ParameterDiscreteValue
            Dim pval9 As New ParameterDiscreteValue
            Dim pval90 As New ParameterDiscreteValue
            Dim pval10 As New ParameterDiscreteValue
            Dim pval11 As New ParameterDiscreteValue
            Dim pval12 As New ParameterDiscreteValue
            Dim pval13 As New ParameterDiscreteValue
            Dim pval14 As New ParameterDiscreteValue
            Dim pval15 As New ParameterDiscreteValue
            Dim pval16 As New ParameterDiscreteValue
            Dim pval17 As New ParameterDiscreteValue

            ' Trim is called on Tekst2 and Tekst3 directly, so both must be strings and not
            ' Nothing, or a NullReferenceException is thrown. The lengths are measured after
            ' trimming.
            iLen = Len(Tekst2.Trim())
            iLen2 = Len(Tekst3.Trim())
            Dim Tekst2a As String = ""
            Dim Tekst3a As String = ""
            Dim Tekst2aa As String = ""
            Dim Tekst3aa As String = ""
            ' Only a text whose trimmed length is over 250 is cut. Worked example: a length of 300
            ' gives iPol = 150, so Tekst2aa holds characters 1 to 150 and Tekst2a holds everything
            ' from 151 on.
            If iLen > 250 Then
                ' iLen / 2 is a Double, and Math.Round rounds a half to the even number. So 251
                ' gives 125.5, which becomes 126, and 253 gives 126.5, which also becomes 126.
                iPol = ObjVoInt(Math.Round(iLen / 2))
                Tekst2aa = Mid(Tekst2, 1, iPol)
                ' The second piece starts at the character right after the first, so together the
                ' two pieces cover the whole text.
                Tekst2a = Mid(Tekst2, iPol + 1)
            Else
                ' At 250 characters or fewer the text is passed whole and untrimmed. The second
                ' field still gets an empty string, so Tekst2a is always given a value on each
                ' call.
                Tekst2aa = Tekst2
                Tekst2a = ""
            End If
            ' Tekst3 follows the same rule as Tekst2, with iDolz as its cut position; Mid counts
            ' from 1.
            If iLen2 > 250 Then
                iDolz = ObjVoInt(Math.Round(iLen2 / 2))
                Tekst3aa = Mid(Tekst3, 1, iDolz)
                Tekst3a = Mid(Tekst3, iDolz + 1)
            Else
                ' Tekst3a is set to an empty string so that its field is always applied.
                Tekst3aa = Tekst3
                Tekst3a = ""
            End If

            pvCollection.Clear()

            pval.Value = ImePret
            pvCollection.Add(pval)
            oRpt.DataDefinition.ParameterFields("ImePret").ApplyCurrentValues(pvCollection)

            pval1.Value = Adresa
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("Adresa").ApplyCurrentValues(pvCollection)

            pval5.Value = Mesto
            pvCollection.Add(pval5)
            ' The argument Mesto is written to the report field named SMesto, not to a field
            ' called Mesto.
            oRpt.DataDefinition.ParameterFields("SMesto").ApplyCurrentValues(pvCollection)

            pval6.Value = Smetka
            pvCollection.Add(pval6)
            oRpt.DataDefinition.ParameterFields("Smetka").ApplyCurrentValues(pvCollection)

            pval3.Value = Banka
            pvCollection.Add(pval3)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)

            pval4.Value = DDVBroj
            pvCollection.Add(pval4)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            pval11.Value = Telefon
            pvCollection.Add(pval11)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)

            pval12.Value = EMail
            pvCollection.Add(pval12)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)

            ' The field Tekst2 receives the first piece, or the whole text when no cut was made,
            ' and Tekst2a below receives the remainder. Together the two fields hold the full
            ' text.
            pval9.Value = Tekst2aa
            pvCollection.Add(pval9)
            oRpt.DataDefinition.ParameterFields("Tekst2").ApplyCurrentValues(pvCollection)

            pval90.Value = Tekst2a
            pvCollection.Add(pval90)
            oRpt.DataDefinition.ParameterFields("Tekst2a").ApplyCurrentValues(pvCollection)

            ' Tekst3 and Tekst3a are filled the same way from Tekst3aa and Tekst3a.
            pval10.Value = Tekst3aa
            pvCollection.Add(pval10)
            oRpt.DataDefinition.ParameterFields("Tekst3").ApplyCurrentValues(pvCollection)

            pval13.Value = Tekst3a
            pvCollection.Add(pval13)
            oRpt.DataDefinition.ParameterFields("Tekst3a").ApplyCurrentValues(pvCollection)

            ' Tekst4 to Tekst7 are passed unchanged, with no length check, however long they are.
            pval14.Value = Tekst4
            pvCollection.Add(pval14)
            oRpt.DataDefinition.ParameterFields("Tekst4").ApplyCurrentValues(pvCollection)

            pval15.Value = Tekst5
            pvCollection.Add(pval15)
            oRpt.DataDefinition.ParameterFields("Tekst5").ApplyCurrentValues(pvCollection)

            pval16.Value = Tekst6
            pvCollection.Add(pval16)
            oRpt.DataDefinition.ParameterFields("Tekst6").ApplyCurrentValues(pvCollection)

            pval17.Value = Tekst7
            pvCollection.Add(pval17)
            oRpt.DataDefinition.ParameterFields("Tekst7").ApplyCurrentValues(pvCollection)


            ' The argument sIznosSoBukvi is applied to the field named IznosSoBukvi.
            pval8.Value = sIznosSoBukvi
            pvCollection.Add(pval8)
            oRpt.DataDefinition.ParameterFields("IznosSoBukvi").ApplyCurrentValues(pvCollection)


        End If
    End Sub
#End Region

#Region "Zbirno"
    ''' <summary>
    ''' Sets the single text field Zbirno. The argument shares the method's name, so Zbirno inside
    ''' the body means the argument.
    ''' </summary>
    Public Sub Zbirno(ByVal Zbirno As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval0 As New ParameterDiscreteValue 'Parametri


            pvCollection.Clear()

            pval0.Value = Zbirno
            pvCollection.Add(pval0)
            oRpt.DataDefinition.ParameterFields("Zbirno").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

#Region "PrikTezina"
    ''' <summary>
    ''' The argument PrikTez is applied to the field named PrikaziTezina, a name that differs from
    ''' both the method and the argument.
    ''' </summary>
    Public Sub PrikTezina(ByVal PrikTez As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval0 As New ParameterDiscreteValue 'Parametri


            pvCollection.Clear()

            pval0.Value = PrikTez
            pvCollection.Add(pval0)
            oRpt.DataDefinition.ParameterFields("PrikaziTezina").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

#Region "PRikazi"
    ''' <summary>
    ''' Sets the single text field Prikazi from the argument Prik, using the same clear, add and
    ''' apply steps as the other setters.
    ''' </summary>
    Public Sub Prikazi(ByVal Prik As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval1 As New ParameterDiscreteValue 'Parametri


            pvCollection.Clear()

            pval1.Value = Prik
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("Prikazi").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

#Region "RabTextil"
    ''' <summary>
    ''' Sets the text field RabTextil from its same-named argument. Like every method here, it
    ''' leaves the value in the shared pvCollection when it returns.
    ''' </summary>
    Public Sub RabTextil(ByVal RabTextil As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval1 As New ParameterDiscreteValue 'Parametri


            pvCollection.Clear()

            pval1.Value = RabTextil
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("RabTextil").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region


#Region "PrikGolBoi"
    ''' <summary>
    ''' Sets the text field PrikGolBoi from its same-named argument, and only for the three accepted
    ''' output modes.
    ''' </summary>
    Public Sub PrikGolBoi(ByVal PrikGolBoi As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval1 As New ParameterDiscreteValue 'Parametri


            pvCollection.Clear()

            pval1.Value = PrikGolBoi
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("PrikGolBoi").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sets the text field OznObr from its same-named argument. It follows the same single-field
    ''' pattern as Zbirno, but sits outside any #Region block.
    ''' </summary>
    Public Sub OznObr(ByVal OznObr As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval1 As New ParameterDiscreteValue 'Parametri
            pvCollection.Clear()
            pval1.Value = OznObr
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("OznObr").ApplyCurrentValues(pvCollection)

        End If
    End Sub


#Region "GrArt"
    ''' <summary>
    ''' The only single-field setter here that passes an Integer instead of a String. The field
    ''' GrArt therefore receives a number.
    ''' </summary>
    Public Sub GrArt(ByVal GrArt As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pval1 As New ParameterDiscreteValue 'Parametri


            pvCollection.Clear()

            pval1.Value = GrArt
            pvCollection.Add(pval1)
            oRpt.DataDefinition.ParameterFields("GrArt").ApplyCurrentValues(pvCollection)

        End If
    End Sub
#End Region

End Class
