' Station configuration record sent as a data contract: name, type, description, creation date,
' activation and license keys, auth token and a normalized IP address. The IPAddress setter passes
' every assignment, including those made during deserialization, through FormatIPAddress. Equality
' operators delegate to CompareTo and Compare, which check field by field rather than by
' reference.
Imports System.Net
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization

<Serializable()>
<DebuggerDisplay("{ToString(),nq}")>
<DataContract()>
Public Class StationMaster
    Inherits CoreMessage

    <DataMember(Order:=0)>
    Public Name As String

    <DataMember(Order:=1)>
    Public StationType As String

    <DataMember(Order:=2)>
    Public Description As String

    <DataMember(Order:=3)>
    Public CreationDate As DateTime

    <DataMember(Order:=4)>
    Public ActivationKey As String

    Protected mIPAddress As String
    <DataMember(Order:=5)>
    Public Overloads Property IPAddress As String
        Get
            Return mIPAddress
        End Get
        Set(value As String)
            mIPAddress = FormatIPAddress(value)
        End Set
    End Property

    <DataMember(Order:=6)>
    Public AuthToken As String

    <DataMember(Order:=7)>
    Public AuthTimestamp As Date

    <DataMember(Order:=8)>
    Public LicenseKey As String

    ''' <summary>
    ''' Has no DataMember attribute, so the data contract does not carry it.
    ''' </summary>
    Public subscriber As ICoreServiceEvents

    Public Sub New()

        Me.Name = Nothing
        Me.StationType = Nothing
        Me.Description = Nothing
        Me.AuthToken = Nothing
        Me.mIPAddress = Nothing

    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        Me.New()
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    Public Sub New(Name As String, Description As String, IPAddress As String)

        Me.New()
        Me.Name = Name
        Me.Description = Description
        Me.IPAddress = IPAddress

    End Sub

    Public Overrides Function ToString() As String

        Return String.Join(",", Name, StationType, Description, IPAddress, CreationDate.ToString())

    End Function

    ''' <summary>
    ''' Uses And rather than AndAlso, so all eight comparisons run every time, and CreationDate is
    ''' not compared. Both arguments must be non-Nothing.
    ''' </summary>
    Public Shared Function Compare(sc1 As StationMaster, sc2 As StationMaster) As Boolean

        Return sc1.Name = sc2.Name And
               sc1.StationType = sc2.StationType And
               sc1.Description = sc2.Description And
               sc1.IPAddress = sc2.IPAddress And
               sc1.ActivationKey = sc2.ActivationKey And
               sc1.AuthToken = sc2.AuthToken And
               sc1.AuthTimestamp = sc2.AuthTimestamp And
               sc1.LicenseKey = sc2.LicenseKey

    End Function

    Public Function CompareTo(StnConfig As StationMaster) As Boolean

        Return StationMaster.Compare(Me, StnConfig)

    End Function

    ''' <summary>
    ''' Equality here is value-based through Compare; use Is to test whether two references are the
    ''' same object.
    ''' </summary>
    Public Shared Operator =(sc1 As StationMaster, sc2 As StationMaster) As Boolean

        Return sc1.CompareTo(sc2)

    End Operator

    Public Shared Operator <>(sc1 As StationMaster, sc2 As StationMaster) As Boolean

        Return Not sc1.CompareTo(sc2)

    End Operator


    ''' <summary>
    ''' Parses the text with IPAddress.Parse and returns its canonical string form. If the input is
    ''' Nothing or fails to parse, the catch returns Nothing and the setter stores Nothing without
    ''' raising.
    ''' </summary>
    Protected Shared Function FormatIPAddress(IPAddress As String) As String

        Try

            Return System.Net.IPAddress.Parse(IPAddress).ToString()

        Catch ex As Exception
            Return Nothing
        End Try

    End Function


End Class
