' Pairs a keyboard button with its function record and loyalty reward flags.
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.FunctionFlags

Public Class cRewardKeyButton
    Public m_objButton As KeyboardControl.cButton
    Public m_objFunctionRec As cFunctionsRec
    Public m_objFlags As cLoyaltyRewards
End Class
