''' <summary>
''' Machine centers the station treats specially by name.
''' </summary>
Public NotInheritable Class MachineCenters

    ''' <summary>
    ''' The board line runs under two center names, one per operator logon; a run saved under one
    ''' is mirrored to the open run of the other.
    ''' </summary>
    Public NotInheritable Class Board
        Public Const UnitMaster_Mapped As String = "Board Line"
        Public Const UnitMasterLogon_Mapped As String = "Board Line Logon"
    End Class

End Class
