' Declares an assembly-scoped class that has no members or behavior.
Imports System.Xml.Serialization

Friend Class ILLicenseModule
End Class
