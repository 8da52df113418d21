''' <summary>The receipt templates (ReceiptDesignHead table); their fields are cReceiptDesignDet's.</summary>
Public Class cReceiptDesignHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("ReceiptDesignHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramReceiptDesign, .Description = "Receipt Design", .SetupForm = "frmReceiptDesign", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "TemplateNo"
    End Sub

    ''' <summary>Opens a template's row; True when it exists.</summary>
    Public Overloads Function Find(ByVal lTemplateNo As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE TemplateNo=@p0", False, lTemplateNo) AndAlso Not EOF
    End Function

End Class
