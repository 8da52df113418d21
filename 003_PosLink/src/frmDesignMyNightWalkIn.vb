''' <summary>
''' Controls and layout are defined in the designer partial; this part holds no code.
''' </summary>
Public Class frmDesignMyNightWalkIn

End Class
