''' <summary>
''' Basic data class for ProductList and ReaderOnLine tables.
''' </summary>
<Serializable()> _
<Runtime.Serialization.DataContract()> _
Public Class TableMaster
    ''' <summary>
    ''' Leaves every field at its default, so TimeStamp stays DateTime.MinValue and RecordId stays 0
    ''' until they are assigned.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal TableName As String, ByVal TableEntry As String, ByVal Desc As String, ByVal Status As String)
        Me.TableName = TableName
        Me.TableEntry = TableEntry
        Me.Description = Desc
        Me.Status = Status
        ' Stamped with the local clock when the instance is built, not taken from the caller.
        TimeStamp = Now
    End Sub

    ''' <summary>
    ''' Order fixes the serialized member sequence from 0 to 5, and IsRequired makes deserialization
    ''' fail when a member is absent.
    ''' </summary>
    <Runtime.Serialization.DataMember(IsRequired:=True, Order:=0)> Public RecordId As Long
    <Runtime.Serialization.DataMember(IsRequired:=True, Order:=1)> Public TableName As String
    <Runtime.Serialization.DataMember(IsRequired:=True, Order:=2)> Public TableEntry As String
    <Runtime.Serialization.DataMember(IsRequired:=True, Order:=3)> Public Description As String

    <Runtime.Serialization.DataMember(IsRequired:=True, Order:=4)> Public Status As String
    ''' <summary>
    ''' Timestamp identifying when the information was loaded (locally).
    ''' </summary>
    <Runtime.Serialization.DataMember(IsRequired:=True, Order:=5)> Public TimeStamp As DateTime

End Class
