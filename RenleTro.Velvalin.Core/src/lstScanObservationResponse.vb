' Wraps a list of scan observation replies in one response, or carries only an inherited error
' code and message. The parameterless constructor leaves the list Nothing.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.Serialization

<Serializable()>
<DebuggerDisplay("{ToString(),nq}")>
<CLSCompliant(False)>
<DataContract()>
Public Class lstScanObservationResponse
    Inherits CoreResponse

    <DataMember(IsRequired:=True, Order:=0)>
    Public lstScanObsvResp As List(Of ScanObservationResponse)

    Public Sub New()

    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub


End Class
