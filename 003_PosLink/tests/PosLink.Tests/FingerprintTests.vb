' Checks that a finger allocated to clerk 7 through the till's allocate-device function on a V2
' reader is later reported as clerk 7. The test copies the V2 library into the till folder and
' stores both biometric device types with V2 comms. It then drives the allocate screen by
' reflection on the UI thread and feeds scans through the simulated reader. After each step it
' polls the static cBioMetric.OpenMode or the template file until the reader is back in identify
' mode. A reader instance then takes one more scan and must raise that clerk's id.
Imports System.Reflection
Imports BioMetricsV2

''' <summary>Fingerprint sign-on: a clerk's finger allocated on the reader, then known at sign-on.</summary>
<Collection("Till")>
Public Class FingerprintTests
    ''' <summary>
    ''' Includes non-public instance members, so GetMethod can reach the engine's allocate function
    ''' and the screen's private event handlers.
    ''' </summary>
    Private Const ALL As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
    End Sub

    Private Shared Sub Present(ByVal ParamArray arrFingers() As String)
        For Each szFinger As String In arrFingers
            ' Each finger name maps to a text file in a "fingers" folder under the test's base
            ' directory, presented in the order given.
            StandIn.SimulatedReader.PresentFinger(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "fingers", szFinger & ".txt"))
        Next
    End Sub

    Private Shared Function WaitFor(ByVal objTest As Func(Of Boolean)) As Boolean
        ' Polls every 100 ms for up to 15 seconds; the final call re-checks, so a condition met
        ' right at the deadline still passes.
        Dim dtEnd As Date = Date.Now.AddSeconds(15)
        While Not objTest() AndAlso Date.Now < dtEnd
            Thread.Sleep(100)
        End While
        Return objTest()
    End Function

    ' The allocate function on a V2 reader: the finger read on its screen is saved as the reader
    ' loads it, and after OK the reader identifies fingers again (it no longer enrols them).
    <Fact>
    Public Sub AFingerAllocatedOnItsScreenIsKnownAfterOK()
        ' Overwrite is True so a rerun over an earlier copy does not throw.
        File.Copy(GetType(cNewBioMetricV2).Assembly.Location, m_objTill.AppPath & "BioMetricsV2.dll", True)
        For Each eType As cExternalDevicesRec.eDeviceType In {cExternalDevicesRec.eDeviceType.eBioMetrics, cExternalDevicesRec.eDeviceType.eBioMetric}
            Assert.True(New cExternalDevicesRec With {.m_eDeviceType = eType, .m_eCommsMode = cExternalDevicesRec.eCommsMode.eBioMetricV2}.UpdateDatabase())
        Next
        Dim objAllocate As MethodInfo = GetType(cEposEngine).GetMethod("AllocateBioMetricDevice_Function", ALL)
        Assert.False(m_objTill.OnUi(Sub() objAllocate.Invoke(m_objTill.Engine, {New cFunctionsRec, Nothing, New cClerkRec With {.ClerkID = 7}}), 3000))

        Dim objScreen As frmAllocateBioMetricDevice = Nothing
        m_objTill.OnUi(Sub()
                           objScreen = Application.OpenForms.OfType(Of frmAllocateBioMetricDevice).Single()
                           CType(objScreen.Controls.Find("RoundedListview1", True).Single(), RoundedListview).SelectedIndex = 0
                           GetType(frmAllocateBioMetricDevice).GetMethod("frmAllocateBioMetricDevice_OnAddNewPressed", ALL).Invoke(objScreen, {Nothing, EventArgs.Empty})
                       End Sub)
        Assert.Equal(cBioMetric.eOpenMode.eOpenEnrollment, cBioMetric.OpenMode)
        ' The enrolment takes two thumbs presented twice, alternating.
        Present("thumb-1", "thumb-2", "thumb-1", "thumb-2")
        ' The template's file name carries clerk id 7, the clerk passed to the allocate function.
        Assert.True(WaitFor(Function() File.Exists(m_objTill.AppPath & "BioTemplates\7-1-Template.dat")))
        m_objTill.OnUi(Sub() GetType(frmAllocateBioMetricDevice).GetMethod("RoundedListview1_OnOkPressed", ALL).Invoke(objScreen, {Nothing, Nothing}))
        Assert.True(WaitFor(Function() cBioMetric.OpenMode = cBioMetric.eOpenMode.eOpenReader))

        ' A screen's instance takes the reader's scans, as the clerk entry screen does.
        Dim lstClerks As New List(Of Long)
        Dim objInstance As New cBioMetric.cBioMetricInstance
        AddHandler objInstance.OnFingerPrintRead, Sub(sender, e) lstClerks.Add(e.ClerkID)
        m_objTill.OnUi(Sub() cBioMetric.OpenInstance(gblOptions.cThisECR, m_objTill.Form, objInstance))
        Try
            Present("thumb-2")
            Assert.True(WaitFor(Function() lstClerks.Count > 0))
            Assert.Equal(7L, lstClerks(0))
        Finally
            ' Closing in Finally keeps this instance from receiving scans meant for later tests in
            ' the "Till" collection.
            m_objTill.OnUi(Sub() cBioMetric.CloseInstance(objInstance))
        End Try
    End Sub
End Class
