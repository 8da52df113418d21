''' <summary>The receipt templates (ReceiptDesignHead table); their fields are cReceiptDesignDet's.</summary>
Public Class cReceiptDesignHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptDesignHead")
    End Sub

    ''' <summary>Opens a template's row; True when it exists.</summary>
    Public Overloads Function Find(ByVal lTemplateNo As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE TemplateNo=@p0", False, lTemplateNo) AndAlso Not EOF
    End Function

End Class
