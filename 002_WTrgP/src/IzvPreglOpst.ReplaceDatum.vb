' Holds settings for a report-viewing form and builds its date captions. Write-only properties
' store dates, caption names, a replacement token, control values and a parent form into backing
' fields. ZameniDatumAkoMozes swaps a token inside gAvtor and gKoment, and ReplaceDatum builds a
' "Period" or "Datum" caption. Two overridable hooks do nothing by default.
Imports System.Windows.Forms.DataGridTableStyle
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form

    Delegate Sub DraftPecati(ByVal VoIzv As IzvPreglOpst, ByVal dsTekoven As DataSet)
    Delegate Sub FilterTabela(ByVal Tabela As DataTable)


    WriteOnly Property FLXG_DatOd() As Date
        Set(ByVal Value As Date)
            bFLXG_DatOd = Value
        End Set
    End Property

    WriteOnly Property FLXG_DatDo() As Date
        Set(ByVal Value As Date)
            bFLXG_DatDo = Value
        End Set
    End Property

    WriteOnly Property FLXG_ImeDatOd() As String
        Set(ByVal Value As String)
            bFLXG_ImeDatOd = Value
        End Set
    End Property
    WriteOnly Property FLXG_ImeDatDo() As String
        Set(ByVal Value As String)
            bFLXG_ImeDatDo = Value
        End Set
    End Property
    WriteOnly Property FLXG_DatReplace() As String
        Set(ByVal Value As String)
            bFLXG_DatReplace = Value
        End Set
    End Property

    Private Sub ZameniDatumAkoMozes(ByVal wBeseDatReplace As String, ByVal wNovDatReplace As String)
        ' String.Replace throws on an empty search string, so an empty token must be skipped;
        ' whitespace-only tokens are skipped as well.
        If ObjVoStr(wBeseDatReplace).Trim = "" Then Exit Sub
        ' Replace is case-sensitive and swaps every occurrence.
        gAvtor = gAvtor.Replace(wBeseDatReplace, wNovDatReplace)
        gKoment = gKoment.Replace(wBeseDatReplace, wNovDatReplace)
    End Sub
#Region "IzvPreglOpst_ZedVoFildIzvestaj_QV"

    Public Shared Function ReplaceDatum(ByVal wDatOd As Date, ByVal wDatDo As Date) As String
        ' Time of day counts here, so two values on the same day at different times give "Period:
        ' dd.MM.yyyy - dd.MM.yyyy" with the same date twice.
        If wDatDo <> wDatOd Then
            ReplaceDatum = "Period: " & ObjVoDate(wDatOd).ToString("dd.MM.yyyy") & " - " & ObjVoDate(wDatDo).ToString("dd.MM.yyyy")
        Else
            ReplaceDatum = "Datum: " & ObjVoDate(wDatOd).ToString("dd.MM.yyyy")
        End If
        ReplaceDatum = ReplaceDatum.Trim()

    End Function

#End Region

    WriteOnly Property FLXG_KontrVredn() As FLXGIfc.KontrVredn()
        Set(ByVal Value As FLXGIfc.KontrVredn())
            bFLXG_KontrVredn = Value
        End Set
    End Property
    Private Sub Sredi_FLXG_KontrVredn()
        FLXGIfc.FLXG_Def_Grp_Podr_Najdi(FLXGDef, bFLXG_KontrVredn)
    End Sub

    ''' <summary>
    ''' Empty by default, so the DataSet passes through unchanged unless a derived form overrides
    ''' this.
    ''' </summary>
    Protected Overridable Sub DodatnaObrabVoDataSet(ByVal dsTek As DataSet, ByVal sImeStProc As String)

    End Sub

    ''' <summary>
    ''' Because they are ByRef, an override can hand back a different table style or column array to
    ''' the caller.
    ''' </summary>
    Protected Overridable Sub DodatnaObrabVoDataSetCTAB(ByVal wTabela As DataTable, ByVal sImeStProc As String, _
            ByRef NasRasporedKoloni As System.Windows.Forms.DataGridTableStyle, _
            ByRef KoloniZaLW As KoloniOdGridot())

    End Sub
    WriteOnly Property ptrPodg() As System.Windows.Forms.Form
        Set(ByVal Value As System.Windows.Forms.Form)
            bptrPodg = Value
        End Set
    End Property

    Public Sub SetFontNaslovLat()
        ' Tahoma keeps the current size, and the second label then shares this same Font object.
        lblNaslovGrid1.Font = New System.Drawing.Font("Tahoma", lblNaslovGrid1.Font.Size, System.Drawing.FontStyle.Regular)
        lblNaslovGrid2.Font = lblNaslovGrid1.Font
    End Sub
    Enum TrendFaza As Integer
        Normal = 0
        TrendPoc = 1
        TrendPreth = 2
    End Enum

End Class
