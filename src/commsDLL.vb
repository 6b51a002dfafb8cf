''' <summary>
''' Declares the native entry points of COMM32.dll for opening and closing a numbered port, reading
''' scaled or raw channel values, querying the FIFO, starting and stopping recording, setting a
''' per-channel scale and offset, and sending text commands. It also holds constants shared across
''' the program for the PWM range, the ADC range and sample timing. Private registry-reading
''' functions from advapi32.dll are declared alongside, with the access-right constants they take.
''' </summary>
Module commsDLL

    Public Declare Function COMM_Open_Connection Lib "COMM32.dll" (ByVal port As Short) As Short
    Public Declare Sub COMM_Close_Connection Lib "COMM32.dll" ()

    Public Declare Function COMM_Get_CH_Value Lib "COMM32.dll" (ByVal ch As Short, ByVal pNext As Integer) As Single
    Public Declare Function COMM_Get_CH_Raw Lib "COMM32.dll" (ByVal ch As Short) As Integer
    Public Declare Function COMM_Get_FIFO_Size Lib "COMM32.dll" () As Short
    Public Declare Sub COMM_Start_Record Lib "COMM32.dll" ()
    Public Declare Sub COMM_Stop_Record Lib "COMM32.dll" ()
    Public Declare Sub COMM_Set_Scales Lib "COMM32.dll" (ByVal ch As Short, ByVal newScale_ As Single, ByVal newOffset As Single)

    Public Declare Sub COMM_Output Lib "COMM32.dll" (ByVal c As String)
    Public Declare Function COMM_Is_Connected Lib "COMM32.dll" () As Short
    Public Declare Function COMM_Get_Text_Msg Lib "COMM32.dll" (ByVal msg As System.Text.StringBuilder) As Short 'msg is an array of BYTES

    ''' <summary>
    ''' Shared port number, kept as a Short so it matches the parameter type of
    ''' COMM_Open_Connection.
    ''' </summary>
    Public port As Short

    ''' <summary>
    ''' Both limits are 1023, the largest value that fits in ten bits.
    ''' </summary>
    Public Const MAX_PWM As Short = 1023
    Public Const POT_ADC_RESOLUTION As Short = 1023
    Public Const SAMPLES_PER_SECOND As Short = 1000 'samples/sec
    ''' <summary>
    ''' DT is the reciprocal of SAMPLES_PER_SECOND (1 / 1000 = 0.001 s), so the two must change
    ''' together.
    ''' </summary>
    Public Const DT As Double = 0.001 'sec per tick

    Public Const CMD_RUN As String = "R"
    Public Const CMD_STOP As String = "S"


    Private Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByVal phkResult As Integer) As Integer
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Private Declare Function RegEnumValue Lib "advapi32.dll" Alias "RegEnumValueA" (ByVal hKey As Integer, ByVal dwIndex As Integer, ByVal lpValueName As String, ByVal lpcbValueName As Integer, ByVal lpReserved As Integer, ByVal lpType As Integer, ByVal lpData As String, ByVal lpcbData As Integer) As Integer

    Private Const READ_CONTROL As Integer = &H20000
    Private Const HKEY_LOCAL_MACHINE As Integer = &H80000002
    Private Const KEY_QUERY_VALUE As Integer = &H1
    Private Const KEY_ENUMERATE_SUB_KEYS As Integer = &H8
    Private Const KEY_NOTIFY As Integer = &H10

    Private Const SYNCHRONIZE As Integer = &H100000
    Private Const STANDARD_RIGHTS_READ As Integer = READ_CONTROL
    ''' <summary>
    ''' Evaluates to &amp;H20019 (&amp;H20000 Or &amp;H1 Or &amp;H8 Or &amp;H10); masking off
    ''' SYNCHRONIZE removes nothing here because none of those bits overlap it.
    ''' </summary>
    Private Const KEY_READ As Integer = ((STANDARD_RIGHTS_READ Or KEY_QUERY_VALUE Or KEY_ENUMERATE_SUB_KEYS Or KEY_NOTIFY) And (Not SYNCHRONIZE))

    Private Const ERROR_SUCCESS As Long = 0
    Private Const ERROR_NO_MORE_ITEMS As Long = 259
    Private Const REG_DWORD As Integer = 4
End Module
