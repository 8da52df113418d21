' Data record for one prompt button: text, prompt type and offset.
Namespace Classes.OrderGenie
Public Class PluPromptButtonRec
	Public Property buttonText As String
	Public Property buttonType As EposDatabase.cPrompGroupsDetail.ePromptType
	Public Property offset As Long
End Class
End Namespace
