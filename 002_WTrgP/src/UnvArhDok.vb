' Fetches the archived files of one document, identified by unit code, document code and number,
' with arh_PodigniArhDok_OdCFMA. Their bytes are written into an ArhTempDoc folder, and the viewer
' wArhDokPregled.exe is started with the semicolon-joined file paths. Control runs from
' PodigniArhivskiDokument to PodigniPatekiArhDokument, which calls PodigniArhDokument_OdCFMA and
' then ZacuvajLokalno. ZacuvajLokalno records each written path in the ArhDokument records.
' PodigniArhDokrVrska is a separate lookup: it loads the documents linked to one archive entry
' into ArhDokr_Vrska records. Every query runs on the connection the caller passes in.
Option Strict Off
Option Explicit On 

Imports System.Data
Imports System.Data.SqlClient

Public Class UnvArhDok

    ''' <summary>
    ''' One archived file. PatekaDokLocal and PodatokDok come from the database, and PatekaDokTemp
    ''' is set once the bytes are written to the temporary folder.
    ''' </summary>
    Public Structure ArhDokument
        Dim PatekaDokLocal As String
        Dim PatekaDokWeb As String
        Dim PodatokDok() As Byte
        Dim PatekaDokTemp As String
    End Structure
    ''' <summary>
    ''' One document linked to an archive entry. PodigniArhDokrVrska copies the three archive keys
    ''' from its arguments into every row and takes the other values from the result set.
    ''' </summary>
    Public Structure ArhDokr_Vrska
        Dim Sifra_Oe As Integer
        Dim Sifra_Dok As Integer
        Dim Broj_Dok As Integer
        Dim Datum_Dok As Date
        Dim Sifra_Kup As Integer
        Dim ImeKup As String
        Dim Opis As String
        Dim Iznos As Decimal
        Dim Sifra_Nal As Integer
        Dim Broj_Nal As Integer
        Dim Datum_Nal As Date
        Dim Delov_God As Integer
        Dim Arh_Broj As Integer
        Dim PodBroevi As Integer
        Dim Datum_Arh As Date
        Dim Predmet As String
    End Structure

    ''' <summary>
    ''' Returns True only after the viewer has exited, and False when no files could be fetched or
    ''' written. On an exception it shows the message and falls out with the function's default
    ''' value, False.
    ''' </summary>
    Public Shared Function PodigniArhivskiDokument(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal cnTek As SqlClient.SqlConnection, ByVal Naslov As String) As Boolean
        Dim patekaLocal As String
        Dim patekaLocal2 As String
        ' The trailing backslash matters, because ZacuvajLokalno appends "ArhTempDoc" directly to
        ' this path, giving C:\ib\temp\ArhTempDoc\.
        patekaLocal = "C:\ib\temp\"
        patekaLocal2 = ""

        Try
            ' On success, patekaLocal2 holds the written file paths joined by ";", and this string
            ' becomes the D= argument.
            If (PodigniPatekiArhDokument(Sifra_OE, Sifra_Dok, Broj_Dok, cnTek, patekaLocal, patekaLocal2) = True) Then
                'Znaci momentalno gi podignal - sega navistina treba da se otvori
                Dim mProcess As New System.Diagnostics.Process()
                mProcess.StartInfo.FileName = modPrv.PatekaExe + "wArhDokPregled.exe"
                ' With UseShellExecute off, the executable is started directly and CreateNoWindow
                ' applies.
                mProcess.StartInfo.UseShellExecute = False
                mProcess.StartInfo.CreateNoWindow = True
                ' An example argument is E="<exe folder>" N="<title>" D="<path1>;<path2>". The
                ' title and the paths are quoted.
                mProcess.StartInfo.Arguments = "E=" + Chr(34) + modPrv.PatekaExe + IIf(modPrv.PatekaExe.EndsWith("\"), "\", "") + Chr(34) + " N=" + Chr(34) + Naslov + Chr(34) + " D=" + Chr(34) + patekaLocal2 + Chr(34)
                ' When PatekaExe ends in a backslash, a second one is added before the closing
                ' quote of E=. Under the usual Windows argument parsing, a single backslash before
                ' a quote would escape that quote.
                mProcess.Start()
                ' The calling thread blocks here until the viewer is closed.
                mProcess.WaitForExit()
                Return True
            Else
                Return False
            End If

            '*******************************************
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Returns False when the query fails, when it yields no rows, or when ZacuvajLokalno fails.
    ''' Files that fail one by one inside ZacuvajLokalno do not make this False; they are only left
    ''' out of bDokumentiPateka.
    ''' </summary>
    Private Shared Function PodigniPatekiArhDokument(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal cnTek As SqlClient.SqlConnection, ByVal patekaLocal As String, ByRef bDokumentiPateka As String) As Boolean
        ' Starting from a zero-length array makes UBound return -1 when the query fills nothing
        ' in.
        Dim DrugiDokumenti(-1) As ArhDokument
        bDokumentiPateka = ""
        If (PodigniArhDokument_OdCFMA(Sifra_OE, Sifra_Dok, Broj_Dok, cnTek, DrugiDokumenti) = True) Then
            If UBound(DrugiDokumenti) >= 0 Then
                If (ZacuvajLokalno(DrugiDokumenti, patekaLocal, bDokumentiPateka) = False) Then
                    Return False
                End If
            Else
                'nema podatoci
                Return False
            End If
        Else
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' The three codes are converted to integers with Konv.ObjVoInt before they are sent. Any
    ''' exception is swallowed and turned into False.
    ''' </summary>
    Private Shared Function PodigniArhDokument_OdCFMA(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal cnTek As SqlClient.SqlConnection, ByRef bDokumenti() As ArhDokument) As Boolean
        Dim lCmd As New SqlClient.SqlCommand
        Dim dsPodatoci As New DataSet
        Dim poadap As SqlClient.SqlDataAdapter
        Dim uspPod As Boolean = True
        Dim indeks As Integer
        With lCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PodigniArhDok_OdCFMA"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_oe", Konv.ObjVoInt(Sifra_OE)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(Sifra_Dok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(Broj_Dok)))
        End With
        Try
            poadap = New SqlClient.SqlDataAdapter(lCmd)
            poadap.Fill(dsPodatoci)
            ' A result with no tables counts as failure. A table with zero rows counts as success
            ' but leaves bDokumenti untouched, so the caller must check UBound.
            If dsPodatoci.Tables.Count > 0 Then
                If dsPodatoci.Tables(0).Rows.Count > 0 Then
                    indeks = 0
                    ReDim bDokumenti(dsPodatoci.Tables(0).Rows.Count - 1)
                    Dim dtPodatoci As DataTable = dsPodatoci.Tables(0)
                    For indeks = 0 To dtPodatoci.Rows.Count - 1
                        bDokumenti(indeks).PatekaDokLocal = Konv.ObjVoStr(dtPodatoci.Rows(indeks)("PatekaDoc"))
                        ' Option Strict Off lets the Object column value be assigned to Byte()
                        ' with a run-time conversion. A value that cannot convert throws, and the
                        ' Catch below turns that into False.
                        bDokumenti(indeks).PodatokDok = dtPodatoci.Rows(indeks)("SlikaDoc")
                    Next
                    '****************************************
                End If
            Else
                uspPod = False
            End If
        Catch ex As Exception
            Try
                uspPod = False
            Catch
            End Try
        End Try
        Return uspPod
    End Function

    ''' <summary>
    ''' Same success rules as PodigniArhDokument_OdCFMA: no table means False, and an empty table
    ''' means True with the array unchanged. The archive keys go to the procedure as the given
    ''' strings.
    ''' </summary>
    Public Shared Function PodigniArhDokrVrska(ByVal pDelov_god As String, ByVal pArh_Broj As String, ByVal pPodBroevi As String, ByVal cnTek As SqlClient.SqlConnection, ByRef bArhDokrVrska() As ArhDokr_Vrska) As Boolean
        Dim lCmd As New SqlClient.SqlCommand
        Dim dsPodatoci As New DataSet
        Dim poadap As SqlClient.SqlDataAdapter
        Dim uspPod As Boolean = True
        Dim indeks As Integer
        With lCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "arh_PodigniArhDokrVrska"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Delov_God", pDelov_god))
            .Parameters.Add(New SqlParameter("@Arh_Broj", pArh_Broj))
            .Parameters.Add(New SqlParameter("@PodBroevi", pPodBroevi))
        End With
        Try
            poadap = New SqlClient.SqlDataAdapter(lCmd)
            poadap.Fill(dsPodatoci)
            If dsPodatoci.Tables.Count > 0 Then
                If dsPodatoci.Tables(0).Rows.Count > 0 Then
                    indeks = 0
                    ReDim bArhDokrVrska(dsPodatoci.Tables(0).Rows.Count - 1)
                    Dim dtPodatoci As DataTable = dsPodatoci.Tables(0)
                    For indeks = 0 To dtPodatoci.Rows.Count - 1
                        ' Convert.ToInt32 throws on a non-numeric argument, which the Catch turns
                        ' into False even though the query itself succeeded.
                        bArhDokrVrska(indeks).Delov_God = Convert.ToInt32(pDelov_god)
                        bArhDokrVrska(indeks).Arh_Broj = Convert.ToInt32(pArh_Broj)
                        bArhDokrVrska(indeks).PodBroevi = Convert.ToInt32(pPodBroevi)
                        bArhDokrVrska(indeks).Sifra_Oe = Konv.ObjVoInt(dtPodatoci.Rows(indeks)("Sifra_Oe"))
                        bArhDokrVrska(indeks).Sifra_Dok = Konv.ObjVoInt(dtPodatoci.Rows(indeks)("Sifra_Dok"))
                        bArhDokrVrska(indeks).Broj_Dok = Konv.ObjVoInt(dtPodatoci.Rows(indeks)("Broj_Dok"))
                        bArhDokrVrska(indeks).Datum_Dok = Konv.ObjVoDate(dtPodatoci.Rows(indeks)("Datum_Dok"))
                        bArhDokrVrska(indeks).Sifra_Kup = Konv.ObjVoInt(dtPodatoci.Rows(indeks)("Sifra_Kup"))
                        bArhDokrVrska(indeks).ImeKup = Konv.ObjVoStr(dtPodatoci.Rows(indeks)("ImeKup"))
                        bArhDokrVrska(indeks).Sifra_Nal = Konv.ObjVoInt(dtPodatoci.Rows(indeks)("Sifra_Nal"))
                        bArhDokrVrska(indeks).Broj_Nal = Konv.ObjVoInt(dtPodatoci.Rows(indeks)("Broj_Nal"))
                        bArhDokrVrska(indeks).Datum_Nal = Konv.ObjVoDate(dtPodatoci.Rows(indeks)("Datum_Nal"))
                        bArhDokrVrska(indeks).Iznos = Konv.ObjVoDec(dtPodatoci.Rows(indeks)("Iznos"))
                    Next
                    '****************************************
                End If
            Else
                uspPod = False
            End If
        Catch ex As Exception
            Try
                uspPod = False
            Catch
            End Try
        End Try
        Return uspPod
    End Function

    ''' <summary>
    ''' PatekaExe here receives the target base folder, which must end with a path separator. The
    ''' function returns False only for an empty array or an error outside the per-file block. A
    ''' failure on a single file is shown and that file is left out of ZacuvaniPateki, while the
    ''' loop goes on.
    ''' </summary>
    Private Shared Function ZacuvajLokalno(ByVal DrugiDokumenti() As ArhDokument, ByVal PatekaExe As String, ByRef ZacuvaniPateki As String) As Boolean
        Dim uspZac As Boolean = False
        Dim iGen As Integer
        Dim gRandom As New Random
        Try
            ZacuvaniPateki = ""
            Dim MaxDrugDok As Integer = UBound(DrugiDokumenti)
            If MaxDrugDok < 0 Then Return False


            If (IO.Directory.Exists(PatekaExe + "ArhTempDoc") = False) Then
                IO.Directory.CreateDirectory(PatekaExe + "ArhTempDoc")
            End If

            Dim TekPateka As String = PatekaExe + "ArhTempDoc" + "\"
            For i As Integer = 0 To MaxDrugDok
                '*************************************************************
                Dim Ime As String = IO.Path.GetFileName(DrugiDokumenti(i).PatekaDokLocal)
                ' A stored path with no file name gets a random "ArhDok<number>" name. A name
                ' already used earlier in this batch gets a numeric prefix below.
                If (Ime.Trim = "") Then
                    ' With a single Random instance, each unnamed file in the batch gets its own
                    ' draw from the same sequence.
                    iGen = gRandom.Next
                    Ime = "ArhDok" + iGen.ToString
                End If
                Dim OsnovnoIme As String = Ime
                Dim brPovtor As Integer = 0
                Dim j As Integer = 0
                ' The candidate path is compared, ignoring case, with the temp paths of earlier
                ' entries. After each match the scan restarts from j = 0. For three files all
                ' named a.pdf, the third first hits a.pdf, becomes 1_a.pdf, hits again and ends as
                ' 2_a.pdf. Earlier files that failed to write have an empty PatekaDokTemp and
                ' block nothing.
                Do While j < i
                    If String.Compare(DrugiDokumenti(j).PatekaDokTemp, TekPateka + Ime, True) = 0 Then
                        brPovtor += 1
                        Ime = brPovtor.ToString + "_" + OsnovnoIme
                        j = 0
                    Else
                        j += 1
                    End If
                Loop
                Dim fs As System.IO.Stream = Nothing
                Try
                    ' Bytes are copied in chunks of at most maxByte (1024) until Read returns 0.
                    Dim maxByte As Integer = 1024
                    Dim MS As System.IO.MemoryStream
                    Dim bytes As Integer

                    ' A null PodatokDok makes the MemoryStream constructor throw, so that file is
                    ' reported and skipped. File.Create overwrites any file of the same name left
                    ' from an earlier run.
                    MS = New System.IO.MemoryStream(DrugiDokumenti(i).PodatokDok)
                    fs = System.IO.File.Create(TekPateka + Ime)

                    Dim buf(maxByte) As Byte
                    ReDim buf(maxByte)
                    Dim bKepci As Boolean = True
                    Do While bKepci = True
                        bytes = MS.Read(buf, 0, maxByte)
                        If bytes > 0 Then
                            fs.Write(buf, 0, bytes)
                            bKepci = True
                        Else
                            bKepci = False
                        End If
                    Loop
                    MS.Close()
                    fs.Close()
                    DrugiDokumenti(i).PatekaDokTemp = TekPateka + Ime
                    ' Paths are joined with ";" after every entry except the last index.
                    If i = MaxDrugDok Then
                        ZacuvaniPateki = ZacuvaniPateki + TekPateka + Ime
                    Else
                        ZacuvaniPateki = ZacuvaniPateki + TekPateka + Ime + ";"
                    End If
                Catch ex As Exception
                    ' The file stream is closed so the partly written file is not left locked.
                    If Not fs Is Nothing Then fs.Close()
                    MsgBox("Nemozam da zazuvam privremeno : " + ex.Message)
                End Try
                '*************************************************************
            Next
            uspZac = True
        Catch ex As Exception
            uspZac = False
            MsgBox(ex.Message)
        End Try
        Return uspZac
    End Function

End Class
