Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Runtime.Serialization

''' <summary>
''' Carries an auth token and an optional list of FGItemCode entries as a data-contract response
''' built on CoreMessage. The error constructor hands its code and message to the base and leaves
''' both members Nothing.
''' </summary>
<Serializable, CLSCompliant(False)>
<DataContract> <DebuggerDisplay("{ToString(),nq}")>
Public Class CoreFGItemCodeLogResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal AuthToken As String, pFGItemCodeList As List(Of FGItemCode))
        MyBase.New()
        Me.AuthToken = AuthToken
        Me.FGItemCodeList = pFGItemCodeList
    End Sub

    ''' <summary>
    ''' Required at order 0, yet the default and error constructors leave it Nothing, so it is then
    ''' written as nil.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)> Public AuthToken As String
    <DataMember(IsRequired:=False, Order:=1)> Public FGItemCodeList As List(Of FGItemCode)

End Class

<Serializable, DataContract>
Public Class FGItemCode

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ItemCode As String)
        MyBase.New()
        Me.ItemCode = ItemCode
    End Sub

    <DataMember(IsRequired:=True, Order:=0)> Public Property ItemCode As String
End Class
