' Dials and hangs up a named dial-up connection through the wininet API, keeping the resulting
' connection handle in Konekcijata. Zavrti reuses the stored handle when the registry reports a
' live remote-access connection; otherwise it hangs the old handle up before dialing again.
' Prekini releases the handle and sets it back to 0, and ImaAktivnaKonekcija only reports whether
' a handle is stored. ImaEksternaKonekcija is a plain flag kept alongside this state and is not
' used by the dialing code here.
Imports System.Runtime.InteropServices

Public Class Biraj

    Private Declare Function InternetDial Lib "wininet.dll" _
        Alias "InternetDial" (ByVal hWnd As Integer, ByVal sConnectoid As String, _
        ByVal dwFlags As Integer, ByRef lpdwConnection As Integer, _
        ByVal dwReserved As Integer) As Integer
    Private Declare Function InternetHangUp Lib "wininet.dll" _
        (ByVal dwConnection As Integer, _
        ByVal dwReserved As Integer) As Integer
    Private Declare Function RegOpenKey Lib "advapi32.dll" _
        Alias "RegOpenKeyA" (ByVal hKey As Integer, _
        ByVal sSubKey As String, ByRef p2 As Integer) As Integer
    Private Declare Function RegQueryValueEx Lib "advapi32.dll" _
        Alias "RegQueryValueExA" (ByVal hKey As Integer, _
        ByVal sKeyValue As String, ByVal lpReserved As Integer, _
        ByRef lpType As Integer, ByRef lpData As Integer, _
        ByRef nSizeData As Integer) As Integer
    Private Declare Function RegCloseKey Lib "advapi32.dll" _
        (ByVal hKey As Integer) As Long

    Enum KonekcijaStatus As Integer
        SePovrzav = 0
        VekePovrzan = 1
        NeSePovrzav = 2
    End Enum

    Private Const INTERNET_AUTODIAL_FORCE_UNATTENDED As Integer = 2
    Private Const ERROR_SUCCESS As Integer = 0
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002

    Private bImaEksternaKonekcija As Boolean = False
    Private Konekcijata As Integer = 0

    Sub New()

    End Sub

    Public Function Zavrti(ByVal hWnd As Integer, _
                           ByVal ImeKonekcija As String) As KonekcijaStatus
        Dim lRet As Integer = 0

        Try
            ' A stored handle is not trusted on its own; the registry check decides whether it can
            ' be reused or must be hung up first.
            If Konekcijata <> 0 Then
                If ProveriAktivnaKonekcija() = True Then
                    Return KonekcijaStatus.VekePovrzan
                End If
                Prekini()
            End If

            ' The unattended flag dials without prompting, and a successful dial writes the new
            ' handle into Konekcijata through the ByRef argument.
            lRet = InternetDial(hWnd, ImeKonekcija, INTERNET_AUTODIAL_FORCE_UNATTENDED, Konekcijata, 0)

            If lRet = ERROR_SUCCESS Then
                Return KonekcijaStatus.SePovrzav
            End If

        Catch ex As Exception
        End Try

        ' Any failure, whether a nonzero return or an exception, leaves the handle at 0, so
        ' ImaAktivnaKonekcija reports false afterwards.
        Konekcijata = Nothing
        Return KonekcijaStatus.NeSePovrzav
    End Function

    Public Sub Prekini()

        Dim lRet As Integer
        lRet = 0

        ' With no stored handle there is nothing to hang up.
        If Konekcijata = 0 Then Exit Sub

        Try
            lRet = InternetHangUp(Konekcijata, 0)
        Catch ex As Exception
            lRet = -1
        End Try

        ' The handle is cleared whether or not the hang-up succeeded.
        Konekcijata = Nothing
    End Sub

    Public ReadOnly Property ImaAktivnaKonekcija() As Boolean
        Get
            ' Nothing for an Integer is 0, so this only tests whether a handle is stored, not
            ' whether the line is still up.
            If Konekcijata <> Nothing Then Return True

            Return False
        End Get
    End Property

    Public Property ImaEksternaKonekcija() As Boolean
        Get
            Return bImaEksternaKonekcija
        End Get
        Set(ByVal Value As Boolean)
            bImaEksternaKonekcija = Value
        End Set
    End Property

    Private Function ProveriAktivnaKonekcija() As Boolean
        Dim lRet As Integer
        Dim Konekcija As Integer
        Dim hKey As Integer
        Dim VrednostTipPodatoci As Integer
        Dim VrednostGolemina As Integer
        Dim AktivnaVrednost As Integer

        lRet = 0
        hKey = 0
        VrednostTipPodatoci = Nothing
        VrednostGolemina = Nothing
        ProveriAktivnaKonekcija = False

        ' Reads the "Remote Connection" value under the RemoteAccess service key in
        ' HKEY_LOCAL_MACHINE; a missing key or value makes the result false.
        lRet = RegOpenKey(HKEY_LOCAL_MACHINE, "System\CurrentControlSet\Services\" & _
                          "RemoteAccess", hKey)

        If lRet = ERROR_SUCCESS Then
            AktivnaVrednost = Nothing
            ' Len of an Integer is 4, so the query accepts a 4-byte value written straight into
            ' AktivnaVrednost.
            VrednostGolemina = Len(AktivnaVrednost)
            lRet = RegQueryValueEx(hKey, "Remote Connection", 0, _
                                   VrednostTipPodatoci, AktivnaVrednost, VrednostGolemina)

            If lRet = ERROR_SUCCESS Then
                ' Any nonzero value counts as an active connection.
                ProveriAktivnaKonekcija = (AktivnaVrednost <> Nothing)
            End If

            ' The key is closed only on the path where it was opened.
            RegCloseKey(hKey)
        End If

    End Function

End Class
