' Implementers get a cStockNetConnection.cResponse by reference, so they may fill it in or replace
' the caller's object.
Imports System.Drawing.Printing
Imports PosLink.cStockNetConnection
Namespace Classes.GetPosData
Interface IPosDataFormatter
    Sub GetPosData(ByRef objResponse As cStockNetConnection.cResponse)
End Interface
End Namespace
