Imports EposComms
Imports System.ServiceProcess
Imports EposDatabase
Imports SoapApis.Speech

Imports CustomControl
Imports PosLink.cKeyboardInput
Imports PosLink.cCashDraw2
Imports EposWebComms
Imports BioMetricsV2


Partial Public Class cEposEngine
    Inherits cEngineBase
#Region "Windowing Stuff"

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' One statement declares both senders, so each is WithEvents and of type cSendXMLFile; a
    ''' Handles clause must name each field separately.
    ''' </summary>

#End Region

End Class
