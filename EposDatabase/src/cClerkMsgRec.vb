Public Class cClerkMsgRec
End Class
