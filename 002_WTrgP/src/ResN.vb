''' <summary>
''' Resource manager whose GetStrRob returns an empty string, never Nothing, when a key is missing
''' or the lookup throws.
''' </summary>
Public Class ResN : Inherits Resources.ResourceManager

    Public Sub New(ByVal basename As String, ByVal assembly_ot As System.Reflection.Assembly)
        MyBase.New(basename, assembly_ot)
    End Sub

    Public Function GetStrRob(ByVal Kod As String) As String

        Try

            Dim mm As String = GetString(Kod)

            If mm Is Nothing Then Return ""

            Return mm
        Catch ex As Exception
        End Try

        Return ""

    End Function

End Class
