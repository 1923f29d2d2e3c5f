''' <summary>
''' A CheckedListBox that loads code/name pairs, mostly from SQL Server stored procedures run on the
''' connection cn, and reports or sets check marks by code. Loading always follows one sequence:
''' PopolniListaPocni empties arrMatic and resets bImaZapis, ArrListBox items are appended, and
''' PopolniListaZavrsi binds arrMatic as DataSource with getIme shown and getKod as the value.
''' Because Items then mirror arrMatic in order, the methods that read arrMatic by item index assume
''' that sequence ran last. The ItemCheck handler copies each check change into the item's Cekiran
''' flag, which DajCekiraniPoNovo and CekirajPoZapameteno read back. ValAlfa decides whether
''' returned code lists wrap each code in single quotes.
''' </summary>
Public Class OpstChkListBox
    Inherits CheckedListBox

    Private bDelOdKluc As Boolean = False
    ''' <summary>
    ''' When True, DajCekirani and DajCekiraniPoNovo wrap each code in single quotes, giving '3',
    ''' '7' instead of 3, 7. Only the ValueAlfa constructor sets it.
    ''' </summary>
    Private ValAlfa As Boolean = False

    ''' <summary>
    ''' Backing list of ArrListBox items. After PopolniListaZavrsi it is the DataSource, so its
    ''' index i matches Items(i). DodeliEksternoArr can replace it with a caller's list, which the
    ''' next load then clears.
    ''' </summary>
    Private arrMatic As ArrayList = New ArrayList
    ''' <summary>
    ''' Set by each added item and reset by PopolniListaPocni. PopolniListaZavrsi binds only when it
    ''' is True.
    ''' </summary>
    Private bImaZapis As Boolean = False

    ''' <summary>
    ''' Comma-separated codes that PopolLstOdProcedura leaves out. When empty, no codes are skipped.
    ''' </summary>
    Private bNepolniSifri As String = ""

    ''' <summary>
    ''' Sets only ValAlfa. Border style and CheckOnClick keep the base control's defaults here,
    ''' unlike with the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal ValueAlfa As Boolean)
        ValAlfa = ValueAlfa
    End Sub

    Private Function ListBoxVoRed() As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Splits Uslov on commas and strips spaces and then single quotes from each part before
    ''' comparing it exactly with Vrednost. An empty Vrednost never matches. Example: Uslov "'A',
    ''' 'B'" and Vrednost "B" give the parts "'A'" and " 'B'". The second trims to "B", so the
    ''' result is True.
    ''' </summary>
    Private Function UslovSodrzi(ByVal Uslov As String, ByVal Vrednost As String) As Boolean
        If Vrednost = "" Then Return False
        For Each Del As String In Uslov.Split(","c)
            If Del.Trim.Trim(Chr(39)) = Vrednost Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Leaves ValAlfa False, so code lists come back unquoted. A single click toggles a check.
    ''' </summary>
    Public Sub New()
        Me.BorderStyle = BorderStyle.FixedSingle
        CheckOnClick = True
    End Sub

    ''' <summary>
    ''' Keeps the caller's list by reference, so the control and the caller share it, and
    ''' PopolniListaPocni clears that same list on the next load.
    ''' </summary>
    Public Sub DodeliEksternoArr(ByVal Arr As ArrayList)
        arrMatic = Arr
    End Sub

    Public Property DelOdKluc() As Boolean
        Get
            Return bDelOdKluc
        End Get
        Set(ByVal Value As Boolean)
            bDelOdKluc = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a comma-and-space list of codes from the Cekiran flags kept on the items, not from
    ''' the control's check states, and reads arrMatic by item index. Example: with items coded 3
    ''' and 7 flagged and ValAlfa True, the result is "'3', '7'". With none flagged, it is an empty
    ''' string.
    ''' </summary>
    Public Function DajCekiraniPoNovo() As String
        Dim LLI As ArrListBox

        DajCekiraniPoNovo = ""

        For i As Integer = 0 To Me.Items.Count - 1
            LLI = CType(arrMatic(i), ArrListBox)

            If LLI.Cekiran = True Then
                If DajCekiraniPoNovo <> "" Then
                    DajCekiraniPoNovo = DajCekiraniPoNovo + ", "
                End If

                If ValAlfa Then
                    DajCekiraniPoNovo = DajCekiraniPoNovo + Chr(39) & Convert.ToString(LLI.getKod) & Chr(39)
                Else
                    DajCekiraniPoNovo = DajCekiraniPoNovo + Convert.ToString(LLI.getKod)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the checked codes as a comma-and-space list, quoted according to ValAlfa. Returns an
    ''' empty string when nothing is checked.
    ''' </summary>
    Public Function DajCekirani() As String
        DajCekirani = ""

        For i As Integer = 0 To Me.Items.Count - 1
            If Me.GetItemChecked(i) = True Then
                ' Selecting the item makes SelectedValue return its getKod value. As a side
                ' effect, the last checked item stays selected after the call.
                Me.SetSelected(i, True)
                If DajCekirani <> "" Then
                    DajCekirani = DajCekirani + ", "
                End If

                If ValAlfa Then
                    DajCekirani = DajCekirani + Chr(39) & Convert.ToString(Me.SelectedValue) & Chr(39)
                Else
                    DajCekirani = DajCekirani + Convert.ToString(Me.SelectedValue)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Walks the items the same way as DajCekirani, but both branches below add quotes, so every
    ''' code is quoted whatever ValAlfa is, e.g. "'3', '7'".
    ''' </summary>
    Public Function DajCekiraniSoNavodnici() As String
        DajCekiraniSoNavodnici = ""

        For i As Integer = 0 To Me.Items.Count - 1
            If Me.GetItemChecked(i) = True Then
                Me.SetSelected(i, True)
                If DajCekiraniSoNavodnici <> "" Then
                    DajCekiraniSoNavodnici = DajCekiraniSoNavodnici + ", "
                End If

                If ValAlfa Then
                    DajCekiraniSoNavodnici = DajCekiraniSoNavodnici + Chr(39) & Convert.ToString(Me.SelectedValue) & Chr(39)
                Else
                    DajCekiraniSoNavodnici = DajCekiraniSoNavodnici + Chr(39) & Convert.ToString(Me.SelectedValue) & Chr(39)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True at the first checked item. With no items, or none checked, the loop ends and
    ''' the function returns its default of False.
    ''' </summary>
    Public Function DaliECekirano() As Boolean

        For i As Integer = 0 To Me.Items.Count - 1
            If Me.GetItemChecked(i) = True Then
                Return True
            End If

            DaliECekirano = False
        Next
    End Function

    ''' <summary>
    ''' Returns the checked codes as an array, selecting each checked item so that SelectedValue can
    ''' be read.
    ''' </summary>
    Public Function DajListaCekirani() As String()
        Dim i, CounterBroj As Integer
        ' Sized for the case where every item is checked, then shrunk below.
        Dim ListaBrojevi() As String = New String(Me.Items.Count - 1) {}

        CounterBroj = -1

        For i = 0 To Me.Items.Count - 1
            If Me.GetItemChecked(i) = True Then
                CounterBroj = CounterBroj + 1
                Me.SetSelected(i, True)
                ListaBrojevi(CounterBroj) = Convert.ToString(Me.SelectedValue)
            End If
        Next


        ' Shrinks the array to the items found. Three checked items leave indexes 0 to 2. With
        ' none checked, CounterBroj stays -1, which gives a zero-length array.
        ReDim Preserve ListaBrojevi(CounterBroj)

        Return ListaBrojevi
    End Function

    ''' <summary>
    ''' Each change raises ItemCheck, so the Cekiran flags follow.
    ''' </summary>
    Public Sub Decekiraj()

        For i As Integer = 0 To Me.Items.Count - 1
            If Me.GetItemChecked(i) = True Then
                Me.SetItemCheckState(i, CheckState.Unchecked)
            End If
        Next
    End Sub

    Public Sub CekirajSve()

        For i As Integer = 0 To Me.Items.Count - 1
            If Not Me.GetItemChecked(i) = True Then
                Me.SetItemCheckState(i, CheckState.Checked)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Checks every item whose code is not listed in Osven, a comma-separated list. An empty Osven
    ''' checks all items. Parts are matched exactly, without trimming, so in "2, 5" the part " 5"
    ''' matches nothing. Example: Osven "2,5" over codes 1, 2, 5 and 9 checks 1 and 9.
    ''' </summary>
    Public Sub CekirajSeOsven(ByVal Osven As String)

        If Osven = "" Then
            CekirajSve()
            Return
        End If

        ' Suspends redraw while every box is cleared and set again. EndUpdate at the end resumes
        ' it.
        Me.BeginUpdate()


        For i As Integer = 0 To Me.Items.Count - 1
            Me.SetItemChecked(i, False)
        Next

        Dim LLI As ArrListBox
        Dim Kluc As String

        For i As Integer = 0 To Me.Items.Count - 1

            ' Relies on arrMatic lining up with Items by index, as PopolniListaZavrsi binds it.
            LLI = CType(arrMatic(i), ArrListBox)
            Kluc = LLI.getKod

            If Array.IndexOf(Osven.Split(","c), Kluc) < 0 Then _
                Me.SetItemChecked(i, True)
        Next

        Me.EndUpdate()
    End Sub

    Public Function KolkuImaCekirani() As Integer
        Dim Counter As Integer = 0
        For i As Integer = 0 To Me.Items.Count - 1
            If Me.GetItemChecked(i) = True Then
                Counter = Counter + 1
            End If
        Next

        Return Counter
    End Function

    ''' <summary>
    ''' Uses column 0 as the code and column 1 as the name.
    ''' </summary>
    Public Sub PopolLstOdProcedura(ByVal ImeProcedura As String, ByVal ImeKolona As String, ByVal Uslov As String)
        PopolLstOdProcedura(ImeProcedura, ImeKolona, Uslov, 0, 1)
    End Sub

    ''' <summary>
    ''' Runs a stored procedure and adds each row whose code is not in NepolniSifri and whose
    ''' ImeKolona value equals Uslov. Uslov "-1" skips the column test. KolonaKlucRbr and
    ''' KolonaImeRbr pick the code and name columns by ordinal.
    ''' </summary>
    Public Sub PopolLstOdProcedura(ByVal ImeProcedura As String, ByVal ImeKolona As String, ByVal Uslov As String, _
                                   ByVal KolonaKlucRbr As Integer, ByVal KolonaImeRbr As Integer)

        Dim ProcCmd As New SqlClient.SqlCommand
        Dim ObjReader As SqlClient.SqlDataReader
        Dim Ime, Kluc As String
        Dim NePokazujSifri As Boolean = False

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProcedura

            ' Procedure names are compared case-insensitively. Only these two get parameters, and
            ' for the second one Uslov is both the parameter and the row filter below. Any other
            ' procedure is called without parameters.
            If LCase(ImeProcedura) = "sp_matic_pregled" Then
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TIPDOK"))
            ElseIf LCase(ImeProcedura) = "sp_dajartodproizv" Then
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", Uslov))
            End If
        End With

        ObjReader = ProcCmd.ExecuteReader()

        While ObjReader.Read
            Kluc = Konv.ObjVoStr(ObjReader(KolonaKlucRbr)).Trim
            Ime = Konv.ObjVoStr(ObjReader(KolonaImeRbr))
            NePokazujSifri = False

            ' Each comma-separated part is compared exactly with the trimmed code, and the parts
            ' are not trimmed. So "3,4" drops the row coded 4, but "3, 4" does not.
            If bNepolniSifri <> "" Then
                If Array.IndexOf(bNepolniSifri.Split(","c), Kluc) >= 0 Then
                    NePokazujSifri = True
                End If
            End If

            If NePokazujSifri = False Then
                ' "-1", ignoring surrounding spaces, means no filter. Otherwise the column's text
                ' must equal Uslov exactly.
                If Uslov.Trim = "-1" Then
                    DodajElement(Ime, Kluc)
                ElseIf Konv.ObjVoStr(ObjReader(ImeKolona)) = Uslov Then
                    DodajElement(Ime, Kluc)
                End If
            End If


        End While

        ' If a read throws, this Close and PopolniListaZavrsi are not reached, and the exception
        ' passes to the caller.
        ObjReader.Close()

        PopolniListaZavrsi()
    End Sub

    Public Sub PopOdProcedura(ByVal ImeProcedura As String, ByVal ImeKolona As String, ByVal Uslov As String)
        Dim ProcCmd As New SqlClient.SqlCommand

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProcedura
            If LCase(ImeProcedura) = "sp_dajartodproizv" Then
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", Uslov))
            End If
        End With

        Dim ObjReader As SqlClient.SqlDataReader

        ObjReader = ProcCmd.ExecuteReader()
        Dim Ime, Kluc As String

        While ObjReader.Read

            Kluc = Convert.ToString(ObjReader(0)).Trim
            Ime = Convert.ToString(ObjReader(1))

            DodajElement(Ime, Kluc)

        End While

        ObjReader.Close()

        PopolniListaZavrsi()
    End Sub

    ''' <summary>
    ''' Works like PopolLstOdProcedura, but Uslov may list several comma-separated values, quoted or
    ''' not. "-1" adds every row.
    ''' </summary>
    Public Sub PopolLstSoDelim(ByVal ImeProcedura As String, ByVal ImeKolona As String, ByVal Uslov As String)
        Dim ProcCmd As New SqlClient.SqlCommand

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProcedura

            If LCase(ImeProcedura) = "sp_matic_pregled" Then
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TIPDOK"))
            End If
        End With

        Dim ObjReader As SqlClient.SqlDataReader
        Dim Ime, Kluc As String

        ObjReader = ProcCmd.ExecuteReader()

        Dim i As Integer
        Dim NovoIme As String

        While ObjReader.Read

            Kluc = Convert.ToString(ObjReader(0)).Trim
            Ime = Convert.ToString(ObjReader(1))

            If Uslov.Trim = "-1" Then
                DodajElement(Ime, Kluc)
            Else
                NovoIme = Convert.ToString(ObjReader(ImeKolona))
                i = InStr(Uslov, NovoIme)

                ' A row passes when its column value equals one of the comma-separated entries of
                ' Uslov, quotes and spaces aside. For example, Uslov "10,20" keeps only "10" and "20".
                If UslovSodrzi(Uslov, NovoIme) Then
                    DodajElement(Ime, Kluc)
                End If
            End If
        End While

        ObjReader.Close()

        PopolniListaZavrsi()
    End Sub


    ''' <summary>
    ''' Keeps rows whose ImeKolona value equals either Uslov or Uslov2, and Uslov "-1" adds every
    ''' row. Example: Uslov "A" and Uslov2 "B" keep rows with "A" or "B" in that column.
    ''' </summary>
    Public Sub PopLst1Od2Uslovi(ByVal ImeProcedura As String, ByVal ImeKolona As String, ByVal Uslov As String, ByVal Uslov2 As String)
        Dim ProcCmd As New SqlClient.SqlCommand

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProcedura

            If LCase(ImeProcedura) = "sp_matic_pregled" Then
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TIPDOK"))
            End If
        End With

        Dim ObjReader As SqlClient.SqlDataReader
        Dim Ime, Kluc As String

        ObjReader = ProcCmd.ExecuteReader()

        While ObjReader.Read

            Kluc = Convert.ToString(ObjReader(0)).Trim
            Ime = Convert.ToString(ObjReader(1))


            If Uslov.Trim = "-1" Then
                DodajElement(Ime, Kluc)
            ElseIf Convert.ToString(ObjReader(ImeKolona)) = Uslov OrElse Convert.ToString(ObjReader(ImeKolona)) = Uslov2 Then
                DodajElement(Ime, Kluc)

            End If
        End While

        ObjReader.Close()

        PopolniListaZavrsi()
    End Sub

    ''' <summary>
    ''' Keeps rows only where ImeKolona equals Uslov and ImeKolona2 also equals Uslov2. Only Uslov
    ''' "-1" lifts the filter, and it lifts both tests together.
    ''' </summary>
    Public Sub PopLst2Uslovi(ByVal ImeProcedura As String, ByVal ImeKolona As String, ByVal Uslov As String, _
                            ByVal ImeKolona2 As String, ByVal Uslov2 As String)
        Dim ProcCmd As New SqlClient.SqlCommand

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProcedura

            If LCase(ImeProcedura) = "sp_matic_pregled" Then
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TIPDOK"))
            End If
        End With

        Dim ObjReader As SqlClient.SqlDataReader
        Dim Ime, Kluc As String

        ObjReader = ProcCmd.ExecuteReader()

        While ObjReader.Read

            Kluc = Convert.ToString(ObjReader(0)).Trim
            Ime = Convert.ToString(ObjReader(1))


            If Uslov.Trim = "-1" Then
                DodajElement(Ime, Kluc)
            ElseIf Convert.ToString(ObjReader(ImeKolona)) = Uslov AndAlso _
                   Convert.ToString(ObjReader(ImeKolona2)) = Uslov2 Then
                DodajElement(Ime, Kluc)
            End If
        End While

        ObjReader.Close()

        PopolniListaZavrsi()
    End Sub


    ''' <summary>
    ''' Must run before items are added, and every loader calls it first. A caller filling the list
    ''' by hand must call it, then DodajElement or DodajElementBezID, then PopolniListaZavrsi.
    ''' </summary>
    Public Sub PopolniListaPocni()
        arrMatic.Clear()
        bImaZapis = False
    End Sub

    ''' <summary>
    ''' Empty date strings or an empty Param2 are sent as database NULL. Non-empty dates are parsed
    ''' by Convert.ToDateTime under the current culture, which throws on text it cannot read. Items
    ''' show only the name.
    ''' </summary>
    Public Sub PopolLstOdProcSporPop(ByVal ImeProcedura As String, ByVal DatOd As String, _
                                     ByVal Param2 As String, ByVal DatDo As String)

        Dim ProcCmd As New SqlClient.SqlCommand

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeProcedura

            .Parameters.Clear()
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatumOd", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", Convert.ToDateTime(DatDo)))
            End If

            If Param2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", Param2))
            End If
        End With

        Dim ObjReader As SqlClient.SqlDataReader
        Dim Ime, Kluc As String

        ObjReader = ProcCmd.ExecuteReader()

        While ObjReader.Read
            Kluc = Convert.ToString(ObjReader(0)).Trim
            Ime = Convert.ToString(ObjReader(1))

            DodajElementBezID(Ime, Kluc)
        End While

        ObjReader.Close()

        PopolniListaZavrsi()
    End Sub

    ''' <summary>
    ''' Shows the code in brackets before the name. Sifra "12" and Ime "Test" give "(12) Test", with
    ''' "12" kept as the item's code.
    ''' </summary>
    Public Sub DodajElement(ByVal Ime As String, ByVal Sifra As String)
        arrMatic.Add(New ArrListBox("(" & Sifra & ") " & Ime, Sifra))
        bImaZapis = True
    End Sub
    ''' <summary>
    ''' Shows the name alone while keeping Sifra as the code.
    ''' </summary>
    Public Sub DodajElementBezID(ByVal Ime As String, ByVal Sifra As String)
        arrMatic.Add(New ArrListBox(Ime, Sifra))
        bImaZapis = True
    End Sub

    Public Sub PopolniListaZavrsi()
        ' Binds only when at least one row was added. On an empty result, DataSource is
        ' cleared, and DisplayMember and ValueMember are not reassigned.
        If bImaZapis = True Then
            With Me
                ' From here Items mirror arrMatic in order. Index-based methods such as
                ' CekirajSeOsven, CekirajOdLista and CekirajDoSifra depend on this.
                .DataSource = arrMatic
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With
        Else
            Me.DataSource = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Loads a table through sp_Matic_Pregled and shows names without codes.
    ''' </summary>
    Public Sub PopolniListaBezId(ByVal ImeTabelaLst As String)
        PopolniLista(ImeTabelaLst, "", False)
    End Sub


    Public Sub PopolniLista(ByVal ImeTabelaLst As String)
        PopolniLista(ImeTabelaLst, "", True)
    End Sub
    Public Sub PopolniLista(ByVal ImeTabelaLst As String, ByVal OpcParamIntKakoStr As String)
        PopolniLista(ImeTabelaLst, OpcParamIntKakoStr, True)
    End Sub

    Public Sub PopolniLista(ByVal ImeTabelaLst As String, ByVal OpcParamIntKakoStr As String, ByVal PrikId As Boolean)

        Dim ProcCmd As New SqlClient.SqlCommand
        Dim ObjReader As SqlClient.SqlDataReader
        Dim Ime, Kluc As String

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Matic_Pregled"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", ImeTabelaLst))
            If OpcParamIntKakoStr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Opc_Param_Int", Konv.ObjVoInt(OpcParamIntKakoStr)))
            End If
        End With

        ObjReader = ProcCmd.ExecuteReader()

        While ObjReader.Read
            ' Unlike the other procedure loaders, this one does not trim the code, so padded codes
            ' keep their spaces for the exact match in CekirajSeOsven.
            Kluc = Convert.ToString(ObjReader(0))
            Ime = Convert.ToString(ObjReader(1))

            If PrikId =  True Then
                DodajElement(Ime, Kluc)
            Else
                DodajElementBezID(Ime, Kluc)
            End If
        End While

        ObjReader.Close()

        PopolniListaZavrsi()
    End Sub
    ''' <summary>
    ''' Fills the list from an in-memory array of code/name pairs, always with the "(code) name"
    ''' display. An empty array has UBound -1, so nothing is added and DataSource is cleared.
    ''' </summary>
    Public Sub PopolniLista(ByVal Tabela() As ListElement)
        Dim Kluc, Ime As String
        PopolniListaPocni()

        For i As Integer = 0 To UBound(Tabela)
            Kluc = Convert.ToString(Tabela(i).Kluc)
            Ime = Convert.ToString(Tabela(i).Ime)

            DodajElement(Ime, Kluc)
        Next

        PopolniListaZavrsi()
    End Sub

    ''' <summary>
    ''' A code and name pair for the array overload of PopolniLista.
    ''' </summary>
    Public Structure ListElement
        Dim Kluc, Ime As String
    End Structure

    ''' <summary>
    ''' The ImePaSifra and SamoIme kinds call sp_Podigni_Sifrovnik_PoIme, and any other kind calls
    ''' sp_podigni_sifrovnik. Every row is shown as "(code) name" whichever kind is used.
    ''' </summary>
    Public Sub PopolniLista(ByVal ImeTabelaLst As String, ByVal NasTip As OpstSifrovnik.KakovSifrovnikString)
        Dim Ime, Kluc As String

        Dim cmd As New SqlClient.SqlCommand
        Dim d_reader As SqlClient.SqlDataReader

        PopolniListaPocni()
        Try
            With cmd
                .Connection = cn

                .CommandType = CommandType.StoredProcedure


                If NasTip = OpstSifrovnik.KakovSifrovnikString.ImePaSifra OrElse NasTip = OpstSifrovnik.KakovSifrovnikString.SamoIme Then .CommandText = "sp_Podigni_Sifrovnik_PoIme" _
                 Else .CommandText = "sp_podigni_sifrovnik"


                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Tabela", ImeTabelaLst))

                d_reader = .ExecuteReader(CommandBehavior.Default)
                While d_reader.Read()
                    Kluc = Convert.ToString(d_reader(0))
                    Ime = Convert.ToString(d_reader(1))
                    ' Adds to arrMatic directly, with the same text and flag that DodajElement
                    ' would set.
                    arrMatic.Add(New ArrListBox("(" & Kluc & ") " & Ime, Kluc))
                    bImaZapis = True

                End While

                d_reader.Close()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not (d_reader Is Nothing) Then
                If Not (d_reader.IsClosed) Then
                    d_reader.Close()
                End If
            End If
        End Try
        PopolniListaZavrsi()
    End Sub


    ''' <summary>
    ''' Shows a running row number as the name and the lowercased Sifra_Oper as the code. Example:
    ''' the third row with Sifra_Oper "ABC" shows "(abc) 3" with the code "abc".
    ''' </summary>
    Public Sub PopolniListaOperatori(ByVal PocDatum As Date, ByVal KrDatum As Date)
        Dim cmd As New SqlClient.SqlCommand
        Dim d_reader As SqlClient.SqlDataReader
        Dim kluc, broj As String

        Dim BrBukv As Integer = 0
        PopolniListaPocni()
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Anal_RazlCeni_Oper"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", PocDatum))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", KrDatum))
        End With

        d_reader = cmd.ExecuteReader()
        While d_reader.Read()
            BrBukv = BrBukv + 1
            broj = BrBukv.ToString
            kluc = Konv.ObjVoStr(d_reader("Sifra_Oper")).ToLower
            DodajElement(broj, kluc)
        End While
        d_reader.Close()
        PopolniListaZavrsi()
    End Sub

    ''' <summary>
    ''' Loads a table through sp_Matic_Pregled and keeps rows whose ImeKolona value equals Uslov
    ''' exactly. There is no "-1" shortcut here.
    ''' </summary>
    Public Sub PopolniListaOdTabelaUslov(ByVal ImeTabela As String, ByVal ImeKolona As String, ByVal Uslov As String)
        Dim ProcCmd As New SqlClient.SqlCommand
        Dim ObjReader As SqlClient.SqlDataReader
        Dim Ime, Kluc As String

        PopolniListaPocni()

        With ProcCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Matic_Pregled"


            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", ImeTabela))
        End With

        ObjReader = ProcCmd.ExecuteReader()

        While ObjReader.Read
            Kluc = Convert.ToString(ObjReader(0))
            Ime = Convert.ToString(ObjReader(1))

            If Konv.ObjVoStr(ObjReader(ImeKolona)) = Uslov Then
                DodajElement(Ime, Kluc)
            End If
        End While

        ObjReader.Close()

        PopolniListaZavrsi()

    End Sub


    ''' <summary>
    ''' Clears all checks. Then, for each entry, finds the first item whose trimmed code equals the
    ''' trimmed entry and checks it. Entries with no match are ignored. Example: {" 5", "8"} checks
    ''' the items coded 5 and 8.
    ''' </summary>
    Public Sub CekirajOdLista(ByVal sLista() As String)
        Dim k As Boolean
        Dim i As Integer
        Dim x As Integer = UBound(sLista)

        Me.BeginUpdate()


        For i = 0 To Me.Items.Count - 1
            Me.SetItemChecked(i, False)
        Next

        For i = 0 To x
            k = False
            For brItem As Integer = 0 To Me.Items.Count - 1

                Dim LLI As ArrListBox = CType(arrMatic(brItem), ArrListBox)
                Dim Kluc As String = LLI.getKod

                If Convert.ToString(Kluc).Trim = sLista(i).Trim Then
                    Me.SetItemChecked(brItem, True)
                    k = True
                End If

                ' Stops the scan once this entry has matched, so a code repeated in arrMatic is
                ' checked only at its first position.
                If k Then Exit For
            Next
        Next

        Me.EndUpdate()
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the state changes, so NewValue is the state to record. Indeterminate
    ''' counts as not checked.
    ''' </summary>
    Private Sub OpstChkListBox_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles Me.ItemCheck
        Dim LLI As ArrListBox = CType(Me.Items(e.Index), ArrListBox)

        If e.NewValue = CheckState.Checked Then
            LLI.Cekiran = True
        Else
            LLI.Cekiran = False
        End If
    End Sub

    ''' <summary>
    ''' Re-applies each item's stored Cekiran flag to its checkbox by index. Each call raises
    ''' ItemCheck, which writes the same value back.
    ''' </summary>
    Public Sub CekirajPoZapameteno()
        For i As Integer = 0 To arrMatic.Count - 1
            Dim i2 As ArrListBox = CType(arrMatic(i), ArrListBox)
            Dim CekKlikNato As Boolean = i2.Cekiran

            If CekKlikNato = True Then
                Me.SetItemCheckState(i, CheckState.Checked)
            Else
                Me.SetItemCheckState(i, CheckState.Unchecked)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Key "1" checks the selected item, and "0" or "2" unchecks it. With no selection (index -1),
    ''' nothing happens.
    ''' </summary>
    Private Sub OpstChkListBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If CStr(e.KeyChar) = "1" Then
            Dim UI As Integer = Me.SelectedIndex
            If UI >= 0 Then Me.SetItemCheckState(UI, CheckState.Checked)
        ElseIf CStr(e.KeyChar) = "0" OrElse CStr(e.KeyChar) = "2" Then
            Dim UI2 As Integer = Me.SelectedIndex
            If UI2 >= 0 Then Me.SetItemCheckState(UI2, CheckState.Unchecked)
        End If
    End Sub

    ''' <summary>
    ''' Clears all checks, then checks the items whose code, converted by Konv.ObjVoInt, is below
    ''' SifraDo. The bound is exclusive: with SifraDo 10, a code converting to 10 stays unchecked.
    ''' </summary>
    Public Sub CekirajDoSifra(ByVal SifraDo As Integer)
        Dim i As Integer

        Me.BeginUpdate()

        For i = 0 To Me.Items.Count - 1
            Me.SetItemChecked(i, False)
        Next

        For i = 0 To Me.Items.Count - 1
            Dim LLI As ArrListBox
            Dim Kluc As String

            LLI = CType(arrMatic(i), ArrListBox)
            Kluc = LLI.getKod

            If Konv.ObjVoInt(Kluc) < SifraDo Then
                Me.SetItemChecked(i, True)
            End If

        Next

        Me.EndUpdate()
    End Sub

    ''' <summary>
    ''' Only PopolLstOdProcedura reads this, so it must be set before that call to take effect. For
    ''' example, "3,4" hides codes 3 and 4.
    ''' </summary>
    Public Property NepolniSifri() As String
        Get
            NepolniSifri = bNepolniSifri
        End Get
        Set(ByVal Value As String)
            bNepolniSifri = Value
        End Set
    End Property

End Class
