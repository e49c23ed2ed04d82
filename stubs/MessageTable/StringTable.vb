' Stand-in for the obfuscator's hidden string table (MessageTable.StringTable). It holds no
' strings and decodes nothing: GetString answers a neutral placeholder that names the id, and
' CheckFlag answers so that the code's own path runs.
Namespace MessageTable

    Public NotInheritable Class StringTable

        Public Shared Function GetString(id As Integer) As String
            Return "MessageTable." & id.ToString()
        End Function

        ' 16 is read as "skip client initialisation" and 28 as "run the client thread".
        Public Shared Function CheckFlag(id As Integer) As Boolean
            Return id = 28
        End Function

    End Class

End Namespace
