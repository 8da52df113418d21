Public Interface IPluDietReq
End Interface
