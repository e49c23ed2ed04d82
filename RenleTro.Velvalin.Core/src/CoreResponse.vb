' Concrete response message with no fields of its own; it only relabels the error pair as Result
' in ToString, which the debugger display also shows.
Imports System.Runtime.Serialization

<Serializable>
<CLSCompliant(False)>
<DataContract>
<DebuggerDisplay("{ToString(),nq}")>
Public Class CoreResponse : Inherits CoreMessage

  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
    MyBase.New(ErrCode, ErrMsg)
  End Sub
  Public Overrides Function ToString() As String
    Return $"Result = {ErrCode.ToString}, Error Message = {ErrMsg}"
  End Function

End Class
