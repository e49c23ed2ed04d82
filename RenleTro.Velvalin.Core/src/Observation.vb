' Describes one observation event at a station as a data contract, with tag and reading details,
' an event kind and item fields. The ObservationType enum names the event kinds.
' ObservationTypeToString and SetObsType translate between those values and their text names, and
' ObsTypeAsString applies the first to the current ObsType. Clone builds a separate instance field
' by field, and ToString gives a one-line summary that includes the unserialized mEPCData value.
Imports System.Runtime.Serialization

<Serializable()>
<DataContract()>
Public Class Observation

    ''' <summary>
    ''' Values are pinned explicitly, so the numbers written for ObsType stay stable if members are
    ''' reordered; Unknown is 0, the default for a new instance.
    ''' </summary>
    Public Enum ObservationType
        Unknown = 0
        Initialize = 1
        Visibility = 2
        PortalVisibility = 3
        Deactivate = 4
        ItemRetrieved = 5
        ItemMoved = 6
        ItemAdded = 7
        ItemLoad = 8
        ItemLoaded = 9
        ItemUnloaded = 10
        ItemLoadedError = 11
        ItemUnloadedError = 12
    End Enum

    ''' <summary>
    ''' Has no DataMember attribute, so the data contract does not carry it; within the shown code
    ''' only Clone and ToString read it.
    ''' </summary>
    Protected mEPCData As String
    Protected mDfltDate As Date = New Date(1901, 1, 1)

    Public Sub New()

    End Sub

    ''' <summary>
    ''' RecordId and the other IsRequired members must be present when a DataContractSerializer
    ''' reads the message, or deserialization fails.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)>
    Public RecordId As Int64

    <DataMember(IsRequired:=True, Order:=1)>
    Public ObservationTime As DateTime

    <DataMember(IsRequired:=False, Order:=3)>
    Public SerializedTID As String

    <DataMember(IsRequired:=False, Order:=4)>
    Public Antenna As Integer

    <DataMember(IsRequired:=False, Order:=5)>
    Public RSSI As Integer

    <DataMember(IsRequired:=True, Order:=6)>
    Public StationName As String

    <DataMember(IsRequired:=False, Order:=7)>
    Public Portal As String

    <DataMember(IsRequired:=True, Order:=8)>
    Public ObsType As ObservationType

    <DataMember(IsRequired:=False, Order:=9)>
    Public UserId As String

    <DataMember(IsRequired:=True, Order:=10)>
    Public TagFilterValue As Short

    <DataMember(IsRequired:=True, Order:=11)>
    Public TagType As Int32

    <DataMember(IsRequired:=False, Order:=12)>
    Public ErrorCode As Int32

    <DataMember(IsRequired:=False, Order:=13)>
    Public Code1 As String

    <DataMember(IsRequired:=True, Order:=14)>
    Public FieldValue As String

    <DataMember(IsRequired:=True, Order:=15)>
    Public Location As Short

    <DataMember(IsRequired:=True, Order:=16)>
    Public ItemType As Short

    <DataMember(IsRequired:=True, Order:=17)>
    Public Year As Short

    <DataMember(IsRequired:=True, Order:=18)>
    Public DOY As Short

    <DataMember(IsRequired:=True, Order:=19)>
    Public ReferenceNbr As Int32

    <DataMember(IsRequired:=False, Order:=20)>
    Public Notes As String


    ''' <summary>
    ''' Returns the member name as text for each named value except Unknown. Unknown and any value
    ''' outside the enum, such as 99 cast to ObservationType, fall to Case Else and yield Unknown.
    ''' SetObsType is the inverse.
    ''' </summary>
    Public Shared Function ObservationTypeToString(ObsType As ObservationType) As String

        Select Case ObsType
            Case ObservationType.ItemAdded
                Return "ItemAdded"
            Case ObservationType.ItemLoad
                Return "ItemLoad"
            Case ObservationType.ItemLoaded
                Return "ItemLoaded"
            Case ObservationType.ItemUnloaded
                Return "ItemUnloaded"
            Case ObservationType.ItemLoadedError
                Return "ItemLoadedError"
            Case ObservationType.ItemUnloadedError
                Return "ItemUnloadedError"
            Case ObservationType.Initialize
                Return "Initialize"
            Case ObservationType.Visibility
                Return "Visibility"
            Case ObservationType.PortalVisibility
                Return "PortalVisibility"
            Case ObservationType.Deactivate
                Return "Deactivate"
            Case ObservationType.ItemRetrieved
                Return "ItemRetrieved"
            Case ObservationType.ItemMoved
                Return "ItemMoved"
            Case Else
                Return "Unknown"
        End Select

    End Function


    ''' <summary>
    ''' Delegates to ObservationTypeToString for the current ObsType, so an undefined numeric value
    ''' reads as Unknown.
    ''' </summary>
    Public ReadOnly Property ObsTypeAsString As String
        Get
            Dim s As String

            s = ObservationTypeToString(Me.ObsType)

            If s Is Nothing Then

                Return "Unknown"

            End If

            Return s

        End Get
    End Property


    ''' <summary>
    ''' Parses the text names produced by ObservationTypeToString back into ObsType. Text that
    ''' matches none of them, including Nothing, sets Unknown rather than raising an error; for
    ''' example, passing ItemMoved sets value 6.
    ''' </summary>
    Public Sub SetObsType(value As String)

        Select Case value

            Case "Initialize"

                ObsType = ObservationType.Initialize

            Case "Visibility"

                ObsType = ObservationType.Visibility

            Case "PortalVisibility"

                ObsType = ObservationType.PortalVisibility

            Case "Deactivate"

                ObsType = ObservationType.Deactivate

            Case "ItemRetrieved"

                ObsType = ObservationType.ItemRetrieved

            Case "ItemMoved"

                ObsType = ObservationType.ItemMoved

            Case "ItemAdded"

                ObsType = ObservationType.ItemAdded

            Case "ItemLoad"

                ObsType = ObservationType.ItemLoad

            Case "ItemLoaded"

                ObsType = ObservationType.ItemLoaded

            Case "ItemUnloaded"

                ObsType = ObservationType.ItemUnloaded

            Case "ItemLoadedError"

                ObsType = ObservationType.ItemLoadedError

            Case "ItemUnloadedError"

                ObsType = ObservationType.ItemUnloadedError

            Case Else

                ObsType = ObservationType.Unknown
        End Select

    End Sub

    ''' <summary>
    ''' Creates a new Observation and assigns fields one at a time rather than using
    ''' MemberwiseClone, so a field added to the class must also be added here to be carried over.
    ''' String members share the same immutable instances.
    ''' </summary>
    Public Function Clone() As Observation

        Dim ClonedObj As New Observation

        ClonedObj.ObservationTime = Me.ObservationTime
        ClonedObj.mEPCData = Me.mEPCData

        ClonedObj.SerializedTID = Me.SerializedTID
        ClonedObj.Antenna = Me.Antenna
        ClonedObj.RSSI = Me.RSSI

        ClonedObj.StationName = Me.StationName
        ClonedObj.Portal = Me.Portal
        ClonedObj.ObsType = Me.ObsType
        ClonedObj.UserId = Me.UserId
        ClonedObj.TagFilterValue = Me.TagFilterValue
        ClonedObj.ErrorCode = Me.ErrorCode

        ClonedObj.Code1 = Me.Code1
        ClonedObj.Notes = Me.Notes

        ClonedObj.FieldValue = FieldValue

        ClonedObj.TagType = Me.TagType
        ClonedObj.Location = Me.Location
        ClonedObj.ItemType = Me.ItemType
        ClonedObj.Year = Me.Year
        ClonedObj.DOY = Me.DOY
        ClonedObj.ReferenceNbr = Me.ReferenceNbr

        Return ClonedObj

    End Function


    ''' <summary>
    ''' ObsType is written through Enum.ToString, which for named values gives the same text as
    ''' ObservationTypeToString, while an undefined value prints as its number. ObservationTime uses
    ''' the current culture's default date format.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("ObservationTime: {0}, SerializedTID: {1}, Station Name: {2}, Portal: {3}, Antenna: {4}, RSSI: {5}, ObservationType: {6}, ErrorCode: {7}, Obs Code: {8}, EPCData: {9}",
                             Me.ObservationTime,
                             Me.SerializedTID,
                             Me.StationName,
                             Me.Portal,
                             Me.Antenna.ToString(),
                             Me.RSSI.ToString(),
                             Me.ObsType.ToString(),
                             Me.ErrorCode.ToString(),
                             Me.Code1,
                             Me.mEPCData
                             )


    End Function

End Class
