' Carries an authentication token and a list of TableMaster records back to a caller, or, through
' the inherited error constructor, an error code and message instead of data.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.Serialization

<Serializable()>
<DebuggerDisplay("{ToString(),nq}")>
<DataContract()>
<CLSCompliant(False)>
Public Class CoreTableMasterResponse
    Inherits CoreMessage

    <DataMember(Order:=0, IsRequired:=True)>
    Public AuthToken As String

    <DataMember(Order:=1, IsRequired:=False)>
    Public TableMasterList As List(Of TableMaster)

    Public Sub New()

    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(AuthToken As String, pTableMaster As List(Of TableMaster))

        Me.New()

        Me.AuthToken = AuthToken

        ' Stores the caller's list reference itself, so later changes to that list show in this
        ' response.
        Me.TableMasterList = pTableMaster

    End Sub


End Class
