''' <summary>
''' Every web-service client over SoapApis' types, in SoapApis and in the till, built as the till builds
''' it (New): the client reflects each of its methods and the types they take and return, so two types
''' with one XML name or a missing WebServiceBinding stop it before any request.
''' </summary>
Public Class ProxyBuildTests

    <Fact>
    Public Sub EveryProxyClass_IsBuilt()
        Dim lstFailed As New List(Of String)
        For Each objAssembly As Reflection.Assembly In New Reflection.Assembly() {GetType(SoapApis.cSoapApiClient).Assembly, GetType(PosLink.cPosLinkLedgerSoapRequests).Assembly}
            For Each objType As Type In objAssembly.GetTypes()
                If objType.IsSubclassOf(GetType(System.Web.Services.Protocols.SoapHttpClientProtocol)) AndAlso Not objType.IsAbstract Then
                    Try
                        Activator.CreateInstance(objType)
                    Catch ex As Reflection.TargetInvocationException
                        lstFailed.Add(objType.FullName & ": " & ex.InnerException.Message)
                    End Try
                End If
            Next
        Next
        Assert.True(lstFailed.Count = 0, String.Join(vbLf, lstFailed.ToArray()))
    End Sub

End Class
