' Carries the answer to a label lookup as a data contract. It holds an auth token, the label
' number and a list of VelvalinFGDetails rows, or an error code and message through the base
' constructor. Each row keeps four text values and formats them on one line for display.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Runtime.Serialization

<Serializable, CLSCompliant(False)>
<DataContract> <DebuggerDisplay("{ToString(),nq}")>
Public Class CoreFGDetailsLogResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' This constructor leaves VelvalinFGDetailList as Nothing, so the list must be assigned
    ''' separately.
    ''' </summary>
    Public Sub New(ByVal AuthToken As String, ByVal LabelNum As String)
        MyBase.New()
        Me.AuthToken = AuthToken
        Me.LabelNum = LabelNum
    End Sub

    <DataMember(IsRequired:=True, Order:=0)> Public AuthToken As String
    <DataMember(IsRequired:=False, Order:=1)> Public LabelNum As String
    ''' <summary>
    ''' Shares Order 1 with LabelNum, and DataContractSerializer breaks such ties alphabetically, so
    ''' LabelNum is written first.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=1)> Public VelvalinFGDetailList As List(Of VelvalinFGDetails)
End Class

<Serializable, DataContract>
Public Class VelvalinFGDetails

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(LabelNum As String, Length As String, Pieces As String, LF As String)
        MyBase.New()
        Me.LabelNum = LabelNum
        Me.Length = Length
        Me.Pieces = Pieces
        Me.LF = LF
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("LabelNum:{0},Length:{1},Pieces:{2},LF:{3}", LabelNum, Length, Pieces, LF)
    End Function
    <DataMember(IsRequired:=True, Order:=0)> Public Property LabelNum As String
    <DataMember(IsRequired:=False, Order:=1)> Public Property Length As String
    <DataMember(IsRequired:=False, Order:=2)> Public Property Pieces As String
    <DataMember(IsRequired:=False, Order:=3)> Public Property LF As String
End Class
