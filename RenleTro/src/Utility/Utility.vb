Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Namespace Utility

    Public NotInheritable Class Misc

        ''' <summary>
        ''' Replaces every character that is not allowed in a file name, e.g. "A/B" with "_" gives
        ''' "A_B".
        ''' </summary>
        Public Shared Function RemoveIllegalCharsInFileName(FileName As String, Replacement As String) As String
            Dim sb As New StringBuilder
            For Each c As Char In If(FileName, "")
                If Path.GetInvalidFileNameChars().Contains(c) OrElse c = "\"c OrElse c = ":"c Then sb.Append(Replacement) Else sb.Append(c)
            Next
            Return sb.ToString()
        End Function

    End Class

    Public NotInheritable Class Security

        ''' <summary>
        ''' The SHA-256 of the UTF-8 text, as lower-case hex.
        ''' </summary>
        Public Shared Function EncryptStringSHA256(Text As String) As String
            Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(If(Text, "")))
                Return String.Concat(hash.Select(Function(b) b.ToString("x2")))
            End Using
        End Function

    End Class

    ''' <summary>
    ''' XML without declaration or namespaces, as the scanner commands are written.
    ''' </summary>
    Public NotInheritable Class XmlHelper

        Public Shared Function XmlSerialize(Of T)(Obj As T) As String
            Dim ns As New XmlSerializerNamespaces()
            ns.Add("", "")
            Dim settings As New XmlWriterSettings With {.OmitXmlDeclaration = True}
            Using sw As New StringWriter()
                Using xw As XmlWriter = XmlWriter.Create(sw, settings)
                    Call New XmlSerializer(GetType(T)).Serialize(xw, Obj, ns)
                End Using
                Return sw.ToString()
            End Using
        End Function

        Public Shared Function XmlDeserialize(Of T)(Xml As String) As T
            Using sr As New StringReader(Xml)
                Return CType(New XmlSerializer(GetType(T)).Deserialize(sr), T)
            End Using
        End Function

    End Class

End Namespace
