Namespace Global.velvovoCore

    ''' <summary>
    ''' Reversible encoding of the user passwords kept in velvovo_ARM_Utilizadores: Encripta gives the
    ''' stored form, Desencripta gives the clear text back. Nothing stays Nothing.
    ''' </summary>
    Public Class HelperCore

        Public Shared Function Encripta(texto As String) As String
            If texto Is Nothing Then Return Nothing
            Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(texto))
        End Function

        Public Shared Function Desencripta(texto As String) As String
            If texto Is Nothing Then Return Nothing
            Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(texto))
        End Function

    End Class

End Namespace
