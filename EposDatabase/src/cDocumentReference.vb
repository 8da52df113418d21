''' <summary>
''' Where a sale line stands in a fiscal document: the document, its position in it, and the values
''' and tax reported for it.
''' </summary>
Public Class cDocumentReference

    ''' <summary>
    ''' The fiscal document number and revision are held apart from the document's own id and
    ''' number.
    ''' </summary>
    Public Property DocumentGuid As String = String.Empty
    Public Property DocumentId As String = String.Empty
    Public Property DocumentNumber As String = String.Empty
    Public Property FiscalDocumentNumber As String = String.Empty
    Public Property FiscalDocumentRevision As Long
    Public Property DocumentType As Integer
    Public Property DocumentCreateDate As Date
    Public Property DocumentBookDate As Date
    Public Property BusinessTransactionType As Integer
    Public Property StoreNumber As String = String.Empty
    Public Property TerminalNumber As String = String.Empty
    Public Property AllocationGroup As String = String.Empty
    ''' <summary>
    ''' The line's position and item type within the document, with its quantity and correction
    ''' status.
    ''' </summary>
    Public Property PositionNumber As Integer
    Public Property ItemType As Integer
    Public Property Qty As Integer
    Public Property CorrectionStatus As cTransItem.eCorrectionType
    ''' <summary>
    ''' A new reference holds eWaiting, the enum's value 0, until it is set to processed or error.
    ''' </summary>
    Public Property ProcessedState As eProcessedState
    ''' <summary>
    ''' Each gross, net and tax value has a Base counterpart, all held as Double.
    ''' </summary>
    Public Property TotalValue As Double
    Public Property GrossValue As Double
    Public Property NetValue As Double
    Public Property TaxValue As Double
    Public Property BaseGrossValue As Double
    Public Property BaseNetValue As Double
    Public Property BaseTaxValue As Double
    Public Property VatIdentification As Long
    Public Property VatPercent As Double

    Public Enum eProcessedState
        eWaiting
        eProcessed
        eError
    End Enum

End Class
