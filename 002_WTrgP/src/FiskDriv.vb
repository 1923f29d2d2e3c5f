''' <summary>
''' Holds the fiscal printer settings as shared fields and forwards each printing operation to
''' FiskDrivFlinkME when TekFiscDriv is Flink_ME. CitajKonf fills the fields from an XML
''' configuration file, so the forwarding methods see configured values only after it has run.
''' Because Flink_ME is the enum's zero value, TekFiscDriv starts as Flink_ME, and forwarding
''' happens even when CitajKonf finds no driver. AktivenDriv is the separate flag recording whether
''' a driver was configured.
''' </summary>
Public Class FiskDriv

    Public Enum FiscDrivTip As Integer
        Flink_ME = 0
    End Enum

    Public Enum FiscPrinteriPoddrzani As Integer
        Generalen = 0
        MEP1000 = 1
    End Enum

    Public Enum TipDiscountShow As Integer
        NoDiscount = 0
        EachLine = 1
        TotalLine = 2
    End Enum

    Private Const MyCrLf As String = vbCrLf


    Public Shared TekFiscDriv As FiscDrivTip 'modelot na fiskalniot driver
    Public Shared TekTipFiscPrinter As FiscPrinteriPoddrzani

    Public Shared DisplayON As Boolean = False 'OFF
    Public Shared AktivenDriv As Boolean = False
    ''' <summary>
    ''' Defaults used when the configuration gives no FiscPath or FiscTemplPath.
    ''' </summary>
    Public Shared PathTempKomandi As String = "c:\temp\"
    Public Shared PathSpremniTemplates As String = "c:\ib\flinkme\"
    Public Shared DiscountShow As TipDiscountShow = TipDiscountShow.NoDiscount
    Public Shared AdjustTotalWithDiscount As Boolean = False
    Public Shared FiscSumOnly As Boolean = True
    Public Shared FiscFooter As String = ""
    Public Shared PaymentMethodSale As String = ""
    Public Shared PaymentMethodReturn As String = ""
    Public Shared UseG As String = ""

    ''' <summary>
    ''' When the driver check fails, this and the next three functions fall through and return
    ''' False, the default Boolean value.
    ''' </summary>
    Public Shared Function XZReport(ByVal wXZ As String) As Boolean
        If TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return FiskDrivFlinkME.XZReport(wXZ)
        End If

    End Function

    ''' <summary>
    ''' wVratiBrojFisc is ByRef, so a value set by FiskDrivFlinkME.PecatiEdenDok reaches the caller.
    ''' </summary>
    Public Shared Function PecatiEdenDok(ByVal StornoPoSmetka As Integer, ByVal OrgEd As Integer, ByVal SifDok As Integer, ByVal BrDok As Integer, ByVal acStavr() As Stavr, ByRef wVratiBrojFisc As Integer) As Boolean
        If TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return FiskDrivFlinkME.PecatiEdenDok(StornoPoSmetka, OrgEd, SifDok, BrDok, acStavr, wVratiBrojFisc)
        End If

    End Function

    Public Shared Function PrepecatiSmetka() As Boolean
        If TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return FiskDrivFlinkME.PrepecatiSmetka()
        End If

    End Function

    Public Shared Function PecCashIn(ByVal CashIn As Boolean, ByVal wSuma As Decimal, ByVal OrgEd As Integer) As Boolean
        If TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return FiskDrivFlinkME.PecCashIn(CashIn, wSuma, OrgEd)
        End If


    End Function

    Public Shared Function DajPorakaOdLogAkoIma() As String
        If TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return FiskDrivFlinkME.DajPorakaOdLogAkoIma
        End If
        Return ""
    End Function

    Public Shared Function DajGreskaAkoJaIma() As String
        If TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return FiskDrivFlinkME.DajGreskaAkoJaIma
        End If
        Return ""
    End Function

    Public Shared Function CitajKonf() As Boolean
        Dim oKonfigManager As New KonfigManager
        ' The function returns True whether or not the file was read. When it cannot be read,
        ' every field keeps its current value.
        If oKonfigManager.CitajXML("C:\ib\ApKonfig\FiscPrnDriv.xml") Then
            'cekor ako ima vrednost za

            Dim KojDriv As String = oKonfigManager.NajdiVrednost("FiscPrn")
            Dim KojPrinter As String = oKonfigManager.NajdiVrednost("FiscHW")
            Dim DisplayTxt As String = oKonfigManager.NajdiVrednost("DisplayON").Trim
            Dim FiscPath As String = oKonfigManager.NajdiVrednost("FiscPath")
            Dim FiscTemplPath As String = oKonfigManager.NajdiVrednost("FiscTemplPath")
            Dim FiscSumOnlyTxt As String = oKonfigManager.NajdiVrednost("FiscSumOnly").Trim
            Dim FiscFooterTxt As String = oKonfigManager.NajdiVrednost("FiscFooter").Trim
            Dim PaymentMethodSaleTxt As String = oKonfigManager.NajdiVrednost("PaymentMethodSale").Trim
            Dim PaymentMethodReturnTxt As String = oKonfigManager.NajdiVrednost("PaymentMethodReturn").Trim
            Dim UseGTxt As String = oKonfigManager.NajdiVrednost("UseG").Trim

            ' An empty FiscPrn clears AktivenDriv and skips every other setting, so earlier values
            ' remain.
            If KojDriv = "" Then
                'ne vrakjaj nisto
                AktivenDriv = False


            Else
                ' The driver name matches in any letter case, but the printer model matches only
                ' as exactly MEP1000. Any other driver name clears AktivenDriv, yet the settings
                ' below are still applied.
                If KojDriv.ToUpper = "FLINKME" Then
                    AktivenDriv = True
                    TekFiscDriv = FiscDrivTip.Flink_ME
                    If KojPrinter = "MEP1000" Then
                        TekTipFiscPrinter = FiscPrinteriPoddrzani.MEP1000
                    Else
                        TekTipFiscPrinter = FiscPrinteriPoddrzani.Generalen
                    End If
                Else
                    AktivenDriv = False

                End If

                ' Only the exact text N turns the display off; an empty or any other value turns
                ' it on.
                If DisplayTxt = "N" Then
                    DisplayON = False
                Else
                    DisplayON = True
                End If

                If Not FiscPath = "" Then
                    PathTempKomandi = FiscPath
                End If
                If Not FiscTemplPath = "" Then
                    PathSpremniTemplates = FiscTemplPath
                End If
                ' FiscSumOnly is only ever switched to False here, so once N has been read it
                ' stays False on later calls even if the entry changes.
                If Not FiscSumOnlyTxt = "" Then
                    If FiscSumOnlyTxt = "N" Then
                        FiscSumOnly = False
                    End If
                End If

                ' Text settings are overwritten only by non-empty values, so blank entries keep
                ' the defaults or earlier values.
                If Not FiscFooterTxt = "" Then
                    FiscFooter = FiscFooterTxt
                End If


                If Not PaymentMethodSaleTxt = "" Then
                    PaymentMethodSale = PaymentMethodSaleTxt
                End If

                If Not PaymentMethodReturnTxt = "" Then
                    PaymentMethodReturn = PaymentMethodReturnTxt
                End If


                If Not UseGTxt = "" Then
                    UseG = UseGTxt
                End If


            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Unlike the forwarding functions above, the copy functions return True when another driver is
    ''' selected.
    ''' </summary>
    Public Shared Function KopijaSmetka(ByVal wBrojSmetka As Integer) As Boolean
        If Not TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return True
        Else
            Return FiskDrivFlinkME.KopijaSmetka(wBrojSmetka)
        End If
    End Function

    Public Shared Function KopijaStornoSmetka(ByVal wBrojStornoSmetka As Integer) As Boolean
        If Not TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return True
        Else
            Return FiskDrivFlinkME.KopijaStornoSmetka(wBrojStornoSmetka)
        End If
    End Function

    Public Shared Function KopijaZRep(ByVal wBrojZRap As Integer) As Boolean
        If Not TekFiscDriv = FiscDrivTip.Flink_ME Then
            Return True
        Else
            Return FiskDrivFlinkME.KopijaZRep(wBrojZRap)
        End If
    End Function

End Class
