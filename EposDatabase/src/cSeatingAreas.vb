Public Class cSeatingAreas
    Inherits cRecordset

    <Flags> Public Enum Flags
        Default_Quick_Service_Keyboard = 1
    End Enum

End Class
