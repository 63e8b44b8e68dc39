''' <summary>
''' Declares the native functions a MIFARE card demo calls on a reader DLL, plus a project-wide flag
''' for whether the port is open. Each card function takes the device handle as icdev. The usual
''' ISO/IEC 14443 card flow is request, anticollision, select, then authentication before block
''' reads or writes, and halt at the end.
''' </summary>
Module Module1
    ''' <summary>
    ''' Every reader call is loaded from PelteNiaHID.dll at first use, so a missing DLL throws
    ''' DllNotFoundException then, not at startup.
    ''' </summary>
    Declare Function rf_init_com Lib "PelteNiaHID.dll" (ByVal icdev As Short, ByVal port As Integer, ByVal baud As Integer) As Integer

    Declare Function rf_ClosePort Lib "PelteNiaHID.dll" () As Integer

    Declare Function rf_request Lib "PelteNiaHID.dll" (ByVal icdev As Short, ByVal model As Byte, ByRef TagType As Short) As Integer

    ''' <summary>
    ''' ByRef Byte parameters receive the address of the argument, so passing the first element of a
    ''' Byte array lets the DLL fill that array with the serial number and its length.
    ''' </summary>
    Declare Function rf_anticoll Lib "PelteNiaHID.dll" (ByVal icdev As Short, ByVal bcnt As Byte, ByRef ppsnr As Byte, ByRef pRLength As Byte) As Integer

    Declare Function rf_select Lib "PelteNiaHID.dll" (ByVal icdev As Short, ByRef pSnr As Byte, ByVal srclen As Byte, ByRef size As Byte) As Integer

    Declare Function rf_M1_authentication2 Lib "PelteNiaHID.dll" (ByVal icdev As Short, ByVal model As Byte, ByVal block As Byte, ByRef key As Byte) As Integer

    ''' <summary>
    ''' The block data comes back through buff, and its length through pLen.
    ''' </summary>
    Declare Function rf_M1_read Lib "PelteNiaHID.dll" (ByVal icdev As Short, ByVal block As Byte, ByRef buff As Byte, ByRef pLen As Byte) As Integer

    Declare Function rf_M1_write Lib "PelteNiaHID.dll" (ByVal icdev As Short, ByVal block As Byte, ByRef buff As Byte) As Integer

    Declare Function rf_halt Lib "PelteNiaHID.dll" (ByVal icdev As Short) As Integer

    Declare Function Beep Lib "kernel32" (ByVal dwFreq As Long, ByVal dwDuration As Long) As Integer

    ''' <summary>
    ''' Public module members are visible across the project without qualification, so any form can
    ''' check or set this flag.
    ''' </summary>
    Public comOpen As Integer 'COM port opened(1) or not(0)

End Module
