''' <summary>
''' Holds two boolean flags, bRet and bNextPluTriggered, each a plain read-write property over a
''' private field that stays False until set.
''' </summary>
Public Class NextCondimentList_Result
    Private _bRet As Boolean
    Private _bNextPluTriggered As Boolean

    Public Property bRet() As Boolean
        Get
            Return _bRet
        End Get
        Set(ByVal value As Boolean)
            _bRet = value
        End Set
    End Property

    Public Property bNextPluTriggered() As Boolean
        Get
            Return _bNextPluTriggered
        End Get
        Set(ByVal value As Boolean)
            _bNextPluTriggered = value
        End Set
    End Property
End Class
