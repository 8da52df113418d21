' Works out the selling price of a PLU for a given price level and modifier, returning both the
' price and the price level that supplied it. A price record is taken from the caller or the
' cache, and the condiment or normal price is read from it. A running drinks exchange may then
' replace that price. If the result is still zero, the global options can send it to a fallback
' price level.
Imports CustomControl

Public Class cPriceEngine
    Public Shared Function GetPluValueProc(ByVal objPluPriceRec As EposDatabase.cPluPricesRec, ByVal bIsCondiment As Boolean, ByVal objPLURec As EposDatabase.cPluRec, ByVal iPriceLevel As Integer, ByVal iModifierno As Integer, ByVal objDrinksExchange As PosLink.cDrinksExchangeSending) As PosLink.cGetPluValueResult
        Dim oResult As New cGetPluValueResult
        ' The result keeps the requested level unless the zero-price fallback finds a record at
        ' another level.
        oResult.m_iPriceLevelUsed = iPriceLevel
        If bIsCondiment = True Then
            ' With this option set, condiments are priced like normal items, which also lets the
            ' drinks exchange price them.
            If (EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.IgnoreCondimentValue) = True) Then
                bIsCondiment = False
            End If
        End If
        Dim clsPluPrices As New EposDatabase.cPluPrices
        If objPluPriceRec Is Nothing Then
            ' A record passed in by the caller is used as it stands; only a missing one triggers a
            ' cache lookup by PLU number and level.
            objPluPriceRec = clsPluPrices.FindCache(objPLURec.m_lPluNo, iPriceLevel, False)
        End If
        If objPluPriceRec Is Nothing Then
            ' A blank record stands in when nothing is cached, so the price read below comes out
            ' as 0.
            objPluPriceRec = New EposDatabase.cPluPricesRec
            Try
                objPluPriceRec.SetPrice(iModifierno, 0)
            Catch ex As Exception
            End Try
        End If

        'Condiments use their own set of prices
        If bIsCondiment = True Then
            Try
                ' Any failure reading the price gives 0 rather than an error.
                oResult.m_dPrice = objPluPriceRec.CondimentPrice(iModifierno)
            Catch ex As Exception
                oResult.m_dPrice = 0
            End Try
        Else
            Try
                oResult.m_dPrice = objPluPriceRec.Price(iModifierno)
            Catch ex As Exception
                oResult.m_dPrice = 0
            End Try
        End If


        'Check for DE prices
        If (Not objDrinksExchange Is Nothing) AndAlso objDrinksExchange.Running AndAlso (bIsCondiment = False) AndAlso objDrinksExchange.InPriceLevel(iPriceLevel) Then
            ' If GetPrice returns Nothing, the database price stays.
            Dim objPrice As cDrinksExchangeSending.Prices = objDrinksExchange.GetPrice(objPLURec.m_lPluNo)
            If objPrice IsNot Nothing Then
                oResult.m_dPrice = objPrice.m_dPrice
            End If
        End If

        'Check for zero price overrides
        If oResult.m_dPrice = 0 AndAlso (EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DefaultPriceLevelOn_ZeroPriceProducts) = True) Then
            ' For example, PriceLevelToUseWhenZeroValue = 3 picks level 3, while 0 falls back to
            ' this terminal's DefaultPriceLevel.
            Dim iOverridePriceLevel As Integer = 1
            If EposDatabase.cGlobalOptions.GetOption.PriceLevelToUseWhenZeroValue > 0 Then
                iOverridePriceLevel = EposDatabase.cGlobalOptions.GetOption.PriceLevelToUseWhenZeroValue
            Else
                iOverridePriceLevel = gblOptions.cThisECR.DefaultPriceLevel
            End If

            Dim bIsZeroPrice As Boolean = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.PLUIgnoreZeroPriceFlag)
            ' The fallback runs when the global flag is set or the PLU does not allow zero-price
            ' sales.
            If bIsZeroPrice = False Then bIsZeroPrice = Not objPLURec.m_bAllowZeroPriceSale
            If bIsZeroPrice = True Then
                objPluPriceRec = clsPluPrices.FindCache(objPLURec.m_lPluNo, iOverridePriceLevel, False)
                ' If no record exists at the fallback level, the zero price and the original level
                ' are returned.
                If objPluPriceRec IsNot Nothing Then
                    'All data found
                    oResult.m_iPriceLevelUsed = iOverridePriceLevel
                    If bIsCondiment = False Then
                        Try
                            oResult.m_dPrice = objPluPriceRec.Price(iModifierno)
                        Catch ex As Exception
                            oResult.m_dPrice = 0
                        End Try
                    Else
                        Try
                            oResult.m_dPrice = objPluPriceRec.CondimentPrice(iModifierno)
                        Catch ex As Exception
                            oResult.m_dPrice = 0
                        End Try
                    End If
                End If
            End If
        End If

        Return oResult
    End Function
End Class
