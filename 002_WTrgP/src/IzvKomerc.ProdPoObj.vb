' Two shared report launchers turn string filter arguments into a stored-procedure command and
' hand it to an IzvPreglKomerc viewer. Each one maps its option enums to one-letter codes and
' fills the command's parameters, sending DBNull for every empty optional filter. It then creates
' the viewer and passes the same filters positionally to IzvPreglOpisi.PopolniOpisi together with
' the FlaOpisi array. After setting the output and layout properties, it passes the finished
' command through PostTekRep, calls Startuvaj, and shows the form only for outputs "E" or "G".
' Both use the shared connection cn and the timeout TekOpc.TimeOutGolem.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports WTrgP.OpFunk
Partial Public Class IzvKomerc

#Region "Izvestai prodazba"
    Public Shared Sub ProdPoObj(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KojaGOrgEd As String, _
         ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
        ByVal ArtOd As String, ByVal Artdo As String, ByVal Brand As String, ByVal Kup As String, _
         ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal Razbij As DaNe, _
         ByVal KoiGradovi As String, ByVal PoKojDatum As String, _
         ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal PrikTezina As DaNe, _
         ByVal KojaCena As KojaCena)

        Dim cm As New Data.SqlClient.SqlCommand
        Dim IzvPreglKo As IzvPreglKomerc
        Dim IzvPreglOpi As IzvPreglOpisi
        Dim NazRep As String
        Dim TblFrm As String
        Dim Grid As String
        Dim FlaOpisi() As String
        Dim StrArt As String
        Dim RepName As String
        ' RepName picks the report layout, StrArt is the stored procedure the command runs, and
        ' NazRep is used both as the report title and as the form caption.
        RepName = "crProdPoObjekti"
        StrArt = "sp_ProdPoObjekti"
        NazRep = "PRODA@BA PO OBJEKTI"
        ' The orientation stays landscape ("L") for every call of this method.
        Dim Orient As String = "L"
        Dim DatumPo As String
        ' Despite its name, DatumPo holds the breakdown flag: "D" by default, and "N" when Razbij
        ' is Ne. It is sent as @RazbijSostav and passed to PopolniOpisi.
        DatumPo = "D"
        ' TblFrm and Grid go to the viewer constructor as empty strings.
        TblFrm = ""
        Grid = ""
        Dim TipCena As String
        Dim PrikKol As String = "D"
        ' "1" is kept when KojaCena is none of the three values tested below.
        TipCena = "1"
        If Razbij = DaNe.Ne Then
            DatumPo = "N"
        End If
        If PrikTezina = DaNe.Ne Then
            PrikKol = "N"
        End If
        ' Example: Osnovna gives "3", SoRabat gives "2", DeviznaNPS gives "4", and any other value
        ' leaves "1".
        If KojaCena = WTrgP.KojaCena.Osnovna Then
            TipCena = "3"
        ElseIf KojaCena = WTrgP.KojaCena.SoRabat Then
            TipCena = "2"
        ElseIf KojaCena = WTrgP.KojaCena.DeviznaNPS Then
            TipCena = "4"
        End If

        With cm
            ' The command only borrows the shared connection cn; it is neither opened nor closed
            ' here.
            .Connection = cn
            ' This uses the larger configured timeout, since the query covers a whole date range.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrArt
            ' The organisational-unit code is converted to a 16-bit integer. An empty string is
            ' sent as DBNull rather than as a zero or an empty value.
            If SifOrgEd = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If

            ' Convert.ToDateTime parses with the current culture and throws a FormatException on
            ' text that is not a date, so bad input stops the method before the viewer is created.
            If DatOd = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' PoKojDatum is sent exactly as given, with no DBNull substitution, so an empty string
            ' reaches the procedure as an empty string.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
            If Brand = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            ' Customer, article, group, subgroup, location and city filters are sent as text
            ' without conversion. Only an empty string switches them to DBNull.
            If (Kup = "") Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Kup", Kup))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If Artdo = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Art_Do", Artdo))
            End If
            If Grupa = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Lokac = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Lokacija", Lokac))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If
            ' This carries the "D"/"N" breakdown code worked out from Razbij.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@RazbijSostav", DatumPo))

            ' The five Drugo codes go through Konv.ObjVoInt. An empty string becomes DBNull
            ' instead.
            If Drugo1 = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

        End With

        ' The viewer gets the layout name and procedure name here, but it receives the command
        ' itself only later, through PostTekRep.
        IzvPreglKo = New IzvPreglKomerc(RepName, StrArt, NazRep, TblFrm, Grid)
        ' This marks the report as carrying the filter description lines set through FlaOpisi
        ' below.
        IzvPreglKo.ImaFlaOpisi = True
        IzvPreglOpi = New IzvPreglOpisi
        ' PopolniOpisi is called through the type and takes a long positional list. Each filter
        ' must stay in its slot (for example, Brand follows seven empty strings), because a
        ' shifted argument would describe the wrong filter. FlaOpisi is passed in and is then
        ' handed to the viewer.
        IzvPreglOpisi.PopolniOpisi(SifOrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, Artdo, Kup, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", DatumPo, PoKojDatum, "", "", "", TipCena, "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        IzvPreglKo.FlaOpisi = FlaOpisi
        IzvPreglKo.Text = NazRep
        IzvPreglKo.OutPutNa = EkranPrinter
        IzvPreglKo.Orientacija = Orient
        ' The command is handed over only after all its parameters have been added, so any
        ' parameter added after this line would come after the handover.
        IzvPreglKo.PostTekRep(cm)
        ' Excel export uses fixed column widths of 1500.
        IzvPreglKo.FixniColVoExcel = True
        IzvPreglKo.FixSirKolExcel = 1500
        ' This passes the quantity/weight flag and the price-type code that set how the viewer
        ' presents the object columns.
        IzvPreglKo.PrPoObjekti(PrikKol, TipCena)
        ' Startuvaj is called last, after every viewer property and the command have been set.
        IzvPreglKo.Startuvaj()
        ' The form is shown only for the "E" and "G" output codes. For any other code, Startuvaj
        ' is the last step.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPreglKo.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs sp_ProdPoKomObj. It adds the report kind KojIzv, the customer type TipKup and the
    ''' KDrugo1–KDrugo5 codes, and has no weight option. The price code goes to KojaCenaIzv instead
    ''' of PrPoObjekti.
    ''' </summary>
    Public Shared Sub ProdPoObjBrojn(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, _
         ByVal DatOd As String, ByVal DatDo As String, _
         ByVal ArtOd As String, ByVal Artdo As String, ByVal Brand As String, ByVal Kup As String, _
         ByVal Grupa As String, ByVal Podgr As String, ByVal Lok As String, ByVal Razbij As DaNe, _
         ByVal KoiGradovi As String, ByVal PoKojDatum As String, _
         ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
         ByVal TipKup As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, _
         ByVal KojaCena As KojaCena, ByVal KojIzv As String)

        Dim cm As New Data.SqlClient.SqlCommand
        Dim IzvPreglKo As IzvPreglKomerc
        Dim IzvPreglOpi As IzvPreglOpisi
        Dim NazRep As String
        Dim TblFrm As String
        Dim Grid As String
        Dim FlaOpisi() As String
        Dim StrArt As String
        Dim RepName As String
        ' RepName and the orientation are defaults that KojIzv can replace below.
        RepName = "crProdPoObjBrojn"
        StrArt = "sp_ProdPoKomObj"
        NazRep = "PRODA@BA PO OBJEKTI"
        Dim Orient As String = "L"
        Dim DatumPo As String
        DatumPo = "D"
        TblFrm = ""
        Grid = ""
        Dim TipCena As String
        TipCena = "1"
        '        @KojIzv
        '@Sifra_OE int
        '@KoiOE NVarchar,
        '@Datum_Od datetime, 
        ' @Datum_Do datetime,
        ' @Sifra_Art_Od NVarchar=null,
        ' @Sifra_Art_Do NVarchar=null,
        ' @Sifra_Kup Char(4)=null,
        ' @Sifra_Gr Char(5)=null,
        '@Sifra_Podg Char(5)=null,
        ''Sifra_Brand Int= Null
        '@Lokacija NVarchar=null,
        '@KDrugo1 int=null,
        '@KDrugo2 int=null,
        '@KDrugo3 int=null,
        '@KDrugo4 int=null,
        '@KDrugo5 int=null,
        '@Drugo1 int=null,
        '@Drugo2 int=null,
        '@Drugo3 int=null,
        '@Drugo4 int=null,
        '@Drugo5 int=null,
        '@Koi_Gradovi nvarchar(200)=null,  @RazbijSostav char(1),@PoKojDatum char(1),
        '@TipKup Char(10)=Null

        If KojIzv = "V" Then
            ' For KojIzv "V", the variant layout is printed in portrait. Every other value keeps
            ' the landscape "crProdPoObjBrojn" layout.
            RepName = "crProdPoObjBrojnV"
            Orient = "P"
        End If


        If Razbij = DaNe.Ne Then
            DatumPo = "N"
        End If

        ' This uses the same price mapping as ProdPoObj: Osnovna gives "3", SoRabat "2",
        ' DeviznaNPS "4", and anything else gives "1".
        If KojaCena = WTrgP.KojaCena.Osnovna Then
            TipCena = "3"
        ElseIf KojaCena = WTrgP.KojaCena.SoRabat Then
            TipCena = "2"
        ElseIf KojaCena = WTrgP.KojaCena.DeviznaNPS Then
            TipCena = "4"
        End If

        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrArt
            ' @KojIzv is always sent, even when empty. The same code also chose the layout above.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@KojIzv", KojIzv))
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even when OrgEd is empty, and its
            ' result is then replaced by DBNull. IIf returns Object, so each parameter's type is
            ' taken from the chosen value.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            ' Dates here go through Konv.ObjVoDate, not Convert.ToDateTime as in ProdPoObj.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Art_Do", IIf(Artdo = "", DBNull.Value, Artdo)))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
            ' The KDrugo codes are integer filters alongside the Drugo codes. Each one becomes
            ' DBNull when empty.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@KDrugo1", IIf(KDrugo1 = "", DBNull.Value, Konv.ObjVoInt(KDrugo1))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@KDrugo2", IIf(KDrugo2 = "", DBNull.Value, Konv.ObjVoInt(KDrugo2))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@KDrugo3", IIf(KDrugo3 = "", DBNull.Value, Konv.ObjVoInt(KDrugo3))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@KDrugo4", IIf(KDrugo4 = "", DBNull.Value, Konv.ObjVoInt(KDrugo4))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@KDrugo5", IIf(KDrugo5 = "", DBNull.Value, Konv.ObjVoInt(KDrugo5))))

            .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Drugo5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@Koi_Gradovi", IIf(KoiGradovi = "", DBNull.Value, KoiGradovi)))
            ' The breakdown code and the date-choice code are always sent, without a null
            ' substitution.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@RazbijSostav", DatumPo))
            .Parameters.Add(New Data.SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))
            ' TipKup is the only filter added after the date codes, and it is sent as DBNull when
            ' empty.
            .Parameters.Add(New Data.SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
        End With

        IzvPreglKo = New IzvPreglKomerc(RepName, StrArt, NazRep, TblFrm, Grid)
        IzvPreglKo.ImaFlaOpisi = True
        IzvPreglOpi = New IzvPreglOpisi
        ' This uses the same positional layout as in ProdPoObj, but TipKup and KDrugo1–KDrugo5 now
        ' fill slots that ProdPoObj leaves empty, and Lok takes the location slot.
        IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, Artdo, Kup, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", TipKup, DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3, DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", Lok, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", DatumPo, PoKojDatum, "", "", "", TipCena, "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        IzvPreglKo.FlaOpisi = FlaOpisi
        IzvPreglKo.Text = NazRep
        IzvPreglKo.OutPutNa = EkranPrinter
        IzvPreglKo.Orientacija = Orient
        IzvPreglKo.PostTekRep(cm)
        IzvPreglKo.FixniColVoExcel = True
        IzvPreglKo.FixSirKolExcel = 1500
        ' The price code reaches the viewer here, since it is not part of the procedure's
        ' parameters.
        IzvPreglKo.KojaCenaIzv(TipCena)
        IzvPreglKo.Startuvaj()
        ' As in ProdPoObj, the form is shown only for outputs "E" and "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPreglKo.Show()
        End If

    End Sub

#End Region 'Izvestai prodazba

End Class
