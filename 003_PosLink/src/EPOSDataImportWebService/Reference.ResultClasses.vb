' Defines the data types a web service client reads from XML replies, plus the completion
' arguments its asynchronous calls raise. Each result class is a plain holder: a private field
' sits behind a public read/write property, and XmlSerializer writes and reads that property as an
' element named after it, in the namespace given by XmlType. No property validates its value or
' relates it to another, so error flags, messages, counts and arrays are only as consistent as the
' reply makes them. The three CompletedEventArgs classes keep the values array handed to them and
' cast its first item on demand, rethrowing any failure first.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace EPOSDataImportWebService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cReseedResult
        
        ''' <summary>
        ''' Stays False when the reply has no m_bError element, so a missing flag reads the same as
        ''' success.
        ''' </summary>
        Private m_bErrorField As Boolean
        
        ''' <summary>
        ''' Nothing when the reply omits the message. VB's = operator treats Nothing and "" as
        ''' equal, but calling a member such as Length on Nothing throws.
        ''' </summary>
        Private m_szErrorField As String
        
        '''<remarks/>
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                ' Stores the value as given; nothing checks that a True error flag comes with a
                ' message.
                Me.m_bErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cRecreateTableResult
        
        ''' <summary>
        ''' This class holds a message and two counts but has no error flag field.
        ''' </summary>
        Private m_szMessageField As String
        
        ''' <summary>
        ''' A Long is read as a 64-bit xs:long element. The read and added counts are separate, and
        ''' nothing requires added to be no more than read.
        ''' </summary>
        Private m_lRecordsReadField As Long
        
        Private m_lRecordsAddedField As Long
        
        '''<remarks/>
        Public Property m_szMessage() As String
            Get
                Return Me.m_szMessageField
            End Get
            Set
                Me.m_szMessageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_lRecordsRead() As Long
            Get
                Return Me.m_lRecordsReadField
            End Get
            Set
                Me.m_lRecordsReadField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_lRecordsAdded() As Long
            Get
                Return Me.m_lRecordsAddedField
            End Get
            Set
                Me.m_lRecordsAddedField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cCompanyTotal
        
        ''' <summary>
        ''' The item type of cLocationTotalsRec.m_arrLocationTotal, pairing a company code and name
        ''' with a location count.
        ''' </summary>
        Private m_szCompanyCodeField As String
        
        Private m_szCompanyNameField As String
        
        ''' <summary>
        ''' An Integer, so a count in the reply that does not fit in 32 bits makes reading the reply
        ''' fail.
        ''' </summary>
        Private m_iLocationCountField As Integer
        
        '''<remarks/>
        Public Property m_szCompanyCode() As String
            Get
                Return Me.m_szCompanyCodeField
            End Get
            Set
                Me.m_szCompanyCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szCompanyName() As String
            Get
                Return Me.m_szCompanyNameField
            End Get
            Set
                Me.m_szCompanyNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iLocationCount() As Integer
            Get
                Return Me.m_iLocationCountField
            End Get
            Set
                Me.m_iLocationCountField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cLocationTotalsRec
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' Nothing when the reply has no such element, so check it before looping over it.
        ''' </summary>
        Private m_arrLocationTotalField() As cCompanyTotal
        
        ''' <summary>
        ''' A separate total supplied with the reply; it is not computed from the array, so it need
        ''' not equal the sum of the m_iLocationCount values.
        ''' </summary>
        Private m_iTotalCountForServerField As Integer
        
        '''<remarks/>
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_arrLocationTotal() As cCompanyTotal()
            Get
                ' Returns the stored array itself, so changes to its items are seen by every
                ' holder of this result.
                Return Me.m_arrLocationTotalField
            End Get
            Set
                Me.m_arrLocationTotalField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iTotalCountForServer() As Integer
            Get
                Return Me.m_iTotalCountForServerField
            End Get
            Set
                Me.m_iTotalCountForServerField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cExportGRNResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' Counts documents, while m_lLinesProcessed counts lines; the two are not tied to each
        ''' other.
        ''' </summary>
        Private m_lDocsExportedField As Long
        
        Private m_szBatchNoField As String
        
        ''' <summary>
        ''' Folder text exactly as received; nothing checks that the folder exists.
        ''' </summary>
        Private m_szExportFolderField As String
        
        ''' <summary>
        ''' A missing element leaves Date.MinValue rather than Nothing, since Date is a value type.
        ''' </summary>
        Private m_dtPostDateField As Date
        
        Private m_lLinesProcessedField As Long
        
        '''<remarks/>
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_lDocsExported() As Long
            Get
                Return Me.m_lDocsExportedField
            End Get
            Set
                Me.m_lDocsExportedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szBatchNo() As String
            Get
                Return Me.m_szBatchNoField
            End Get
            Set
                Me.m_szBatchNoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szExportFolder() As String
            Get
                Return Me.m_szExportFolderField
            End Get
            Set
                Me.m_szExportFolderField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_dtPostDate() As Date
            Get
                Return Me.m_dtPostDateField
            End Get
            Set
                Me.m_dtPostDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_lLinesProcessed() As Long
            Get
                Return Me.m_lLinesProcessedField
            End Get
            Set
                Me.m_lLinesProcessedField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cPurgeProdMoveResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' Per-item messages kept alongside the single m_szError. Each string is its own child
        ''' element, and the array stays Nothing when the element is absent.
        ''' </summary>
        Private m_arrErrorsField() As String
        
        '''<remarks/>
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_arrErrors() As String()
            Get
                Return Me.m_arrErrorsField
            End Get
            Set
                ' Keeps the array reference as given, without copying it.
                Me.m_arrErrorsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cCheckStockNetDataFolderResult
        
        Private m_bErrorField As Boolean
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' Nothing when the reply carries no m_arrStatus element, so test it before use.
        ''' </summary>
        Private m_arrStatusField() As cCheckCompanyResult
        
        '''<remarks/>
        Public Property m_bError() As Boolean
            Get
                Return Me.m_bErrorField
            End Get
            Set
                Me.m_bErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_arrStatus() As cCheckCompanyResult()
            Get
                Return Me.m_arrStatusField
            End Get
            Set
                Me.m_arrStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class CLEARTEMPFILES_RESULT
        
        ''' <summary>
        ''' These names lack the m_ prefix the other classes use, and the XML element names follow
        ''' them: lErrorFiles, lFilesFailed and lFilesDeleted.
        ''' </summary>
        Private lErrorFilesField As Long
        
        ''' <summary>
        ''' The failed and deleted counts are independent fields; no total is kept or checked
        ''' against them.
        ''' </summary>
        Private lFilesFailedField As Long
        
        Private lFilesDeletedField As Long
        
        '''<remarks/>
        Public Property lErrorFiles() As Long
            Get
                Return Me.lErrorFilesField
            End Get
            Set
                Me.lErrorFilesField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property lFilesFailed() As Long
            Get
                Return Me.lFilesFailedField
            End Get
            Set
                Me.lFilesFailedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property lFilesDeleted() As Long
            Get
                Return Me.lFilesDeletedField
            End Get
            Set
                Me.lFilesDeletedField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cListPosLinkTransactionsResult
        
        ''' <summary>
        ''' All nine values are independent. Each defaults to False, Nothing, 0 or Date.MinValue
        ''' when it is missing from the reply.
        ''' </summary>
        Private m_bIsFinalField As Boolean
        
        Private m_szKeyField As String
        
        Private m_bIsNormalSaleField As Boolean
        
        Private m_bGotHeaderField As Boolean
        
        Private m_iTotalLinesField As Integer
        
        ''' <summary>
        ''' The transaction number is a 64-bit Long, while the terminal number and line count are
        ''' 32-bit Integers.
        ''' </summary>
        Private m_lTransNoField As Long
        
        Private m_szLocationField As String
        
        Private m_iTerminalField As Integer
        
        ''' <summary>
        ''' Stored as a full Date, so any time part in the reply is kept along with the day.
        ''' </summary>
        Private m_dtBusDateField As Date
        
        '''<remarks/>
        Public Property m_bIsFinal() As Boolean
            Get
                Return Me.m_bIsFinalField
            End Get
            Set
                Me.m_bIsFinalField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szKey() As String
            Get
                Return Me.m_szKeyField
            End Get
            Set
                Me.m_szKeyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_bIsNormalSale() As Boolean
            Get
                Return Me.m_bIsNormalSaleField
            End Get
            Set
                Me.m_bIsNormalSaleField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_bGotHeader() As Boolean
            Get
                Return Me.m_bGotHeaderField
            End Get
            Set
                Me.m_bGotHeaderField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iTotalLines() As Integer
            Get
                Return Me.m_iTotalLinesField
            End Get
            Set
                Me.m_iTotalLinesField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_lTransNo() As Long
            Get
                Return Me.m_lTransNoField
            End Get
            Set
                Me.m_lTransNoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szLocation() As String
            Get
                Return Me.m_szLocationField
            End Get
            Set
                Me.m_szLocationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iTerminal() As Integer
            Get
                Return Me.m_iTerminalField
            End Get
            Set
                Me.m_iTerminalField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_dtBusDate() As Date
            Get
                Return Me.m_dtBusDateField
            End Get
            Set
                Me.m_dtBusDateField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cTestEmailResult
        
        ''' <summary>
        ''' XmlSerializer reads and writes enums by member name, so a name in the reply that
        ''' eNumErrorStatus lacks makes reading the reply throw. An omitted element leaves the value
        ''' 0.
        ''' </summary>
        Private m_eResultField As eNumErrorStatus
        
        Private m_szErrorField As String
        
        ''' <summary>
        ''' Host name text as received; Nothing when omitted.
        ''' </summary>
        Private m_szDNSHostUsedField As String
        
        '''<remarks/>
        Public Property m_eResult() As eNumErrorStatus
            Get
                Return Me.m_eResultField
            End Get
            Set
                Me.m_eResultField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szDNSHostUsed() As String
            Get
                Return Me.m_szDNSHostUsedField
            End Get
            Set
                Me.m_szDNSHostUsedField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cProcessRec
        
        ''' <summary>
        ''' One item of the array that ListProcessesCompletedEventArgs.Result returns.
        ''' </summary>
        Private m_dtStartTimeField As Date
        
        Private m_iTerminalNoField As Integer
        
        Private m_szLocationField As String
        
        Private m_szFileNameField As String
        
        ''' <summary>
        ''' An IP address kept as plain text and never parsed here.
        ''' </summary>
        Private m_szIPField As String
        
        Private m_szKeyField As String
        
        ''' <summary>
        ''' Read by member name like the other enum fields; an omitted element leaves the value 0.
        ''' </summary>
        Private m_eTypeField As eProcessType
        
        '''<remarks/>
        Public Property m_dtStartTime() As Date
            Get
                Return Me.m_dtStartTimeField
            End Get
            Set
                Me.m_dtStartTimeField = value
            End Set
        End Property
        
        Public Property m_iTerminalNo() As Integer
            Get
                Return Me.m_iTerminalNoField
            End Get
            Set
                Me.m_iTerminalNoField = value
            End Set
        End Property
        
        Public Property m_szLocation() As String
            Get
                Return Me.m_szLocationField
            End Get
            Set
                Me.m_szLocationField = value
            End Set
        End Property
        
        Public Property m_szFileName() As String
            Get
                Return Me.m_szFileNameField
            End Get
            Set
                Me.m_szFileNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szIP() As String
            Get
                Return Me.m_szIPField
            End Get
            Set
                Me.m_szIPField = value
            End Set
        End Property
        
        Public Property m_szKey() As String
            Get
                Return Me.m_szKeyField
            End Get
            Set
                Me.m_szKeyField = value
            End Set
        End Property
        
        Public Property m_eType() As eProcessType
            Get
                Return Me.m_eTypeField
            End Get
            Set
                Me.m_eTypeField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://server1.jalnodex.co.uk/")>  _
    Partial Public Class cSendStockTakerDataResult
        
        ''' <summary>
        ''' The outcome is an enum code plus text, with no Boolean error flag as in the other result
        ''' classes.
        ''' </summary>
        Private m_eErrorCodeField As eNumStockTakerErrorCodes
        
        Private m_szErrorField As String
        
        Private m_lRefField As Long
        
        Private m_eFileTypeField As eStockTakerFileType
        
        ''' <summary>
        ''' Declared Integer despite the l in its name, so it is a 32-bit count.
        ''' </summary>
        Private m_lRecordsUpdatedField As Integer
        
        Private m_szLocationField As String
        
        Private m_iCategoryField As Integer
        
        ''' <summary>
        ''' Only carried back to the caller; this class does nothing with files.
        ''' </summary>
        Private m_bDeleteFileOnReturnField As Boolean
        
        ''' <summary>
        ''' Day, month and year arrive as three Integers rather than a Date. Each is 0 when omitted,
        ''' and nothing checks that they form a real date. New Date(m_iYear, m_iMonth, m_iDay)
        ''' throws ArgumentOutOfRangeException for such zero values.
        ''' </summary>
        Private m_iDayField As Integer
        
        Private m_iMonthField As Integer
        
        Private m_iYearField As Integer
        
        Private m_szLocationXFerToField As String
        
        Private m_szSupplierCodeField As String
        
        Private m_szOrderRefField As String
        
        Private m_szReturnStringField As String
        
        ''' <summary>
        ''' Decimal keeps money amounts exact in base 10. Net, VAT and gross are stored separately,
        ''' and nothing checks that net plus VAT equals gross.
        ''' </summary>
        Private m_dNetTotalField As Decimal
        
        Private m_dVatTotalField As Decimal
        
        Private m_dGrossTotalField As Decimal
        
        '''<remarks/>
        Public Property m_eErrorCode() As eNumStockTakerErrorCodes
            Get
                Return Me.m_eErrorCodeField
            End Get
            Set
                Me.m_eErrorCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szError() As String
            Get
                Return Me.m_szErrorField
            End Get
            Set
                Me.m_szErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_lRef() As Long
            Get
                Return Me.m_lRefField
            End Get
            Set
                Me.m_lRefField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_eFileType() As eStockTakerFileType
            Get
                Return Me.m_eFileTypeField
            End Get
            Set
                Me.m_eFileTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_lRecordsUpdated() As Integer
            Get
                Return Me.m_lRecordsUpdatedField
            End Get
            Set
                Me.m_lRecordsUpdatedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szLocation() As String
            Get
                Return Me.m_szLocationField
            End Get
            Set
                Me.m_szLocationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iCategory() As Integer
            Get
                Return Me.m_iCategoryField
            End Get
            Set
                Me.m_iCategoryField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_bDeleteFileOnReturn() As Boolean
            Get
                Return Me.m_bDeleteFileOnReturnField
            End Get
            Set
                Me.m_bDeleteFileOnReturnField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iDay() As Integer
            Get
                Return Me.m_iDayField
            End Get
            Set
                Me.m_iDayField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iMonth() As Integer
            Get
                Return Me.m_iMonthField
            End Get
            Set
                Me.m_iMonthField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_iYear() As Integer
            Get
                Return Me.m_iYearField
            End Get
            Set
                Me.m_iYearField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szLocationXFerTo() As String
            Get
                Return Me.m_szLocationXFerToField
            End Get
            Set
                Me.m_szLocationXFerToField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szSupplierCode() As String
            Get
                Return Me.m_szSupplierCodeField
            End Get
            Set
                Me.m_szSupplierCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szOrderRef() As String
            Get
                Return Me.m_szOrderRefField
            End Get
            Set
                Me.m_szOrderRefField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_szReturnString() As String
            Get
                Return Me.m_szReturnStringField
            End Get
            Set
                Me.m_szReturnStringField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_dNetTotal() As Decimal
            Get
                Return Me.m_dNetTotalField
            End Get
            Set
                Me.m_dNetTotalField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_dVatTotal() As Decimal
            Get
                Return Me.m_dVatTotalField
            End Get
            Set
                Me.m_dVatTotalField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property m_dGrossTotal() As Decimal
            Get
                Return Me.m_dGrossTotalField
            End Get
            Set
                Me.m_dGrossTotalField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class TaLogOnLogOffCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The values array given to the constructor; only item 0, the call's return value, is ever
        ''' read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Declared Friend, so only code in this assembly creates these. The exception, cancelled
        ''' and userState arguments go to AsyncCompletedEventArgs, which exposes them as Error,
        ''' Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As cTimeAttendanceRec
            Get
                ' If the call failed this throws a TargetInvocationException wrapping Error, and
                ' if it was cancelled an InvalidOperationException, so check those properties
                ' before reading Result.
                Me.RaiseExceptionIfNecessary
                ' A Nothing item gives Nothing; an item of any other type throws
                ' InvalidCastException.
                Return CType(Me.results(0),cTimeAttendanceRec)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class StockTaker_SendDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As cSendStockTakerDataResult
            Get
                ' Throws on error or cancellation before the cast, as in the other completion
                ' classes.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cSendStockTakerDataResult)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ListProcessesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As cProcessRec()
            Get
                ' After the same error check, item 0 is cast to a cProcessRec array, which may be
                ' Nothing or empty.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),cProcessRec())
            End Get
        End Property
    End Class
End Namespace
