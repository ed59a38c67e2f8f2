' Return codes of the forms' functions (0 = success, 1 = failure, as elsewhere in the program).
Module modReturnCodes
    Public Const RET_SUCCESS As Integer = 0
    Public Const RET_FAIL As Integer = 1
End Module
