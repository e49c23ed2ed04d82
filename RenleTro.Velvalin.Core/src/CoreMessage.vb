' Base data contract for service messages. Each one carries a creation timestamp, an error code
' and an error text, and it starts out as Success with an empty text. Derived types inherit the
' error helpers.
Imports System.Runtime.Serialization
Imports RenleTro

<DataContract>
Public MustInherit Class CoreMessage

  <DataMember(Order:=0, IsRequired:=True)>
  Public CurrentTime As DateTime
  <DataMember(Order:=1, IsRequired:=True)>
  Public ErrCode As ErrorCode
  <DataMember(Order:=2, IsRequired:=True)>
  Public ErrMsg As String

  Public Sub New()
    CurrentTime = DateTime.Now
    ErrCode = ErrorCode.Success
    ErrMsg = ""
  End Sub
  Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
    Me.New()
    Me.ErrCode = ErrCode
    Me.ErrMsg = ErrMsg
  End Sub
  ''' <summary>
  ''' Copies the source's timestamp as well, so the new message keeps the original time instead of
  ''' now.
  ''' </summary>
  Public Sub New(Msg As CoreMessage)
    CurrentTime = Msg.CurrentTime
    ErrCode = Msg.ErrCode
    ErrMsg = Msg.ErrMsg
  End Sub

  Public Sub SetError(ErrCode As ErrorCode, ErrMsg As String)
    Me.ErrCode = ErrCode
    Me.ErrMsg = ErrMsg
  End Sub
  Public Sub ClearError()
    CurrentTime = DateTime.Now
    ErrCode = ErrorCode.Success
    ErrMsg = ""
  End Sub

  ReadOnly Property IsError As Boolean
    Get
      Return (ErrCode <> ErrorCode.Success)
    End Get
  End Property
  ReadOnly Property IsTxError As Boolean
    Get
      ' Depends on the numeric order of ErrorCode, so any code at or above ErrMsg counts.
      Return (ErrCode >= ErrorCode.ErrMsg)
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return $"Error = {ErrCode.ToString}, Message = {ErrMsg}"
  End Function

End Class
