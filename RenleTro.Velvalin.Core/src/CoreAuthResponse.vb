' Carries the outcome of an authentication request as a data contract. It holds either an error
' code and message passed to the base CoreMessage constructor, or an auth token with a station
' type and name. ToString chooses between these two forms by IsError and also supplies the
' debugger display.
Imports System.Diagnostics
Imports System.Runtime.Serialization

<Serializable, CLSCompliant(False)>
<DataContract> <DebuggerDisplay("{ToString(),nq}")>
Public Class CoreAuthResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal AuthToken As String, ByVal StationType As String, ByVal Name As String)
        MyBase.New()
        Me.AuthToken = AuthToken
        Me.StationType = StationType
        Me.Name = Name
    End Sub

    Public Overrides Function ToString() As String
        If IsError Then
            Return String.Format("Error given: {0}{1}", ErrCode, ErrMsg)
        End If

        ' The three labeled parts are joined with no separator between them.
        Return String.Format("AuthToken:{0}" &
                             "Station Type:{1}" &
                             "Station Name:{2}", AuthToken, StationType, Name)
    End Function

    <DataMember(IsRequired:=True, Order:=0)> Public AuthToken As String
    <DataMember(IsRequired:=True, Order:=1)> Public StationType As String
    <DataMember(IsRequired:=True, Order:=2)> Public Name As String

End Class
