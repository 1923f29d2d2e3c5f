' Sends one e-mail through System.Web.Mail's SmtpMail and then records it with the sp_ZacuvajEMail
' stored procedure. Callers set the shared Sifra and Opis properties, then call PustiMail.
' PustiMail checks the local SMTP service and the addresses, copies the trimmed values into shared
' fields, sends, and only after a successful send calls VnesiMail. VnesiMail reads those shared
' fields instead of taking parameters. All state is Shared, so concurrent sends would overwrite
' each other's logged values.
Imports System
Imports System.IO
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.ServiceProcess
Public Class IBMail

    ''' <summary>
    ''' Never cleared by the code shown, so a Sifra or Opis set for one send is logged again with
    ''' every later send until it is changed.
    ''' </summary>
    Private Shared bSifra As String
    Public Shared Property Sifra() As String
        Get
            Return bSifra
        End Get
        Set(ByVal Value As String)
            If Value = bSifra Then Return
            bSifra = Value
        End Set
    End Property

    Private Shared bOpis As String
    Public Shared Property Opis() As String
        Get
            Return bOpis
        End Get
        Set(ByVal Value As String)
            If Value = bOpis Then Return
            bOpis = Value
        End Set
    End Property


    Private Shared bEmailOd As String
    Private Shared bEmailZa As String
    Private Shared bCc As String
    Private Shared bBcc As String
    Private Shared bSubj As String
    Private Shared bBody As String
    ''' <summary>
    ''' Rebuilt on each PustiMail call (reset to "" and then appended per attachment), so a value
    ''' assigned through FilesAttach is replaced before VnesiMail logs it.
    ''' </summary>
    Private Shared bAttach As String
    Public Shared Property FilesAttach() As String
        Get
            Return bAttach
        End Get
        Set(ByVal Value As String)
            If Value = bAttach Then Return
            bAttach = Value
        End Set
    End Property

    Structure EMails
        Public Sifra As String
        Public Opis As String
        Public EMailAdr As String
    End Structure

    Public Shared Function PustiMail(ByVal mailFrom As String, ByVal mailTo As String, ByVal mailCC As String, _
                              ByVal mailBCC As String, ByVal mailSubject As String, ByVal mailBody As String, _
                              ByVal arlAttachments As ArrayList, ByVal PorZaSekojMail As DaNe) As Boolean

        Dim bPratenMail As Boolean = False

        mailTo = Replace(mailTo, ",", ";")
        mailCC = ObjVoStr(Replace(mailCC, ",", ";"))
        mailBCC = ObjVoStr(Replace(mailBCC, ",", ";"))

        If ProveriMailService() = False Then Return False
        If ValidateEmailAddress(mailFrom) = False Then Return False
        If ValidateEmailAddress(mailTo) = False Then Return False
        If mailCC Is Nothing = False Then
            If mailCC <> "" Then
                If ValidateEmailAddress(mailCC) = False Then Return False
            End If
        End If
        If mailBCC Is Nothing = False Then
            If mailBCC <> "" Then
                If ValidateEmailAddress(mailBCC) = False Then Return False
            End If
        End If


        ' These copies must be made before Send, because VnesiMail runs right after it and has no
        ' other source for the logged values.
        bEmailOd = mailFrom.Trim
        bEmailZa = mailTo.Trim
        bCc = mailCC.Trim
        bBcc = mailBCC.Trim
        bSubj = mailSubject.Trim
        bBody = mailBody.Trim
        bAttach = ""

        Dim objMail As New MailMessage()
        With objMail
            .From = mailFrom.Trim
            .To = mailTo.Trim
            .Cc = mailCC.Trim
            .Bcc = mailBCC.Trim
            .Subject = mailSubject.Trim
            .Body = mailBody.Trim
            If IsNothing(arlAttachments) = False Then
                ' Each item goes to the message unchanged. For the log, a MailAttachment
                ' contributes its Filename and any other item contributes its ObjVoStr text.
                For Each oItem As Object In arlAttachments
                    .Attachments.Add(oItem)
                    ' Each name ends with ";" as PodgEMail builds FilesAttach: "C:\a.doc;C:\b.xls;".
                    If TypeOf oItem Is MailAttachment Then
                        bAttach &= CType(oItem, MailAttachment).Filename & ";"
                    Else
                        bAttach &= ObjVoStr(oItem) & ";"
                    End If
                Next
            End If
        End With

        Dim SmtpServer As String = ""

        ' When the file is absent, SmtpServer stays empty. SmtpMail then uses the local SMTP
        ' service, which ProveriMailService tried to start.
        If System.IO.File.Exists("C:\ib\wtrg\Data\EMail.xml") = True Then
            SmtpServer = ObjVoStr(ZemiOdXML("C:\ib\wtrg\Data\", "EMail.xml", "SMTP"))
        End If

        SmtpMail.SmtpServer = SmtpServer

        ' VnesiMail catches its own exceptions, so a logging failure shows a message but does not
        ' turn a sent mail into False. The success message appears only when PorZaSekojMail is
        ' DaNe.Da.
        Try
            SmtpMail.Send(objMail)
            VnesiMail()
            If PorZaSekojMail = DaNe.Da Then Msg.Por("UspesenMail")
            bPratenMail = True
        Catch Ex As Exception
            bPratenMail = False
            MessageBox.Show(Ex.Message, "E-Mail", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try

        Return bPratenMail
    End Function 'PustiMail

    Public Shared Function ValidateEmailAddress(ByVal eMailAdd As String) As Boolean
        If eMailAdd Is Nothing Then
            Msg.Por("VnValidMail")
            Return False
        End If
        If eMailAdd.Length = 0 Then
            Msg.Por("VnValidMail")
            Return False
        End If


        Dim i As Integer = 0
        Dim j As Integer = 0

        Dim cMailArray As String()
        cMailArray = Split(eMailAdd, ";")
        j = UBound(cMailArray)

        For i = 0 To j
            If cMailArray(i).IndexOf(".") = -1 OrElse cMailArray(i).IndexOf("@") = -1 Then
                Msg.Por("VnValidMail", cMailArray(i))
                Return False
            End If
        Next i

        Return True
    End Function 'ValidateEmailAddress

    ''' <summary>
    ''' Returns False only when an attempt to start the service throws. If no service named smtpsvc
    ''' (case-insensitive) exists, it returns True. Start is requested but not waited on, so the
    ''' service may still be starting when Send runs.
    ''' </summary>
    Private Shared Function ProveriMailService() As Boolean
        Dim oService As ServiceController
        Dim aServices As ServiceController() = ServiceController.GetServices
        Dim bMailService As Boolean = False
        Dim bStartService As Boolean

        For Each oService In aServices
            If oService.ServiceName.ToLower = "smtpsvc" Then
                bMailService = True
                Exit For
            End If
        Next

        ' AndAlso keeps oService from being read when no match was found; in that case the
        ' variable holds the last service enumerated, or Nothing.
        If bMailService AndAlso oService.Status <> ServiceControllerStatus.Running Then
            Try
                oService.Start()
            Catch
                Return False
            End Try
        End If

        Return True

    End Function 'ProveriMailService

    Private Shared Function VnesiMail() As Boolean
        Dim cmdPodd As New SqlCommand
        Dim cmdText As String = "sp_ZacuvajEMail"

        Try

            With cmdPodd
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdText
                .Connection = cn
                .Parameters.Clear()
                ' In VB, a Nothing string compares equal to "", so both unset and empty fields are
                ' stored as DBNull.
                .Parameters.Add(New SqlParameter("@Sifra", IIf(bSifra = "", DBNull.Value, bSifra)))
                .Parameters.Add(New SqlParameter("@Opis", IIf(bOpis = "", DBNull.Value, bOpis)))
                .Parameters.Add(New SqlParameter("@EMail_Od", IIf(bEmailOd = "", DBNull.Value, bEmailOd)))
                .Parameters.Add(New SqlParameter("@EMail_Za", IIf(bEmailZa = "", DBNull.Value, bEmailZa)))
                .Parameters.Add(New SqlParameter("@Cc", IIf(bCc = "", DBNull.Value, bCc)))
                .Parameters.Add(New SqlParameter("@Bcc", IIf(bBcc = "", DBNull.Value, bBcc)))
                ' Subject and Body are declared NVarChar explicitly; the other parameters take
                ' their type from the value passed.
                .Parameters.Add(New SqlParameter("@Subject", SqlDbType.NVarChar)).Value = IIf(bSubj = "", DBNull.Value, bSubj)
                .Parameters.Add(New SqlParameter("@Body", SqlDbType.NVarChar)).Value = IIf(bBody = "", DBNull.Value, bBody)
                .Parameters.Add(New SqlParameter("@Attachment", IIf(bAttach = "", DBNull.Value, bAttach)))
                ' Records the local time of logging, which falls just after the send.
                .Parameters.Add(New SqlParameter("@Datum", Date.Now))
                .ExecuteNonQuery()
            End With

        Catch Ex As Exception
            VnesiMail = False
            MessageBox.Show(Ex.GetBaseException().ToString & " " & Ex.Message)
        End Try

    End Function 'VnesiMail

End Class
