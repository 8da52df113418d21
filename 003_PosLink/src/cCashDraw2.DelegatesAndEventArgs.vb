' Declares the enums, delegates and small result and event-argument classes used by the cash
' drawer code of cCashDraw2. CashDrawerEventArgs carries the clerk, the raw status byte and a
' closed flag for each of up to three drawers to the handlers of the drawer events. The two result
' classes report whether setup succeeded and, if it failed, why.
Option Strict On
Option Explicit On

Imports System.IO.Ports

Partial Public Class cCashDraw2

#Region "Enums"
    Public Enum ePortDriver
        eNone
        e32Bit
        e64Bit
    End Enum
    Public Enum eWinBondVer
        eNone
        eV1
        eV2
        eV3
        eWatchDog1
    End Enum
#End Region

#Region "Delegates"
    ''' <summary>
    ''' Every argument is ByRef, so the invoked procedure can hand back the drawer states and bRet
    ''' through the caller's own variables.
    ''' </summary>
    Private Delegate Sub DelegateDoOPOSCashDrawerProc(ByRef objMainForm As Form, ByRef bWaitForOposPort As Boolean(), ByRef szOposDeviceNames As String(), ByRef bDrawer1Closed As Boolean, ByRef bDrawer2Closed As Boolean, ByRef bDrawer3Closed As Boolean, ByRef bRet As Boolean)
    Public Delegate Sub OnCashDrawAlarmEventHandler(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs)
    Public Delegate Sub OnCashDrawAlarmTimeOutEventHandler(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs)
    Public Delegate Sub OnCashDrawClosedEventHandler(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs)
    Public Delegate Sub OnDataRecievedEventHandler(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs)
    Public Delegate Sub OnTimeoutEventHandler(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs)
#End Region

#Region "Public Classes"
    Public Class cInitCashDrawerResult
        Public m_bSupported As Boolean
        Public m_bError As Boolean
        Public m_szError As String
        ''' <summary>
        ''' Tells the caller which port driver bitness setup requires. Left unset, it holds eNone,
        ''' the value 0.
        ''' </summary>
        Public m_ePortDriverRequired As cCashDraw2.ePortDriver

        Public Sub New()
            ' Starts as String.Empty, so callers can read the error text without checking for
            ' Nothing.
            m_szError = String.Empty
        End Sub
    End Class

    Public Class CashDrawerEventArgs
        Inherits EventArgs

        Private m_objClerk As EposDatabase.cClerkRec
        Private m_bDrawer1Closed As Boolean
        Private m_bDrawer2Closed As Boolean
        Private m_bDrawer3Closed As Boolean
        ''' <summary>
        ''' The raw status byte as read, kept alongside the decoded closed flags and returned by
        ''' ByteVal.
        ''' </summary>
        Private m_iValue As Byte

#Region "Sub New"
        Public Sub New(ByRef objClerk As EposDatabase.cClerkRec, ByVal iValue As Byte, ByVal bDrawer1Closed As Boolean, ByVal bDrawer2Closed As Boolean, ByVal bDrawer3Closed As Boolean)
            m_objClerk = objClerk
            m_bDrawer1Closed = bDrawer1Closed
            m_bDrawer2Closed = bDrawer2Closed
            m_bDrawer3Closed = bDrawer3Closed
            m_iValue = iValue
        End Sub
#End Region

#Region "Get Only Property Clerk"
        Public ReadOnly Property Clerk() As EposDatabase.cClerkRec
            Get
                Return m_objClerk
            End Get
        End Property
#End Region

#Region "Get Only Property ByteVal"
        Public ReadOnly Property ByteVal() As Byte
            Get
                Return m_iValue
            End Get
        End Property
#End Region

#Region "DrawerClosed"
        ''' <summary>
        ''' Drawer numbers 1 to 3 return the stored flag. Any other number reports the drawer as
        ''' closed, so a drawer that is not tracked never appears open.
        ''' </summary>
        Public Function DrawerClosed(ByVal iDrawerNo As Integer) As Boolean
            Dim bRet As Boolean

            Select Case iDrawerNo
                Case 1 : bRet = m_bDrawer1Closed
                Case 2 : bRet = m_bDrawer2Closed
                Case 3 : bRet = m_bDrawer3Closed
                Case Else : bRet = True
            End Select
            Return bRet
        End Function
#End Region

    End Class

    Private Class cInitWinBondResult
        Public m_bError As Boolean
        Public m_szError As String
        Public Sub New()
            ' Starts empty, so the error text is never Nothing.
            m_szError = String.Empty
        End Sub
    End Class

#End Region

End Class
