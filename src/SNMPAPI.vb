''' <summary>
''' Declarations of the WinSNMP calls (wsnmp32.dll) that the form makes, with the structures they
''' pass and the descriptions of WinSNMP's error codes.
''' </summary>
Public Class SNMPAPI

    ''' <summary>
    ''' Mirrors WinSNMP's smiOID: len is the number of sub-identifiers and ptr points at that many
    ''' 32-bit values, which SnmpStrToOid and SnmpGetVb fill in.
    ''' </summary>
    Public Structure smiOID
        Public len As Integer
        Public ptr As IntPtr
    End Structure

    ''' <summary>
    ''' Same shape as smiOID, but len counts bytes; SnmpStrToContext takes the community name in
    ''' this form.
    ''' </summary>
    Public Structure smiOCTETS
        Public len As Integer
        Public ptr As IntPtr
    End Structure

    ''' <summary>
    ''' For OCTET STRING values valueA is the length and valueB points at the bytes; for integer
    ''' values valueA holds the number.
    ''' </summary>
    Public Structure smiVALUE
        ''' <summary>
        ''' The syntax code tells the library which member of its value union to read, and valueA
        ''' and valueB lay that union out as a length or number followed by a pointer.
        ''' </summary>
        Public syntax As Integer
        Public valueA As Integer
        Public valueB As IntPtr
    End Structure

    ''' <summary>
    ''' lpClientData is the pointer given to SnmpCreateSession; a method that takes it As Object
    ''' fits too, since an IntPtr widens to Object.
    ''' </summary>
    Public Delegate Function SNMPAPI_CALLBACK_DELEGATE(ByVal hSession As IntPtr, ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer, ByVal lpClientData As IntPtr) As Integer

    ''' <summary>
    ''' All five arguments are outputs: the library writes its version, level and current modes into
    ''' them. Each successful call must be matched by one SnmpCleanup.
    ''' </summary>
    Public Declare Function SnmpStartup Lib "wsnmp32.dll" (ByRef nMajorVersion As Integer, ByRef nMinorVersion As Integer, ByRef nLevel As Integer, ByRef nTranslateMode As Integer, ByRef nRetransmitMode As Integer) As Integer
    ''' <summary>
    ''' Returns 1 while a startup is still open to undo; the tests call it until it stops returning
    ''' 1.
    ''' </summary>
    Public Declare Function SnmpCleanup Lib "wsnmp32.dll" () As Integer
    ''' <summary>
    ''' With a session handle it reports that session's last error; the code it returns can be
    ''' turned into text with SnmpApiErrorDescriptions.
    ''' </summary>
    Public Declare Function SnmpGetLastError Lib "wsnmp32.dll" (ByVal hSession As IntPtr) As Integer
    Public Declare Function SnmpSetTranslateMode Lib "wsnmp32.dll" (ByVal nTranslateMode As Integer) As Integer
    Public Declare Function SnmpSetRetransmitMode Lib "wsnmp32.dll" (ByVal nRetransmitMode As Integer) As Integer
    ''' <summary>
    ''' The delegate passed as fCallBack must stay referenced by managed code for the life of the
    ''' session, since the garbage collector cannot see the native copy. The returned handle is zero
    ''' on failure.
    ''' </summary>
    Public Declare Function SnmpCreateSession Lib "wsnmp32.dll" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal fCallBack As SNMPAPI_CALLBACK_DELEGATE, ByVal lpClientData As IntPtr) As IntPtr
    Public Declare Function SnmpClose Lib "wsnmp32.dll" (ByVal hSession As IntPtr) As Integer
    ''' <summary>
    ''' Declare without Unicode marshals entity as an ANSI string holding the agent's address.
    ''' </summary>
    Public Declare Function SnmpStrToEntity Lib "wsnmp32.dll" (ByVal hSession As IntPtr, ByVal entity As String) As IntPtr
    Public Declare Function SnmpStrToContext Lib "wsnmp32.dll" (ByVal hSession As IntPtr, ByRef octetString As smiOCTETS) As IntPtr
    ''' <summary>
    ''' On success returns the count of sub-identifiers written into dstOID; on failure returns 0.
    ''' </summary>
    Public Declare Function SnmpStrToOid Lib "wsnmp32.dll" (ByVal str As String, ByRef dstOID As smiOID) As Integer
    Public Declare Function SnmpCreateVbl Lib "wsnmp32.dll" (ByVal hSession As IntPtr, ByRef name As smiOID, ByRef value As smiVALUE) As IntPtr
    ''' <summary>
    ''' A request_id of 0 lets the library choose the id; error_status and error_index are 0 for
    ''' outgoing requests.
    ''' </summary>
    Public Declare Function SnmpCreatePdu Lib "wsnmp32.dll" (ByVal hSession As IntPtr, ByVal PDU_type As Integer, ByVal request_id As Integer, ByVal error_status As Integer, ByVal error_index As Integer, ByVal varbindlist As IntPtr) As IntPtr
    ''' <summary>
    ''' Only queues the message; the reply comes later through the session and is read with
    ''' SnmpRecvMsg.
    ''' </summary>
    Public Declare Function SnmpSendMsg Lib "wsnmp32.dll" (ByVal hSession As IntPtr, ByVal srcEntity As IntPtr, ByVal dstEntity As IntPtr, ByVal context As IntPtr, ByVal PDU As IntPtr) As Integer
    Public Declare Function SnmpRecvMsg Lib "wsnmp32.dll" (ByVal hSession As IntPtr, ByRef srcEntity As IntPtr, ByRef dstEntity As IntPtr, ByRef context As IntPtr, ByRef PDU As IntPtr) As Integer
    Public Declare Function SnmpGetPduData Lib "wsnmp32.dll" (ByVal PDU As IntPtr, ByRef PDU_type As Integer, ByRef request_id As Integer, ByRef error_status As Integer, ByRef error_index As Integer, ByRef varbindlist As IntPtr) As Integer
    Public Declare Function SnmpCountVbl Lib "wsnmp32.dll" (ByVal vbl As IntPtr) As Integer
    ''' <summary>
    ''' Indexes run from 1 to SnmpCountVbl's result; an index outside that range gives error 7
    ''' (SNMPAPI_INDEX_INVALID).
    ''' </summary>
    Public Declare Function SnmpGetVb Lib "wsnmp32.dll" (ByVal vbl As IntPtr, ByVal index As Integer, ByRef name As smiOID, ByRef value As smiVALUE) As Integer

    ''' <summary>
    ''' Codes 2 to 20 are API errors, 99 is the general error, and 100 to 109 and 199 come from the
    ''' transport layer. Any other code, including 0 and 1, falls to Case Else, so 42 gives "Unknown
    ''' WinSNMP error 42". The tests wait for these exact strings, so rewording a case changes what
    ''' they look for. The function is an instance member, so callers need an SNMPAPI object.
    ''' </summary>
    Public Function SnmpApiErrorDescriptions(ByVal pErrorCode As Integer) As String
        Select Case pErrorCode
            Case 2 : Return "SNMPAPI_ALLOC_ERROR: memory could not be allocated"
            Case 3 : Return "SNMPAPI_CONTEXT_INVALID: the context handle is not valid"
            Case 4 : Return "SNMPAPI_CONTEXT_UNKNOWN: the context could not be resolved"
            Case 5 : Return "SNMPAPI_ENTITY_INVALID: the entity handle is not valid"
            Case 6 : Return "SNMPAPI_ENTITY_UNKNOWN: the entity could not be resolved"
            Case 7 : Return "SNMPAPI_INDEX_INVALID: the index is out of range"
            Case 8 : Return "SNMPAPI_NOOP: there was nothing to do"
            Case 9 : Return "SNMPAPI_OID_INVALID: the object identifier is not valid"
            Case 10 : Return "SNMPAPI_OPERATION_INVALID: the operation is not supported"
            Case 11 : Return "SNMPAPI_OUTPUT_TRUNCATED: the output buffer was too small"
            Case 12 : Return "SNMPAPI_PDU_INVALID: the PDU handle or type is not valid"
            Case 13 : Return "SNMPAPI_SESSION_INVALID: the session handle is not valid"
            Case 14 : Return "SNMPAPI_SYNTAX_INVALID: the value syntax is not valid"
            Case 15 : Return "SNMPAPI_VBL_INVALID: the variable binding list handle is not valid"
            Case 16 : Return "SNMPAPI_MODE_INVALID: the mode is not valid"
            Case 17 : Return "SNMPAPI_SIZE_INVALID: the size is not valid"
            Case 18 : Return "SNMPAPI_NOT_INITIALIZED: SnmpStartup has not been called"
            Case 19 : Return "SNMPAPI_MESSAGE_INVALID: the message is not valid"
            Case 20 : Return "SNMPAPI_HWND_INVALID: the window handle is not valid"
            Case 99 : Return "SNMPAPI_OTHER_ERROR: an unspecified error occurred"
            Case 100 : Return "SNMPAPI_TL_NOT_INITIALIZED: the transport layer is not initialized"
            Case 101 : Return "SNMPAPI_TL_NOT_SUPPORTED: the transport is not supported"
            Case 102 : Return "SNMPAPI_TL_NOT_AVAILABLE: the transport is not available"
            Case 103 : Return "SNMPAPI_TL_RESOURCE_ERROR: the transport ran out of resources"
            Case 104 : Return "SNMPAPI_TL_UNDELIVERABLE: the message could not be delivered"
            Case 105 : Return "SNMPAPI_TL_SRC_INVALID: the source entity is not valid"
            Case 106 : Return "SNMPAPI_TL_INVALID_PARAM: a transport parameter is not valid"
            Case 107 : Return "SNMPAPI_TL_IN_USE: the transport is in use"
            ' The refused-community test waits for this text, which is logged when the agent never
            ' answers.
            Case 108 : Return "SNMPAPI_TL_TIMEOUT: no response came before the timeout"
            Case 109 : Return "SNMPAPI_TL_PDU_TOO_BIG: the PDU is too big for the transport"
            Case 199 : Return "SNMPAPI_TL_OTHER: an unspecified transport error occurred"
            Case Else : Return "Unknown WinSNMP error " & pErrorCode
        End Select
    End Function

End Class
