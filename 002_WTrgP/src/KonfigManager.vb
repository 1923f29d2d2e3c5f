' Keeps configuration parameters as name-to-text pairs in one Hashtable and saves or loads them as
' XML or as binary. Names are trimmed, and an empty name is ignored on both lookup and insert.
' Every save and load first calls ProveriKreirajDir, which creates the file's parent directory if
' needed. XML stores the whole table as a single row with one column per parameter. The binary
' form serializes a whole KonfigManager, and loading it copies that object's pairs into this
' instance. Most failures are shown in a message box and reported as False.
Option Explicit On 

Imports System
Imports System.Collections
Imports System.Collections.Comparer
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.IO
''' <summary>
''' Summary description for KonfigManager.
''' Sopstvena Manager klasa za Konfiguracioni fajl
''' </summary>
<Serializable()> Public Class KonfigManager
    ''' <summary>
    ''' Maps each trimmed parameter name to its text value. The default Hashtable comparer is used,
    ''' so "Port" and "port" are different keys.
    ''' </summary>
    Private htParam As Hashtable

    Public Sub New()
        htParam = New Hashtable
    End Sub


    ''' <summary>
    ''' An empty or blank name returns "". Otherwise the stored object goes through Konv.ObjVoStr,
    ''' so the caller always receives a String.
    ''' </summary>
    Public Function NajdiVrednost(ByVal ImeParam As String) As String

        Dim sVrednost As String = ""

        ImeParam = ImeParam.Trim()
        If ImeParam.Length = 0 Then Return ""

        sVrednost = Konv.ObjVoStr(htParam(ImeParam))

        Return sVrednost


    End Function
    ''' <summary>
    ''' Remove does nothing for an absent key, so Remove followed by Add replaces an existing value
    ''' instead of throwing on a duplicate key. For example, adding " Port " twice stores one "Port"
    ''' entry holding the last value.
    ''' </summary>
    Public Sub DodajVrednost(ByVal ImeParam As String, ByVal VrParam As String)

        ImeParam = ImeParam.Trim()
        If ImeParam.Length = 0 Then Exit Sub

        htParam.Remove(ImeParam)
        htParam.Add(ImeParam, VrParam)

    End Sub
    Public Sub Iscisti()
        htParam.Clear()
    End Sub
    ''' <summary>
    ''' Only the directory part of the path is created. The file itself is never touched, so loading
    ''' from a new folder still fails later at the read.
    ''' </summary>
    Private Function ProveriKreirajDir(ByVal sPateka As String) As Boolean

        Dim bExists As Boolean = False
        Dim FI As FileInfo            'info izvleceno od patekata
        Dim FileDir As DirectoryInfo  'samo DirectoryInfo od datotekata

        Try
            FI = New FileInfo(sPateka)

            FileDir = FI.Directory

            If Not FileDir.Exists Then
                Directory.CreateDirectory(FileDir.FullName)
            End If
            bExists = True

        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Critical, "ProveriKreirajDir(sPath='" & sPateka & "')")
            bExists = False

        End Try

        Return bExists

    End Function
    Private Sub PodigniDefaultParam()

    End Sub
    ''' <summary>
    ''' Returns True without writing any file when there are no parameters. If the directory cannot
    ''' be prepared, it returns False before reaching the Try.
    ''' </summary>
    Public Function SnimiXML(ByVal ImeFile As String) As Boolean

        'Default Vrednost
        Dim retVal As Boolean = False

        'proveri dali patekata za file (DIR) eksistira
        'dali ja ima pateka dali moze da ja kreira ?

        If (Not ProveriKreirajDir(ImeFile)) Then Return False

        Try

            If htParam.Count = 0 Then Return True

            Dim drParam As DataRow
            Dim dt As DataTable
            Dim ds As DataSet
            Dim de As IDictionaryEnumerator = htParam.GetEnumerator
            'Enumerator za Kolekcijata od Klucevi na Parametri na Konfig.
            Dim keks As Object
            Dim kolekcija As ICollection = htParam.Keys

            ' For example, {Server="x", Port="80"} becomes a KONFIG table with columns Server and
            ' Port and one row holding "x" and "80". Column order follows Hashtable enumeration,
            ' not insertion order.
            dt = New DataTable("KONFIG")

            For Each keks In kolekcija
                dt.Columns.Add(keks.ToString())
            Next

            drParam = dt.NewRow()

            For Each keks In kolekcija
                Dim ss As String = keks.ToString()
                Dim vr As String = Konv.ObjVoStr(htParam(keks))
                drParam(keks.ToString()) = vr
            Next
            dt.Rows.Add(drParam)
            dt.AcceptChanges()

            ds = New DataSet
            ds.Tables.Add(dt.Copy())

            ds.WriteXml(ImeFile)
            retVal = True

        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Critical, "Konfig.SnimiKonfig")
            retVal = False

        End Try


        Return retVal


    End Function
    ''' <summary>
    ''' The table is cleared before the read, so a failed or empty read leaves no parameters. Errors
    ''' here are swallowed silently with no message box.
    ''' </summary>
    Public Function CitajXML(ByVal sPateka As String) As Boolean

        'pvo proveri vo Dir Spec dali pateka za file eksistira, dali moze ako e potrebno
        'da ja sproveri
        If (Not ProveriKreirajDir(sPateka)) Then Return False


        Dim retVal As Boolean = False
        Dim ds As DataSet
        Dim col As DataColumn  'Kolona vo nasata Tabela Konfig
        Dim row As DataRow
        Dim Kljuc As String
        Dim Vrednost As String
        Dim ex As Exception
        'cisti gi postoecki vo HashTab

        Me.htParam.Clear()

        'vcituvanje na parametrite od nov file (i smestuvanje vo Hash Tabela)
        Try
            ds = New DataSet
            ds.ReadXml(sPateka)


            ' A file with no tables makes Tables(0) throw, and the Catch turns that into False.
            ' Only the first row is read, which matches the single row that SnimiXML writes.
            If ds.Tables(0).Rows.Count > 0 Then
                For Each col In ds.Tables(0).Columns
                    row = ds.Tables(0).Rows(0)

                    Kljuc = col.ColumnName
                    Vrednost = Konv.ObjVoStr(row(col.ColumnName))

                    ' Goes through DodajVrednost, so column names are trimmed the same way as keys
                    ' added directly.
                    DodajVrednost(Kljuc, Vrednost)
                    row = Nothing
                Next
            End If
            retVal = True

        Catch ex
            retVal = False
        End Try

        Return retVal
    End Function
    ''' <summary>
    ''' Unlike CitajXML, this does not clear existing parameters. Loaded pairs overwrite matching
    ''' names, and all other names are kept.
    ''' </summary>
    Public Function CitajBIN(ByVal sPateka As String) As Boolean

        If (Not ProveriKreirajDir(sPateka)) Then Return False


        Dim retVal As Boolean = False
        Dim fs As FileStream = Nothing

        Try
            ' Open the file containing the data that you want to deserialize.

            Dim sPath As String

            Dim htEnumerator As IDictionaryEnumerator
            Dim Kljuc As Object
            Dim affkol As ICollection


            sPath = sPateka

            If File.Exists(sPath) Then
                fs = New FileStream(sPath, FileMode.Open)
            Else
                MsgBox("Ne postoi datotekata: " & sPateka, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
                Return False
            End If

            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' The binder restricts the types the stream may create to those listed in
            ' KonfigBinder. Any other type raises a SerializationException, which the Catch
            ' reports.
            formatter.Binder = New KonfigBinder
            Dim Konf As KonfigManager

            Konf = CType(formatter.Deserialize(fs), KonfigManager)

            htEnumerator = htParam.GetEnumerator()

            affkol = Konf.HashTabela.Keys

            For Each Kljuc In affkol
                Me.DodajVrednost(Kljuc.ToString(), Konf.NajdiVrednost(Kljuc.ToString()))

            Next

            fs.Close()


            retVal = True

        Catch ex As Exception

            MsgBox("Greska: " & ex.Message, MsgBoxStyle.Critical, "CitajBIN")
            retVal = False

        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try

        Return retVal

    End Function
    ''' <summary>
    ''' Serializes the Konf argument rather than this instance. FileMode.Create truncates an
    ''' existing file. Only ArgumentNullException and SerializationException are caught here; other
    ''' exceptions, such as I/O errors, reach the caller.
    ''' </summary>
    Public Function SnimiBIN(ByVal sPateka As String, ByVal Konf As KonfigManager) As Boolean

        If (Not ProveriKreirajDir(sPateka)) Then Return False

        Dim retVal As Boolean = False

        Dim fs As FileStream = Nothing

        Try

            ' Store the object in the stream
            '  with the BinaryFormatter.
            fs = New FileStream(sPateka, FileMode.Create)
            Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

            formatter.Serialize(fs, Konf)

            fs.Close()

            retVal = True

        Catch ex As System.ArgumentNullException
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "SnimiBIN - ArgEx")

        Catch ex As System.Runtime.Serialization.SerializationException
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "SnimiBIN - SerEx")

        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try

        Return retVal

    End Function
    Public ReadOnly Property BrElem() As Integer
        Get
            Return htParam.Count
        End Get
    End Property
    ''' <summary>
    ''' Returns the internal table itself, so changes made through it bypass the trimming and
    ''' replacement rules of DodajVrednost.
    ''' </summary>
    Public ReadOnly Property HashTabela() As Hashtable
        Get
            Return htParam
        End Get
    End Property

    'Dozvoluva samo tipovi sto gi sodrzi konfiguracioniot fajl
    Private NotInheritable Class KonfigBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' The assembly name is ignored, and only the full type name is compared. For example, a
        ''' stream naming System.Collections.ArrayList is rejected.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(KonfigManager).FullName Then Return GetType(KonfigManager)
            If typeName = GetType(Hashtable).FullName Then Return GetType(Hashtable)
            If typeName = GetType(String).FullName Then Return GetType(String)
            Throw New SerializationException("Nedozvolen tip: " & typeName)
        End Function
    End Class

End Class
