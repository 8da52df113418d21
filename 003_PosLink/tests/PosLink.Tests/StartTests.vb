''' <summary>Job 1, the start: a new database, the tables checked, the sales screen; no start without a licence.</summary>
<Collection("Till")>
Public Class StartTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
    End Sub

    <Fact>
    Public Sub NewDatabaseHasEveryTableAndTheTillStarts()
        Dim arrTables As ArrayList = New cRecordset().GetTablesList()
        For Each objType As Type In gblOptions.arrDataBaseTypes
            Dim objTable As cRecordset = CType(Activator.CreateInstance(objType), cRecordset)
            If objTable.TableName.Length > 0 Then Assert.Contains(objTable.TableName, arrTables.Cast(Of String)(), StringComparer.OrdinalIgnoreCase)
            objTable.Close()
        Next
        ' CheckAllTables writes the version it checked the tables for only once every table passed.
        Assert.Equal(gblOptions.szVersionString, File.ReadAllLines(cRecordset.LastVerisonFile(m_objTill.AppPath))(0))
        Assert.True(cGlobalOptions.OptionsInitalized)
        Assert.NotNull(gblOptions.cThisECR)
        Assert.NotNull(m_objTill.Engine)
    End Sub

    <Fact>
    Public Sub MissingOrUnsignedLicenceFileIsNotValid()
        Dim szUnsigned As String = m_objTill.AppPath & "Unsigned.Lic"
        File.WriteAllText(szUnsigned, "LicenceNo=1" & vbCrLf & "Product=1" & vbCrLf)
        Dim objLicence As New cLicenceInfo(m_objTill.AppPath, m_objTill.AppPath & "Licence.Lic", cLicenceInfo.eProduct.ePosLinkComms)
        Dim objMissing As cLicenceInfo.cPopulateMembersResult = objLicence.PopulateMembers(m_objTill.AppPath & "Licence.Lic")
        Assert.True(objMissing.m_bFileCorrupt)
        Assert.False(objMissing.m_bOK)
        Dim objUnsigned As cLicenceInfo.cPopulateMembersResult = objLicence.PopulateMembers(szUnsigned)
        Assert.False(objUnsigned.m_bFileCorrupt)
        Assert.False(objUnsigned.m_bOK)
    End Sub
End Class
