' Holds the name and open or closed condition of a named service, with an error message, for
' reporting across a data contract.
Imports System.Runtime.Serialization

<Serializable>
<DataContract()>
Public Class ServiceStatus

    Public Enum ServiceState

        UnKnown

        Open

        Closed


    End Enum

    <DataMember()>
    Public ServiceName As String
    <DataMember()>
    Public IsOpen As Boolean
    <DataMember()>
    Public state As ServiceState
    <DataMember()>
    Public ErrMsg As String

    Public Sub New()

    End Sub

    Public Sub New(ServiceName As String, IsOpen As Boolean, ErrMsg As String)

        Me.ServiceName = ServiceName
        Me.IsOpen = IsOpen
        Me.ErrMsg = ErrMsg

    End Sub

    ''' <summary>
    ''' Updates IsOpen and ErrMsg together. Neither this method nor the constructors assign the
    ''' state field, which stays at UnKnown unless set directly.
    ''' </summary>
    Public Sub SetState(IsOpen As Boolean, ErrMsg As String)

        Me.IsOpen = IsOpen
        Me.ErrMsg = ErrMsg

    End Sub

End Class
