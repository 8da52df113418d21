' Keeps a list of bit entries and uses it both to build a byte and to test a byte read from a
' device. Each entry pairs a bit number from 1 to 8, where 1 is the least significant bit, with a
' wanted value. AddBit and SetBitValue fill the list and Reset empties it. GetBitValue folds the
' True entries into a byte through SetBit, IsClosed checks every entry against a given byte, and
' BitValue reports the first entry found for one bit. Entries stay in the order they were added,
' and duplicates are not merged.
Option Explicit On

Partial Public Class cCashDraw2

    Partial Public Class cBitMask

#Region "Members"
        ''' <summary>
        ''' Holds cBit entries in the order they were added. AddBit appends to it, and Reset and
        ''' SetBitValue clear it.
        ''' </summary>
        Private m_arrBits As ArrayList
#End Region

#Region "Class cBit"
        Public Class cBit
            ''' <summary>
            ''' Each member holds the bit position from 1 to 8, not the bit's weight. The weight
            ''' appears only in the name, so eBit5_016 has the value 5 and stands for the bit worth
            ''' 16.
            ''' </summary>
            Public Enum eBit
                eBit1_001 = 1
                eBit2_002 = 2
                eBit3_004 = 3
                eBit4_008 = 4
                eBit5_016 = 5
                eBit6_032 = 6
                eBit7_064 = 7
                eBit8_128 = 8
            End Enum

            ''' <summary>
            ''' A True here means IsClosed requires the bit to be 1, and GetBitValue sets that bit.
            ''' </summary>
            Public m_eBitToCheck As cCashDraw2.cBitMask.cBit.eBit
            Public m_bValue As Boolean

            Public Sub New(ByVal eNumBit As cCashDraw2.cBitMask.cBit.eBit, ByVal bValue As Boolean)
                m_eBitToCheck = eNumBit
                m_bValue = bValue
            End Sub
        End Class
#End Region

        Public Sub New()
            m_arrBits = New ArrayList
        End Sub

#Region "Bits"
        ''' <summary>Adds a bit to test (IsClosed) or to set (GetBitValue, when bValue is True).</summary>
        Public Sub AddBit(ByVal eNumBit As cBit.eBit, ByVal bValue As Boolean)
            m_arrBits.Add(New cBit(eNumBit, bValue))
        End Sub

        Public Sub Reset()
            m_arrBits.Clear()
        End Sub

        ''' <summary>The byte with every bit added as True set, e.g. bits 1 and 5 give 17.</summary>
        Public Function GetBitValue() As Byte
            Dim iVal As Byte = 0
            For Each ob As cBit In m_arrBits
                ' Entries added as False are skipped, so they never clear a bit here. With no True
                ' entries the result is 0.
                If ob.m_bValue Then iVal = SetBit(iVal, CByte(ob.m_eBitToCheck), True)
            Next
            Return iVal
        End Function

        ''' <summary>Replaces the bits by those set in iVal, each added as True.</summary>
        Public Sub SetBitValue(ByVal iVal As Byte)
            ' The list is cleared first, so any False entries added earlier are lost and only the
            ' set bits of iVal remain.
            m_arrBits.Clear()
            For iBit As Integer = 1 To 8
                ' Shifts a 1 to position iBit, so iBit 5 gives mask 16. For iVal 17 this adds bits
                ' 1 and 5.
                If (iVal And (1 << (iBit - 1))) <> 0 Then AddBit(CType(iBit, cBit.eBit), True)
            Next
        End Sub

        ''' <summary>eOn or eOff as the bit was added, eNotSet when it wasn't.</summary>
        Public Function BitValue(ByVal eNumBit As cBit.eBit) As eBitVal
            For Each ob As cBit In m_arrBits
                ' If the same bit was added more than once, the first entry wins.
                If ob.m_eBitToCheck = eNumBit Then Return If(ob.m_bValue, eBitVal.eOn, eBitVal.eOff)
            Next
            Return eBitVal.eNotSet
        End Function
#End Region

#Region "Enum eBitVal"
        ''' <summary>
        ''' eNotSet is 0, so an uninitialised eBitVal reads as not set.
        ''' </summary>
        Public Enum eBitVal
            eNotSet
            eOn
            eOff
        End Enum
#End Region

#Region "SetBit"
        Public Shared Function SetBit(ByVal iVal As Byte, ByVal iBit As Byte, ByVal bSet As Boolean) As Byte
            Dim szBinVal As String
            Dim szVal As String

            ' Works on an 8-character binary string with the most significant bit first, so bit n
            ' sits at character 9 - n. PadLeft keeps small values 8 characters long.
            szBinVal = Convert.ToString(iVal, 2)
            szBinVal = szBinVal.PadLeft(8, CChar("0"))
            szVal = "1"
            If bSet = False Then szVal = "0"
            ' An iBit outside 1 to 8 matches no case, and iVal comes back unchanged. Example: iVal
            ' 4, iBit 1 and bSet True turn "00000100" into "00000101", which is 5.
            Select Case iBit
                Case 1 : Mid(szBinVal, 8, 1) = szVal
                Case 2 : Mid(szBinVal, 7, 1) = szVal
                Case 3 : Mid(szBinVal, 6, 1) = szVal
                Case 4 : Mid(szBinVal, 5, 1) = szVal
                Case 5 : Mid(szBinVal, 4, 1) = szVal
                Case 6 : Mid(szBinVal, 3, 1) = szVal
                Case 7 : Mid(szBinVal, 2, 1) = szVal
                Case 8 : Mid(szBinVal, 1, 1) = szVal
            End Select
            Return CByte(Convert.ToInt64(szBinVal, 2))

        End Function
#End Region

#Region "IsClosed"
        ''' <summary>
        ''' Returns True only when every listed bit in iValue has the value it was added with, and
        ''' an empty list returns True. Example: with bit 4 listed as False and iValue 8, the string
        ''' is "00001000" and character 5 is "1", so the result is False.
        ''' </summary>
        Public Function IsClosed(ByVal iValue As Byte) As Boolean
            Dim szBinVal As String
            Dim ob As cBit
            Dim bcheckValue As Boolean

            szBinVal = Convert.ToString(iValue, 2)
            szBinVal = szBinVal.PadLeft(8, CChar("0"))
            ' Entries are checked in order and the first mismatch ends the check. Two entries for
            ' one bit with opposite values therefore always fail.
            For Each ob In Me.m_arrBits
                Select Case ob.m_eBitToCheck
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit1_001
                        If Mid(szBinVal, 8, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit2_002
                        If Mid(szBinVal, 7, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit3_004
                        If Mid(szBinVal, 6, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit4_008
                        If Mid(szBinVal, 5, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit5_016
                        If Mid(szBinVal, 4, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit6_032
                        If Mid(szBinVal, 3, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit7_064
                        If Mid(szBinVal, 2, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                    Case cCashDraw2.cBitMask.cBit.eBit.eBit8_128
                        If Mid(szBinVal, 1, 1) = "1" Then bcheckValue = True Else bcheckValue = False
                        If ob.m_bValue <> bcheckValue Then Return False
                End Select
            Next
            Return True
        End Function
#End Region

    End Class

End Class
