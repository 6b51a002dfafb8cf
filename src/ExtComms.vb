''' <summary>
''' Links beside the acquisition board: the external IR thermometer. IR_com(n) is the port of IR
''' thermometer n, 0 when none is fitted; then channel 2 of the board gives the temperature.
''' </summary>
Module ExtComms
    Public Enum COMMS_ENUM
        COMM_IR0
    End Enum

    Public IR_com(COMMS_ENUM.COMM_IR0) As Short

    ''' <summary>
    ''' This build has no link to an IR thermometer, so the reading is always the invalid value
    ''' MAX_TC_VAL, which GetTempStr shows as "---".
    ''' </summary>
    Public Function COMM_Get_CH_Value(ByVal device As COMMS_ENUM, ByVal pNext As Integer) As Single
        Return MAX_TC_VAL
    End Function
End Module
