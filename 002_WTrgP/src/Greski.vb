Option Strict Off
Option Explicit On

''' <summary>
''' Error holder that the Baza* classes fill: VoRed, Podigni and Zacuvaj take it ByRef and write the
''' message for the user into Poraka, and an exception caught while reading sets ImaException. It is
''' a structure, so a plain Dim gives an empty holder that needs no New, and a copy passed ByVal
''' leaves the caller's one unchanged.
''' </summary>
Public Structure Greski

    ''' <summary>
    ''' Return value of a stored procedure that finished without error, as compared with the
    ''' @Greska return parameter.
    ''' </summary>
    Public Const NemaGreska As Integer = 0

    ''' <summary>
    ''' Message for the user; Nothing or "" means no error was reported.
    ''' </summary>
    Public Poraka As String

    ''' <summary>
    ''' True when the work stopped on an exception rather than on a checked condition.
    ''' </summary>
    Public ImaException As Boolean

End Structure
