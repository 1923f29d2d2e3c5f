Imports Microsoft.Win32
Public Class VerzijaFramework

    ''' <summary>
    ''' Index constants passed to GetSystemMetrics.
    ''' </summary>
    Const SM_TABLETPC As Integer = 86
    Const SM_MEDIACENTER As Integer = 87

    Private Declare Auto Function GetSystemMetrics Lib "user32" Alias _
  "GetSystemMetrics" (ByVal value As Integer) As Integer

    Const NET_FX_10_REG_KEY_NAME As String = _
        "Software\Microsoft\.NETFramework\Policy\v1.0"

    ''' <summary>
    ''' A value name under the v1.0 Policy key, read as a string.
    ''' </summary>
    Const NET_FX_10_REG_KEY_VALUE As String = "3705"

    ''' <summary>
    ''' Two component keys hold the 1.0 service pack. The OCM key is read on Tablet PC or Media
    ''' Center editions, and the MSI key elsewhere.
    ''' </summary>
    Const NET_FX_10_SPx_MSI_REG_KEY_NAME As String = _
        "Software\Microsoft\Active Setup\Installed Components\" & _
        "{78705f0d-e8db-4b2d-8193-982bdda15ecd}"

    Const NET_FX_10_SPx_OCM_REG_KEY_NAME As String = _
        "Software\Microsoft\Active Setup\Installed Components\" & _
        "{FDC11A6F-17D1-48f9-9EA3-9051954BAA24}"

    Const NET_FX_10_SPx_REG_KEY_VALUE As String = "Version"

    Const NET_FX_11_REG_KEY_NAME As String = _
        "Software\Microsoft\NET Framework Setup\NDP\v1.1.4322"

    ''' <summary>
    ''' Same path as NET_FX_11_REG_KEY_NAME, so the Install and SP values are read from one key.
    ''' </summary>
    Const NET_FX_11_SPx_REG_KEY_NAME As String = _
        "Software\Microsoft\NET Framework Setup\NDP\v1.1.4322"

    Const NET_FX_11_REG_KEY_VALUE As String = "Install"
    Const NET_FX_11_SPx_REG_KEY_VALUE As String = "SP"


    'FrameWork 1.0 SP3	ImaRevision 6018
    Public Shared Function DaliELosiot_SP_FW1_0_Instaliran() As Boolean

        ' True only when 1.0 is installed and its service pack level is 3 or more. Any exception
        ' gives False.
        Try

            Dim loFramework1_0 As Boolean = IsNetfx10Installed()

            If loFramework1_0 = True Then
                Dim loServicePack As Integer = GetNetfx10SPLevel()

                If loServicePack >= 3 Then
                    Return True
                End If
            End If

        Catch ex As Exception
        End Try

        Return False
    End Function
    ''' <summary>
    ''' Shows one message box for 1.0 and one for 1.1. No return value is set, so callers get
    ''' Nothing.
    ''' </summary>
    Public Shared Function PrikaziVer() As String

        Dim loVerzija As String
        Dim loFW10 As Boolean
        Dim loFW11 As Boolean
        Dim loFW10NivoB1 As Integer = -1
        Dim loFW11NivoB1 As Integer = -1

        loFW10 = IsNetfx10Installed()
        loFW11 = IsNetfx11Installed()

        If loFW10 = True Then
            loFW10NivoB1 = GetNetfx10SPLevel()

            ' A level of 0 and the default -1 both produce the "no service packs" text.
            If loFW10NivoB1 > 0 Then
                loVerzija = String.Format(".NET Framework 1.0 SP{0} is installed.", loFW10NivoB1)
            Else
                loVerzija = ".NET Framework 1.0 is installed with no service packs."
            End If

            MsgBox(loVerzija)
        Else
            MsgBox(".NET Framework 1.0 is not installed.")
        End If

        ' Determine whether .NET Framework 1.1 is installed. 
        If loFW11 = True Then
            loFW11NivoB1 = GetNetfx11SPLevel()

            If (loFW11NivoB1 > 0) Then
                loVerzija = String.Format(".NET Framework 1.1 SP{0} is installed.", loFW11NivoB1)
            Else
                loVerzija = ".NET Framework 1.1 is installed with no service packs."
            End If

            MsgBox(loVerzija)
        Else
            MsgBox(".NET Framework 1.1 is not installed.")
        End If
    End Function

    ''' <summary>
    ''' 1.0 counts as installed when the value named "3705" under Policy\v1.0 is a non-empty string.
    ''' A missing or empty value means not installed.
    ''' </summary>
    Private Shared Function IsNetfx10Installed() As Boolean

        Dim loReturn As Boolean

        ' Open the registry key for the .NET Framework entry.
        Dim keyNet As RegistryKey = _
            Registry.LocalMachine.OpenSubKey(NET_FX_10_REG_KEY_NAME, False)

        ' If the key does not exist, .NET Framework 1.0 is not installed.
        If keyNet Is Nothing Then
            Return False
        End If

        ' Get the key value (build number).
        Dim val As String = CType( _
            keyNet.GetValue(NET_FX_10_REG_KEY_VALUE, ""), String)

        'Release the key
        keyNet.Close()

        ' If the key is not there, return false. Otherwise, return true.
        loReturn = (val.Length > 0)

        Return loReturn

    End Function

    ''' <summary>
    ''' Install must be exactly 1. A missing value defaults to 0, and any number other than 1 also
    ''' means not installed.
    ''' </summary>
    Private Shared Function IsNetfx11Installed() As Boolean

        Dim loReturn As Boolean

        ' Open the registry key for the .NET Framework entry.
        Dim keyNet As RegistryKey = _
            Registry.LocalMachine.OpenSubKey(NET_FX_11_REG_KEY_NAME, False)

        ' If the key does not exist, .NET Framework 1.1 is not installed.
        If keyNet Is Nothing Then
            Return False
        End If

        ' Get the key value (build number).
        Dim val As Integer = CType( _
          keyNet.GetValue(NET_FX_11_REG_KEY_VALUE, 0), Integer)

        'Release the key
        keyNet.Close()

        ' If the key is not there, return false. Otherwise, return true.
        loReturn = (val = 1)

        Return loReturn

    End Function

    ''' <summary>
    ''' Reads the Version value from the Active Setup component key. Example: "1,0,3705,3" splits
    ''' into four parts and returns 3. An empty value or an absent chosen key returns -1.
    ''' </summary>
    Private Shared Function GetNetfx10SPLevel() As Integer

        Dim loKeyFw10 As RegistryKey
        Dim loKeyValue As String = Nothing
        Dim loSPLevel As Integer = -1

        ' Given the operating system is Windows Tablet Edition or Media 
        ' Center Edition, we need to open a different registry key to 
        ' correctly detect the service pack level.
        If IsCurrentOSTabletMedCenter() = True Then
            loKeyFw10 = Registry.LocalMachine.OpenSubKey(NET_FX_10_SPx_OCM_REG_KEY_NAME, False)
        Else
            loKeyFw10 = Registry.LocalMachine.OpenSubKey(NET_FX_10_SPx_MSI_REG_KEY_NAME, False)
        End If

        If loKeyFw10 Is Nothing Then
            Return loSPLevel
        End If

        ' Get the key value (build number).
        Dim loValue As String = CType( _
           loKeyFw10.GetValue(NET_FX_10_SPx_REG_KEY_VALUE, ""), String)

        'Release the key
        loKeyFw10.Close()

        ' The key value for the service pack installed can have the format 
        ' "1,0,xxxx,yy." If the key value is of this format, this routine 
        ' returns the value of "yy".
        If (loValue.Length > 0) Then
            Dim loValueArr() As String
            loValueArr = Split(loValue, ",")

            ' Exactly four comma-separated parts are required; "1,0,3705" yields -1. A non-numeric
            ' fourth part makes the conversion throw.
            If loValueArr.Length = 4 Then
                Return CType(loValueArr(3), Integer)
            End If
        End If

        Return loSPLevel

    End Function

    ''' <summary>
    ''' Assumes the NDP\v1.1.4322 key exists, as PrikaziVer confirms through IsNetfx11Installed
    ''' before calling. If the key is absent, the GetValue call throws.
    ''' </summary>
    Private Shared Function GetNetfx11SPLevel() As Integer

        ' The service pack level for .NET Framework 1.1 is stored as a
        ' Dword in the registry key.
        Dim loKeyFw11 As RegistryKey
        loKeyFw11 = Registry.LocalMachine.OpenSubKey(NET_FX_11_SPx_REG_KEY_NAME, False)

        ' Get the value in the SP key value (the service pack level). The value will 
        ' default to -1 if the key does not exist to allow for future versions where 
        ' the value could be 0.
        Dim loValue As Integer = CType( _
            loKeyFw11.GetValue(NET_FX_11_SPx_REG_KEY_VALUE, -1), Integer)

        'Release the key
        loKeyFw11.Close()

        ' Return the service pack level found.
        Return loValue

    End Function

    ''' <summary>
    ''' GetSystemMetrics returns 0 for both indexes on editions that are neither Tablet PC nor Media
    ''' Center. A nonzero result from either one returns True.
    ''' </summary>
    Private Shared Function IsCurrentOSTabletMedCenter() As Boolean

        ' Used to determine whether the current operating system should
        ' be treated like a Tablet OS/Media Center OS. Unfortunately, the
        ' shared GetSystemInfo call does not seem to work on Windows 5.1 or 
        ' XP 64-bit edition, so this function always returns false for XP
        ' 64-bit (which is ok because the 1.0 SP level was pre-Tablet, and
        ' the 1.1 SP level was post-Tablet).
        If (GetSystemMetrics(SM_TABLETPC) = 0) Then
            If (GetSystemMetrics(SM_MEDIACENTER) = 0) Then
                Return False
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Compares against Environment.Version, the runtime running this process, not what is
    ''' installed. kojaVerzija must equal the major part. podVerzija must equal the minor part, or
    ''' be negative to accept any minor. Example: with version 4.0.30319, (4, 0) and (4, -1) give
    ''' True and (4, 5) gives False.
    ''' </summary>
    Public Shared Function ProveriVerFramework(ByVal kojaVerzija As Integer, ByVal podVerzija As Integer) As Boolean

        Dim loMajor As Integer = -1
        Dim loMinor As Integer = -1
        Dim loVerziijaFramewok As Boolean = False

        loMajor = System.Environment.Version.Major
        loMinor = System.Environment.Version.Minor


        If (loMajor <> -1) Or (loMinor <> -1) Then

            ' A major of 0 is never matched, so kojaVerzija 0 always yields False.
            If loMajor > 0 And kojaVerzija = loMajor Then
                loVerziijaFramewok = True
            End If


            If loVerziijaFramewok = True Then

                If podVerzija >= 0 Then
                    If loMinor = podVerzija Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return loVerziijaFramewok
                End If

            End If

            Return loVerziijaFramewok

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Stores all four parts of Environment.Version in TekProm, then maps the exact combination to
    ''' a NetFramework value and its name as text. Returns True whenever no exception occurs,
    ''' including when the result is Nepoznat.
    ''' </summary>
    Public Shared Function NajdiZapametiVerFramework() As Boolean

        Try

            TekProm.FWorkMajor = System.Environment.Version.Major
            TekProm.FWorkMinor = System.Environment.Version.Minor
            TekProm.FWorkBuild = System.Environment.Version.Build
            TekProm.FWorkRevision = System.Environment.Version.Revision

            ' Every test requires its own exact major, minor, build and revision. At most one
            ' branch can match, so reordering the branches does not change the result.
            If Dali_e_FWork_1_0() Then
                TekProm.kojFrameWork = NetFramework.Net1_0
                TekProm.kojFrameWorkS = "NetFramework.Net1_0"
            ElseIf Dali_e_FWork_1_0_SP1() Then
                TekProm.kojFrameWork = NetFramework.Net1_0_SP1
                TekProm.kojFrameWorkS = "NetFramework.Net1_0_SP1"
            ElseIf Dali_e_FWork_1_0_SP2() Then
                TekProm.kojFrameWork = NetFramework.Net1_0_SP2
                TekProm.kojFrameWorkS = "NetFramework.Net1_0_SP2"
            ElseIf Dali_e_FWork_1_0_SP3() Then
                TekProm.kojFrameWork = NetFramework.Net1_0_SP3
                TekProm.kojFrameWorkS = "NetFramework.Net1_0_SP3"

            ElseIf Dali_e_FWork_1_1() Then
                TekProm.kojFrameWork = NetFramework.Net1_1
                TekProm.kojFrameWorkS = "NetFramework.Net1_1"
            ElseIf Dali_e_FWork_1_1_SP1() Then
                TekProm.kojFrameWork = NetFramework.Net1_1_SP1
                TekProm.kojFrameWorkS = "NetFramework.Net1_1_SP1"

            ElseIf Dali_e_FWork_3_0() Then
                TekProm.kojFrameWork = NetFramework.Net3_0
                TekProm.kojFrameWorkS = "NetFramework.Net3_0"
            ElseIf Dali_e_FWork_3_0_SP1() Then
                TekProm.kojFrameWork = NetFramework.Net3_0_SP1
                TekProm.kojFrameWorkS = "NetFramework.Net3_0_SP1"
            ElseIf Dali_e_FWork_3_0_SP2() Then
                TekProm.kojFrameWork = NetFramework.Net3_0_SP2
                TekProm.kojFrameWorkS = "NetFramework.Net3_0_SP2"
            ElseIf Dali_e_FWork_3_5() Then
                TekProm.kojFrameWork = NetFramework.Net3_5
                TekProm.kojFrameWorkS = "NetFramework.Net3_5"
            ElseIf Dali_e_FWork_3_5_SP1() Then
                TekProm.kojFrameWork = NetFramework.Net3_5_SP1
                TekProm.kojFrameWorkS = "NetFramework.Net3_5_SP1"
            ElseIf Dali_e_FWork_2_0() Then
                TekProm.kojFrameWork = NetFramework.Net2_0
                TekProm.kojFrameWorkS = "NetFramework.Net2_0"
            ElseIf Dali_e_FWork_2_0_SP1() Then
                TekProm.kojFrameWork = NetFramework.Net2_0_SP1
                TekProm.kojFrameWorkS = "NetFramework.Net2_0_SP1"
            ElseIf Dali_e_FWork_2_0_SP2() Then
                TekProm.kojFrameWork = NetFramework.Net2_0_SP2
                TekProm.kojFrameWorkS = "NetFramework.Net2_0_SP2"
            ElseIf Dali_e_FWork_4_0() Then
                TekProm.kojFrameWork = NetFramework.Net4_0
                TekProm.kojFrameWorkS = "NetFramework.Net4_0"
            Else
                TekProm.kojFrameWork = NetFramework.Nepoznat
                TekProm.kojFrameWorkS = "NetFramework.Nepoznat"
            End If

            Return True

        Catch ex As Exception

            MsgBox("VERZIJA FRAMEWORK ERR " + ex.Message)
        End Try

        Return False
    End Function

    '       FrameWork 1.0 Osnovna	Nema SP-ovi		ImaRevision 3705
    Public Shared Function Dali_e_FWork_1_0() As Boolean
        If TekProm.FWorkMajor = 1 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 3705 And TekProm.FWorkRevision = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    '       FrameWork 1.0 SP(Service pack 1)	ImaRevision 3705 sp1
    Public Shared Function Dali_e_FWork_1_0_SP1() As Boolean
        ' Revisions 0, 209, 288 and 6018 of build 3705 separate the base release from SP1, SP2 and
        ' SP3.
        If TekProm.FWorkMajor = 1 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 3705 And TekProm.FWorkRevision = 209 Then
            Return True
        Else
            Return False
        End If

    End Function
    '       FrameWork 1.0 SP(Service pack 2)	ImaRevision 3705 sp2
    Public Shared Function Dali_e_FWork_1_0_SP2() As Boolean
        If TekProm.FWorkMajor = 1 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 3705 And TekProm.FWorkRevision = 288 Then
            Return True
        Else
            Return False
        End If

    End Function
    '       FrameWork 1.0 SP(Service pack 3)	ImaRevision 6018 sp3
    Public Shared Function Dali_e_FWork_1_0_SP3() As Boolean
        ' 1.0 SP3 is recognized only as build 3705 with revision 6018.
        If TekProm.FWorkMajor = 1 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 3705 And TekProm.FWorkRevision = 6018 Then
            Return True
        Else
            Return False
        End If

    End Function

    '  FrameWork 1.1 Primary Release 	      Build 4322.573   ImaRevision 
    Public Shared Function Dali_e_FWork_1_1() As Boolean
        If TekProm.FWorkMajor = 1 And TekProm.FWorkMinor = 1 And TekProm.FWorkBuild = 4322 And TekProm.FWorkRevision = 573 Then
            Return True
        Else
            Return False
        End If

    End Function
    '  FrameWork 1.1 Service Pack 1 	General Distribution Release (GDR) 	Build 4322.2032   ImaRevision 2032
    '  FrameWork 1.1 Service Pack 1 	Security Update for the .NET Framework 1.1 SP1 Build 4322.2300   ImaRevision 2300

    Public Shared Function Dali_e_FWork_1_1_SP1() As Boolean
        ' Either listed revision counts as 1.1 SP1.
        If TekProm.FWorkMajor = 1 And TekProm.FWorkMinor = 1 And TekProm.FWorkBuild = 4322 And (TekProm.FWorkRevision = 2032 Or TekProm.FWorkRevision = 2300) Then
            Return True
        Else
            Return False
        End If

    End Function

    '  FrameWork 2.0 Primary Release          Build 50727.42   ImaRevision 42
    '  FrameWork 2.0 Primary Release Updated  Build 50727.312  ImaRevision 312
    Public Shared Function Dali_e_FWork_2_0() As Boolean
        ' Revisions 42 and 312 are both treated as 2.0 without a service pack.
        If TekProm.FWorkMajor = 2 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 50727 And (TekProm.FWorkRevision = 42 Or TekProm.FWorkRevision = 312) Then
            Return True
        Else
            Return False
        End If

    End Function
    '  FrameWork 2.0 Service Pack 1                   Build 50727.1433  ImaRevision 1433
    Public Shared Function Dali_e_FWork_2_0_SP1() As Boolean
        If TekProm.FWorkMajor = 2 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 50727 And TekProm.FWorkRevision = 1433 Then
            Return True
        Else
            Return False
        End If

    End Function
    '  FrameWork 2.0 Service Pack 2           Build 50727.3053  ImaRevision 3053
    '  FrameWork 2.0 Service Pack 2 	Updated Build 50727.4016  ImaRevision 4016
    '  Security Update for the .NET Framework 2.0 SP2 	Build 50727.4927  ImaRevision 4927
    '  Security Update for the .NET Framework 2.0 SP2 	Build 50727.4961  ImaRevision 4961
    '  Security Update for the .NET Framework 2.0 SP2 	Build 50727.5448  ImaRevision 5448

    Public Shared Function Dali_e_FWork_2_0_SP2() As Boolean
        ' Any of these five revisions counts as 2.0 SP2. A revision not listed here matches no 2.0
        ' test.
        If TekProm.FWorkMajor = 2 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 50727 And (TekProm.FWorkRevision = 3053 Or TekProm.FWorkRevision = 4016 Or TekProm.FWorkRevision = 4927 Or TekProm.FWorkRevision = 4961 Or TekProm.FWorkRevision = 5448) Then
            Return True
        Else
            Return False
        End If

    End Function

    '  FrameWork 3.0 Primary Release 	Build 4506.30   ImaRevision 30
    Public Shared Function Dali_e_FWork_3_0() As Boolean
        If TekProm.FWorkMajor = 3 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 4506 And TekProm.FWorkRevision = 30 Then
            Return True
        Else
            Return False
        End If

    End Function
    '  FrameWork 3.0 Service Pack 1                    Build 4506.648   ImaRevision 648 
    Public Shared Function Dali_e_FWork_3_0_SP1() As Boolean
        If TekProm.FWorkMajor = 3 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 4506 And TekProm.FWorkRevision = 648 Then
            Return True
        Else
            Return False
        End If

    End Function
    '  FrameWork 3.0 Service Pack 2            Build 4506.2123   ImaRevision 2123
    Public Shared Function Dali_e_FWork_3_0_SP2() As Boolean
        If TekProm.FWorkMajor = 3 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 4506 And TekProm.FWorkRevision = 2123 Then
            Return True
        Else
            Return False
        End If

    End Function

    '  FrameWork 3.5 Primary Release	Build 21022.08  ImaRevision 8 

    Public Shared Function Dali_e_FWork_3_5() As Boolean
        If TekProm.FWorkMajor = 3 And TekProm.FWorkMinor = 5 And TekProm.FWorkBuild = 21022 And TekProm.FWorkRevision = 8 Then
            Return True
        Else
            Return False
        End If

    End Function
    '  FrameWork 3.5 SP1 (build 30729.1)	Build 30729.1    ImaRevision 1 
    '  FrameWork 3.5 SP1 (build 30729.4926)		        Build 30729.4926 ImaRevision 4926
    Public Shared Function Dali_e_FWork_3_5_SP1() As Boolean
        If TekProm.FWorkMajor = 3 And TekProm.FWorkMinor = 5 And TekProm.FWorkBuild = 30729 And (TekProm.FWorkRevision = 1 Or TekProm.FWorkRevision = 4926) Then
            Return True
        Else
            Return False
        End If

    End Function

    '  FrameWork 4.0 	30319.01

    Public Shared Function Dali_e_FWork_4_0() As Boolean
        ' Only revision 1 of build 30319 counts; other revisions of the same build do not.
        If TekProm.FWorkMajor = 4 And TekProm.FWorkMinor = 0 And TekProm.FWorkBuild = 30319 And TekProm.FWorkRevision = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
