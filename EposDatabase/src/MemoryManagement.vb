Public Class MemoryManagement
End Class
