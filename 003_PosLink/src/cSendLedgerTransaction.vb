''' <summary>
''' Writes ledger export files for one transaction through EposDatabase.cSalesFileWriter. Each
''' uncorrected deposit media line produces a "DEP" file, and each uncorrected pay-total media line
''' produces an "LGR" file. The constructor stores the transaction, its identifiers and a timestamp,
''' and Start must then be called to write anything. Each file has an H header built from its media
''' line's StringData1. It then has one D line for each distinct line type and offset, summing every
''' uncorrected subtotal item of the whole transaction. It ends with an O line when the media's base
''' value differs from the D total.
''' </summary>
Public Class cSendLedgerTransaction

    ''' <summary>
    ''' Start only checks this for being non-empty; the company written to the H line comes from the
    ''' media line's StringData1.
    ''' </summary>
    Private m_szCompany As String
    ''' <summary>
    ''' The business date with the clock time taken at construction, passed to each
    ''' cSalesFileWriter.
    ''' </summary>
    Private m_dtDateTime As Date
    Private m_szLocation As String
    Private m_iEcrNo As Integer
    Private m_iSessionNo As Integer
    Private m_bOffLineSchemeType As Boolean
    Private m_lTransNo As Long
    Private m_iTransPos As Integer
    Private m_bTraining As Boolean
    Private m_bEngineer As Boolean
    Private m_arrLines As ArrayList = New ArrayList
    Private m_szHeader As String = String.Empty
    Private m_objTrans As EposDatabase.cTransaction

    Private m_szTransGUID As String = String.Empty

    ''' <summary>
    ''' Does nothing unless company and location are non-empty, the ECR number is above zero and a
    ''' transaction is set. It writes one file per qualifying media line.
    ''' </summary>
    Public Sub Start()

        'Example layout :
        './G32/G32L01/LTG/20030301213220.LGR
        'Contents :
        '###PosLink file DataForLTG     ### Main header line         'x
        'H#G32#G32L01#1#20030301070000#PosLink#3.15.0.5#1#006#006#   ### File header line          'x
        'O#            3#0#     1#   -4.9901#                         ###QTY 0 for CRPT
        'D#            3#0#    1#  1.2000#  0.1998#                    ###RPT

        Dim eType As EposDatabase.cMediaRec.eNumMediaTypes

        If Me.m_szCompany.Length > 0 And Me.m_szLocation.Length > 0 And Me.m_iEcrNo > 0 And Not Me.m_objTrans Is Nothing Then

            ''Filter

            Dim objLedger As ArrayList = New ArrayList
            Dim objDeposit As ArrayList = New ArrayList

            ' Runs before any line item is read; its return value is not used.
            m_objTrans.SaleTotal(True, True)

            ' Only media lines are gathered here. The item lines written to each file come from
            ' ClonedItemsArray further down.
            Dim objLineItems2 As ArrayList = m_objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.eMedia)

            If objLineItems2 IsNot Nothing Then
                If objLineItems2.Count > 0 Then

                    For Each e As EposDatabase.cTransItem In objLineItems2

                        ' Error-corrected media lines are skipped. SalesGroup is read as a media
                        ' type, and any type other than eDeposit or ePayTotal is ignored.
                        If e.ErrorCorrected = False Then '+++VOID
                            eType = CType(e.SalesGroup, EposDatabase.cMediaRec.eNumMediaTypes)
                            Select Case eType
                                Case EposDatabase.cMediaRec.eNumMediaTypes.eDeposit
                                    objDeposit.Add(e)
                                Case EposDatabase.cMediaRec.eNumMediaTypes.ePayTotal
                                    objLedger.Add(e)
                            End Select
                        End If
                    Next

                Else
                    'Empty
                End If
            End If

            ' Each deposit line writes its own file. Two deposit lines therefore give two DEP
            ' files, each listing the whole transaction.
            If objDeposit.Count > 0 Then

                For Each m As EposDatabase.cTransItem In objDeposit


                    Dim szPData As String = String.Empty

                    Dim j() As String
                    ' StringData1 must hold exactly four comma-separated fields, read in order
                    ' into lCompany, lLoc, lEcrNo and lRecId. Any other count skips this media
                    ' line without writing.
                    j = m.StringData1.Split(","c)
                    If j.Length = 4 Then
                        Dim lCompany As Long = 0
                        Dim lLoc As Long = 0
                        Dim lEcrNo As Long = 0
                        Dim lRecId As Long = 0

                        ' The conversions stop at the first failure and keep the values already
                        ' parsed. For example, "5,12,3,x" leaves lRecId at 0, but the file is
                        ' still written.
                        Try
                            lCompany = CLng(j(0))
                            lLoc = CLng(j(1))
                            lEcrNo = CLng(j(2))
                            lRecId = CLng(j(3))
                        Catch ex As Exception

                        End Try

                        ' A zero or unparseable company, location or ECR skips the file, while a
                        ' zero record id does not.
                        If lCompany > 0 AndAlso lLoc > 0 AndAlso lEcrNo > 0 Then

                            ' A fresh table and total for each media line, so amounts never carry
                            ' over from one file into the next.
                            Dim objIgnoreOffsets As New Hashtable
                            Dim dTotalL As Decimal = 0

                            ' The writer is keyed by this till's ECR and session numbers, not by
                            ' lEcrNo from the media line.
                            Dim objWr As EposDatabase.cSalesFileWriter = New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.eLedgerTransaction, gblOptions.szAppPath, m_dtDateTime, Me.m_iEcrNo, Me.m_iSessionNo, "DEP")
                            If objWr.OpenFile() Then

                                szPData = String.Empty
                                ' Every field, the last included, is followed by ChrW(31). The
                                ' seventh field is "2" in DEP files and "1" in LGR files.
                                szPData = szPData & "H" & ChrW(31)
                                szPData = szPData & lCompany & ChrW(31)
                                szPData = szPData & lLoc & ChrW(31)
                                szPData = szPData & lEcrNo & ChrW(31)
                                szPData = szPData & lRecId & ChrW(31)
                                szPData = szPData & gblOptions.szVersionString & ChrW(31)
                                szPData = szPData & "2" & ChrW(31)
                                szPData = szPData & m_lTransNo & ChrW(31)
                                szPData = szPData & m_iTransPos & ChrW(31)
                                szPData = szPData & m_szTransGUID & ChrW(31)

                                objWr.WriteLine(szPData)

                                ' Every uncorrected item that adds to the subtotal is included,
                                ' not only the items tied to this media line.
                                For Each cItem As EposDatabase.cTransItem In m_objTrans.ClonedItemsArray


                                    If cItem.ErrorCorrected = False Then
                                        If cItem.AddToSubTotal = True Then

                                            ' The key joins line type and offset, so line type 1
                                            ' at offset 42 gives "1:42". Repeated lines for the
                                            ' same key merge into one record.
                                            Dim szKey As String = CStr(CInt(cItem.LineType)) & ":" & CStr(cItem.Offset)

                                            Dim objD As cLedgerItemRec

                                            If objIgnoreOffsets.ContainsKey(szKey) Then
                                                objD = CType(objIgnoreOffsets(szKey), cLedgerItemRec)
                                            Else
                                                objD = New cLedgerItemRec(cItem.LineType, cItem.Offset)
                                                objIgnoreOffsets.Add(szKey, objD)
                                            End If

                                            ' A refunded line keeps its quantity, value and tax as sold: it goes in against them.
                                            Dim iSign As Integer = If(cItem.Refunded, -1, 1)
                                            ' For example, a sale of 2 at 3.00 plus a refund of 1
                                            ' at 1.50 under the same key leaves quantity 1, value
                                            ' 1.50.
                                            objD.AddValues(iSign * cItem.Quantity, CDec(iSign * cItem.TotalValue), iSign * cItem.TotalTax)

                                        End If

                                    End If
                                Next

                                If objIgnoreOffsets.Count > 0 Then

                                    ' A Hashtable does not enumerate in insertion order, so the D
                                    ' lines may come out in any order.
                                    For Each de As DictionaryEntry In objIgnoreOffsets

                                        Dim objC As cLedgerItemRec
                                        objC = CType(de.Value, cLedgerItemRec)

                                        szPData = String.Empty
                                        szPData = szPData & "D" & ChrW(31)
                                        szPData = szPData & CInt(objC.m_eLineType) & ChrW(31)
                                        szPData = szPData & objC.m_lOffset & ChrW(31)
                                        szPData = szPData & objC.m_iQty & ChrW(31)
                                        szPData = szPData & objC.m_dTotalVal & ChrW(31)
                                        szPData = szPData & objC.m_dTotalTax & ChrW(31)

                                        ' Only values are totalled here; tax does not take part in
                                        ' the O line check.
                                        dTotalL = dTotalL + objC.m_dTotalVal

                                        objWr.WriteLine(szPData)

                                    Next

                                End If

                                Dim dTotalDiff As Decimal

                                ' For example, a MediaBaseValue of 10.00 against D values
                                ' totalling 9.50 writes an O line carrying 0.50. When the two are
                                ' equal, no O line is written.
                                dTotalDiff = CDec(m.MediaBaseValue - dTotalL)

                                If dTotalDiff <> 0 Then
                                    szPData = String.Empty
                                    szPData = szPData & "O" & ChrW(31)
                                    szPData = szPData & "3" & ChrW(31)
                                    szPData = szPData & "0" & ChrW(31)
                                    szPData = szPData & "1" & ChrW(31)
                                    szPData = szPData & dTotalDiff & ChrW(31)

                                    objWr.WriteLine(szPData)

                                End If

                            End If
                            objWr.CloseFile()

                        End If

                    End If


                Next
            End If

            ' Mirrors the deposit loop, except that the file tag is "LGR" and the header flag is
            ' "1".
            If objLedger.Count > 0 Then

                For Each m As EposDatabase.cTransItem In objLedger


                    Dim szPData As String = String.Empty

                    Dim j() As String
                    j = m.StringData1.Split(","c)
                    If j.Length = 4 Then
                        Dim lCompany As Long = 0
                        Dim lLoc As Long = 0
                        Dim lEcrNo As Long = 0
                        Dim lRecId As Long = 0

                        Try
                            lCompany = CLng(j(0))
                            lLoc = CLng(j(1))
                            lEcrNo = CLng(j(2))
                            lRecId = CLng(j(3))
                        Catch ex As Exception

                        End Try

                        If lCompany > 0 AndAlso lLoc > 0 AndAlso lEcrNo > 0 Then

                            Dim objIgnoreOffsets As New Hashtable
                            Dim dTotalL As Decimal = 0

                            Dim objWr As EposDatabase.cSalesFileWriter = New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.eLedgerTransaction, gblOptions.szAppPath, m_dtDateTime, Me.m_iEcrNo, Me.m_iSessionNo, "LGR")
                            If objWr.OpenFile() Then

                                szPData = String.Empty
                                szPData = szPData & "H" & ChrW(31)
                                szPData = szPData & lCompany & ChrW(31)
                                szPData = szPData & lLoc & ChrW(31)
                                szPData = szPData & lEcrNo & ChrW(31)
                                szPData = szPData & lRecId & ChrW(31)
                                szPData = szPData & gblOptions.szVersionString & ChrW(31)
                                szPData = szPData & "1" & ChrW(31)
                                szPData = szPData & m_lTransNo & ChrW(31)
                                szPData = szPData & m_iTransPos & ChrW(31)
                                szPData = szPData & m_szTransGUID & ChrW(31)

                                objWr.WriteLine(szPData)

                                For Each cItem As EposDatabase.cTransItem In m_objTrans.ClonedItemsArray


                                    If cItem.ErrorCorrected = False Then
                                        If cItem.AddToSubTotal = True Then

                                            Dim szKey As String = CStr(CInt(cItem.LineType)) & ":" & CStr(cItem.Offset)

                                            Dim objD As cLedgerItemRec

                                            If objIgnoreOffsets.ContainsKey(szKey) Then
                                                objD = CType(objIgnoreOffsets(szKey), cLedgerItemRec)
                                            Else
                                                objD = New cLedgerItemRec(cItem.LineType, cItem.Offset)
                                                objIgnoreOffsets.Add(szKey, objD)
                                            End If

                                            ' A refunded line keeps its quantity, value and tax as sold: it goes in against them.
                                            Dim iSign As Integer = If(cItem.Refunded, -1, 1)
                                            objD.AddValues(iSign * cItem.Quantity, CDec(iSign * cItem.TotalValue), iSign * cItem.TotalTax)

                                        End If

                                    End If
                                Next

                                If objIgnoreOffsets.Count > 0 Then

                                    For Each de As DictionaryEntry In objIgnoreOffsets

                                        Dim objC As cLedgerItemRec
                                        objC = CType(de.Value, cLedgerItemRec)

                                        szPData = String.Empty
                                        szPData = szPData & "D" & ChrW(31)
                                        szPData = szPData & CInt(objC.m_eLineType) & ChrW(31)
                                        szPData = szPData & objC.m_lOffset & ChrW(31)
                                        szPData = szPData & objC.m_iQty & ChrW(31)
                                        szPData = szPData & objC.m_dTotalVal & ChrW(31)
                                        szPData = szPData & objC.m_dTotalTax & ChrW(31)

                                        dTotalL = dTotalL + objC.m_dTotalVal

                                        objWr.WriteLine(szPData)

                                    Next

                                End If

                                Dim dTotalDiff As Decimal

                                ' Compared against this pay-total line's own MediaBaseValue, so
                                ' each LGR file balances on its own.
                                dTotalDiff = CDec(m.MediaBaseValue - dTotalL)

                                If dTotalDiff <> 0 Then
                                    szPData = String.Empty
                                    szPData = szPData & "O" & ChrW(31)
                                    szPData = szPData & "3" & ChrW(31)
                                    szPData = szPData & "0" & ChrW(31)
                                    szPData = szPData & "1" & ChrW(31)
                                    szPData = szPData & dTotalDiff & ChrW(31)

                                    objWr.WriteLine(szPData)

                                End If

                            End If
                            objWr.CloseFile()

                        End If

                    End If


                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Only stores the inputs; Start does the work. The transaction reference is kept as passed, so
    ''' changes made to it before Start runs appear in the files.
    ''' </summary>
    Public Sub New(ByRef objTrans As EposDatabase.cTransaction, ByVal iTransactionPos As Integer, ByVal lTransNo As Long, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szTransGUID As String, ByVal iSessionNo As Integer)

        Me.m_szCompany = szCompanyCode
        m_szLocation = szLocation
        m_iEcrNo = iEcrNo
        Me.m_iSessionNo = iSessionNo
        m_objTrans = objTrans
        m_lTransNo = lTransNo
        m_iTransPos = iTransactionPos
        m_szTransGUID = szTransGUID

        ' Takes the business date's year, month and day with the current hour, minute and second.
        ' If building that date throws, the plain current date and time is used.
        Try
            m_dtDateTime = New Date(gblOptions.cThisECR.BusinessDate.Year, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second)
        Catch ex As Exception
            m_dtDateTime = DateTime.Now()
        End Try

    End Sub

    ''' <summary>
    ''' Running totals for one line type and offset, filled by AddValues as each matching item is
    ''' met.
    ''' </summary>
    Private Class cLedgerItemRec

        Public m_eLineType As EposDatabase.cTransItem.eLineTypes
        Public m_lOffset As Long
        Public m_iQty As Integer
        Public m_dTotalVal As Decimal
        Public m_dTotalTax As Double

        Public Sub New(ByVal eLineType As EposDatabase.cTransItem.eLineTypes, ByVal lOffset As Long)
            Me.m_eLineType = eLineType
            Me.m_lOffset = lOffset
        End Sub

        ''' <summary>
        ''' The amounts arrive already signed, so refunds reduce the totals; tax accumulates as
        ''' Double while the value accumulates as Decimal.
        ''' </summary>
        Public Sub AddValues(ByVal iQty As Integer, ByVal dVal As Decimal, ByVal dTax As Double)
            Me.m_iQty += iQty
            Me.m_dTotalVal += dVal
            Me.m_dTotalTax += dTax
        End Sub
    End Class

End Class
