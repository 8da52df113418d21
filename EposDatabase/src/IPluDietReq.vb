''' <summary>What a PLU's allergen or dietary record answers, whichever table the till's option picks.</summary>
Public Interface IPluDietReq

    ''' <summary>Whether the PLU contains (or breaks) the allergen or requirement of that offset.</summary>
    Function HasAllergen(ByVal lOffset As Long) As Boolean

    ''' <summary>The names of the offsets in szDietReqData (separated by commas) that the PLU contains or breaks.</summary>
    Function CheckRequirements(ByVal szDietReqData As String) As ArrayList

End Interface
