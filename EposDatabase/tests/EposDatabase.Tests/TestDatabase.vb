<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests' database: one new database file in a folder of its own (the recordset keeps one
''' connection for the process), created from the schema on first use, and the rows and sales the
''' tests make in it as the program's screens and keys make them.
''' </summary>
Public MustInherit Class TestDatabase

    Private Shared ReadOnly s_objLock As New Object
    Private Shared s_szFolder As String

    Protected Shared ReadOnly Property Folder As String
        Get
            SyncLock s_objLock
                If s_szFolder Is Nothing Then
                    s_szFolder = IO.Path.Combine(IO.Path.GetTempPath(), "EposDatabase.Tests-" & Guid.NewGuid.ToString("N")) & IO.Path.DirectorySeparatorChar
                    IO.Directory.CreateDirectory(s_szFolder)
                    cRecordset.SetAppPath(s_szFolder)
                End If
                Return s_szFolder
            End SyncLock
        End Get
    End Property

    ' Every test works in the tests' database.
    Protected Sub New()
        cRecordset.SetAppPath(Folder)
    End Sub

    ' A row written as a program screen writes one (AddNew, SetFields, Update); the table's cache is dropped.
    Protected Shared Sub Row(ByVal objRs As cRecordset, ParamArray arrPairs() As Object)
        objRs.AddNew()
        For i As Integer = 0 To arrPairs.Length - 1 Step 2
            objRs.SetFields(CStr(arrPairs(i)), arrPairs(i + 1))
        Next
        Assert.True(objRs.Update(), objRs.ErrorDescription)
        objRs.Close()
        objRs.RemoveCacheRec(Nothing)
    End Sub

    ' A PLU key pressed: the PLU sold at its price as the engine calls AddPlu.
    Protected Shared Function Sell(ByVal objTrans As cTransaction, ByVal objEcr As cECRRec, ByVal lPluNo As Long, ByVal dPrice As Double, Optional ByVal iQty As Integer = 1) As cTransItem
        Return objTrans.AddPlu(Folder, Nothing, "", iQty, dPrice, New cPlu().FindCache(lPluNo), iQty * dPrice, Nothing, objEcr, "", Nothing, "", False, True, Nothing, 1,
                               Nothing, Nothing, 0, False, 0, 0, False, False, "", 0, 0, 1, Nothing, "", False, Nothing, "", False, 1, 0, False, Date.MinValue, "", "",
                               0, False, "", False, 0, cTransItem.eAddSource.eNone, 0, False, "", 0, False, Date.MinValue, False, "", 0, 0, 0D)
    End Function

End Class
