Public Class cLocationsRestrict
    Inherits cRecordset

    Public Enum eRestrictType
        eSeatingArea
        eSignOn
        raAdjustments
        raClerk
        raNone
        raPromptGroup
        raSeatingAreas
        raTimedEvents
        SeatingArea
        SeatingAreaZones
    End Enum

End Class
