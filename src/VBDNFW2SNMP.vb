' A Windows form sends a request for one OID through the SNMPAPI wrapper and prints the answer.
' Button1 reads the remote address, community and OID from the text boxes, starts the API, opens a
' session bound to SNMPAPI_CALLBACK, turns the addresses and community into entity and context
' handles, builds a one-entry binding list and PDU, and sends it. The reply comes back through the
' callback, which reuses the same shared handle fields, reads the first binding and writes text
' values through AddInfo. Button2 closes the session and cleans up, and Button3 only clears the
' output box.
Imports System.Runtime.InteropServices

Public Class VBDNFW2SNMP

    ''' <summary>
    ''' Session handle shared by all handlers; a nonzero value tells Button1 that an earlier session
    ''' must be closed before a new startup.
    ''' </summary>
    Public gHSNMP_SESSION As IntPtr
    ''' <summary>
    ''' Scratch entity handle that each address-translation loop fills before it is copied into the
    ''' local or remote field.
    ''' </summary>
    Public gHSNMP_ENTITY As IntPtr
    ''' <summary>
    ''' The local and remote entities are passed to SnmpSendMsg and are then overwritten by
    ''' SnmpRecvMsg in the callback.
    ''' </summary>
    Public gLocal_HSNMP_ENTITY As IntPtr
    Public gRemote_HSNMP_ENTITY As IntPtr
    Public gHSNMP_CONTEXT As IntPtr
    ''' <summary>
    ''' PDU and binding-list handles are built in Button1 and replaced by the reply's handles inside
    ''' the callback.
    ''' </summary>
    Public gHSNMP_PDU As IntPtr
    Public gHSNMP_VBL As IntPtr

    Public gLocalAddr As String
    Public gRemoteAddr As String
    Public gCommunityName As String

    Public gSNMPAPI As New SNMPAPI

    Public gOIDString As String

    Public Shared gInfo As New ArrayList

    Public Const WM_CHAR As Integer = 258

    ''' <summary>
    ''' Native code calls this delegate after SnmpCreateSession returns, so keeping it in a field
    ''' keeps it reachable for the form's lifetime.
    ''' </summary>
    Public gSNMPAPI_CALLBACK_DELEGATE As New SNMPAPI.SNMPAPI_CALLBACK_DELEGATE(AddressOf SNMPAPI_CALLBACK)

    Private Sub VBDNFW2SNMP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim lMajorVersion As Integer
        Dim lMinorVersion As Integer
        Dim lLevel As Integer
        Dim lTranslateMode As Integer
        Dim lRetransmitMode As Integer

        Dim lRet As Integer

        Try

            ' The local address is fixed to loopback; only the remote address, community and OID
            ' come from the form.
            gLocalAddr = "127.0.0.1"
            gRemoteAddr = Me.TextBox1.Text
            gCommunityName = Me.TextBox2.Text

            gOIDString = Me.TextBox3.Text

            ' DoEvents lets the form repaint before the native calls block it.
            Application.DoEvents()
            Me.RichTextBox1.Clear()

            ' A session left open by an earlier Get is closed, and its startup cleaned up, first.
            If gHSNMP_SESSION.ToInt32 <> 0 Then
                SNMPAPI.SnmpClose(gHSNMP_SESSION)
                SNMPAPI.SnmpCleanup()
            End If

            ' A return of 1 is success. Only that branch sets the modes and creates a session; on
            ' failure the error is shown and the later steps still run.
            lRet = SNMPAPI.SnmpStartup(lMajorVersion, lMinorVersion, lLevel, lTranslateMode, lRetransmitMode)
            If lRet = 1 Then
                lRet = SNMPAPI.SnmpSetTranslateMode(0)
                If lRet = 0 Then
                    'Return the last SNMP System error'
                    lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                    Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
                End If

                lRet = SNMPAPI.SnmpSetRetransmitMode(1)
                If lRet = 0 Then
                    'Return the last SNMP System error.
                    lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                    Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
                End If

                ' No window handle and a zero message are passed together with the delegate, so
                ' replies are delivered to SNMPAPI_CALLBACK.
                gHSNMP_SESSION = SNMPAPI.SnmpCreateSession(IntPtr.Zero, 0, gSNMPAPI_CALLBACK_DELEGATE, 0)
                If gHSNMP_SESSION.ToInt32 = 0 Then
                    lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                    Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
                End If

            Else
                'Return the last SNMP System error'
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If
            Application.DoEvents()

            'Convert Local IP Address to entity'
            For lOperation As Integer = 0 To 2
                lRet = SNMPAPI.SnmpSetTranslateMode(lOperation)
                If lRet = 1 Then
                    gHSNMP_ENTITY = SNMPAPI.SnmpStrToEntity(gHSNMP_SESSION, gLocalAddr)
                    If gHSNMP_ENTITY.ToInt32 <> 0 Then
                        Exit For
                    End If
                End If
            Next
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If
            ' The handle is copied out here because the next loop overwrites gHSNMP_ENTITY.
            gLocal_HSNMP_ENTITY = gHSNMP_ENTITY

            'Convert Remote IP Address to entity'
            For lOperation As Integer = 0 To 2
                lRet = SNMPAPI.SnmpSetTranslateMode(lOperation)
                If lRet = 1 Then
                    gHSNMP_ENTITY = SNMPAPI.SnmpStrToEntity(gHSNMP_SESSION, gRemoteAddr)
                    If gHSNMP_ENTITY.ToInt32 <> 0 Then
                        Exit For
                    End If
                End If
            Next
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If
            gRemote_HSNMP_ENTITY = gHSNMP_ENTITY

            'Convert community string to a context'
            Dim lOID As New SNMPAPI.smiOID
            Dim lValue As New SNMPAPI.smiVALUE
            Dim lOctets As New SNMPAPI.smiOCTETS

            ' lValue carries only the syntax code 5 and no data; it becomes the value half of the
            ' single binding that is sent.
            lValue.syntax = 5
            ' For an ASCII name such as "public", len is 6, matching the six bytes that
            ' StringToHGlobalAnsi writes before its terminator.
            lOctets.len = gCommunityName.Length
            lOctets.ptr = Marshal.StringToHGlobalAnsi(gCommunityName)

            For lOperation As Integer = 0 To 2
                lRet = SNMPAPI.SnmpSetTranslateMode(lOperation)
                If lRet = 1 Then
                    gHSNMP_CONTEXT = SNMPAPI.SnmpStrToContext(gHSNMP_SESSION, lOctets)
                    If gHSNMP_CONTEXT.ToInt32 <> 0 Then
                        Exit For
                    End If
                End If
            Next
            ' The unmanaged copy is freed only after every SnmpStrToContext attempt; freeing it
            ' before the loop would hand the API released memory.
            Marshal.FreeHGlobal(lOctets.ptr)
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If

            ' SnmpStrToOid parses the dotted text into lOID. A failure is shown, but the binding
            ' is still built from whatever lOID holds.
            lRet = SNMPAPI.SnmpStrToOid(gOIDString, lOID)
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If

            gHSNMP_VBL = SNMPAPI.SnmpCreateVbl(gHSNMP_SESSION, lOID, lValue)
            If gHSNMP_VBL.ToInt32 = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If

            ' The PDU wraps the binding list with type 160, and request id, error status and error
            ' index all set to 0.
            gHSNMP_PDU = SNMPAPI.SnmpCreatePdu(gHSNMP_SESSION, 160, 0, 0, 0, gHSNMP_VBL)
            If gHSNMP_PDU.ToInt32 = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If

            ' The handler returns right after sending; any answer is handled later by the
            ' callback.
            lRet = SNMPAPI.SnmpSendMsg(gHSNMP_SESSION, gLocal_HSNMP_ENTITY, gRemote_HSNMP_ENTITY, gHSNMP_CONTEXT, gHSNMP_PDU)
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If

        Catch ex As Exception
            Me.RichTextBox1.AppendText(vbCrLf)
            ' Inside this Catch, Err mirrors the caught exception. LastDllError adds the last
            ' error recorded by a native call.
            Me.RichTextBox1.AppendText("Err.Description:" & Err.Description & vbCrLf)
            Me.RichTextBox1.AppendText("Err.LastDllError:" & Err.LastDllError & vbCrLf)
            Me.RichTextBox1.AppendText("Err.Number:" & Err.Number & vbCrLf)
            Me.RichTextBox1.AppendText(vbCrLf)
        End Try
    End Sub

    ''' <summary>
    ''' The callback ignores its parameters and works only on the shared handle fields. No return
    ''' value is ever assigned, so it returns 0 on every path.
    ''' </summary>
    Private Function SNMPAPI_CALLBACK(ByVal hSession As IntPtr, ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer, ByVal lpClientData As Object) As Integer
        Dim lPduType As Integer
        Dim lRequestID As Integer
        Dim lErrorStatus As Integer
        Dim lErrorIndex As Integer

        Dim lOID As SNMPAPI.smiOID
        Dim lValue As SNMPAPI.smiVALUE
        Dim lOctets As SNMPAPI.smiOCTETS
        Dim lRet As Integer
        Dim lHSNMP_CONTEXT As IntPtr

        Try
            lOID = New SNMPAPI.smiOID
            lValue = New SNMPAPI.smiVALUE

            'Receive a message create the entities and contex entities/timeouts'
            lRet = SNMPAPI.SnmpRecvMsg(gHSNMP_SESSION, gLocal_HSNMP_ENTITY, gRemote_HSNMP_ENTITY, gHSNMP_CONTEXT, gHSNMP_PDU)
            ' On success SnmpRecvMsg has overwritten the shared entity, context and PDU handles.
            ' On failure there is nothing to read, so the callback stops.
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                AddInfo("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet))
                Exit Function
            End If

            ' Type, request id and error fields land in locals that are not displayed, and
            ' gHSNMP_VBL is replaced by the reply's binding list.
            lRet = SNMPAPI.SnmpGetPduData(gHSNMP_PDU, lPduType, lRequestID, lErrorStatus, lErrorIndex, gHSNMP_VBL)
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                AddInfo("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet))
            End If

            ' The count serves only as an error check; the binding at index 1 is read whatever the
            ' count is.
            lRet = SNMPAPI.SnmpCountVbl(gHSNMP_VBL)
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                AddInfo("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet))
            End If

            lRet = SNMPAPI.SnmpGetVb(gHSNMP_VBL, 1, lOID, lValue)
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                AddInfo("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet))
            End If

            ' Only syntax 4 produces output. The other listed syntaxes are accepted silently, and
            ' any unlisted one prints a notice.
            Select Case lValue.syntax
                Case 2

                Case 4
                    'Convert a character buffer to printable text'
                    lOctets = New SNMPAPI.smiOCTETS
                    ' For this syntax the code treats valueA as the byte length and valueB as the
                    ' pointer to the bytes.
                    lOctets.len = lValue.valueA
                    lOctets.ptr = lValue.valueB
                    ' The context made from the reply bytes is used only for the zero check and is
                    ' not kept.
                    lHSNMP_CONTEXT = SNMPAPI.SnmpStrToContext(gHSNMP_SESSION, lOctets)
                    If lHSNMP_CONTEXT.ToInt32 = 0 Then
                        lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                        AddInfo("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet))
                    End If

                    ' Exactly valueA bytes are copied, so the buffer does not need a terminator.
                    AddInfo(Marshal.PtrToStringAnsi(lValue.valueB, lValue.valueA))

                Case 5

                Case 6

                Case 71

                Case 64

                Case 65

                Case 66

                Case 67

                Case 68

                Case 70

                Case 128

                Case 129

                Case 130

                Case Else
                    AddInfo("SNMP VALUE NOT DEFINED")
            End Select
        Catch ex As Exception
            ' Exceptions are caught and written out here so that none propagates back into the
            ' native caller.
            AddInfo(Err.Description)
        End Try
    End Function

    ''' <summary>
    ''' Delegate type that lets AddInfo re-invoke itself on the UI thread.
    ''' </summary>
    Delegate Sub AddInfoDelegate(ByVal pInfo As String)

    Private Sub AddInfo(ByVal pInfo As String)

        ' When the call comes from a thread other than the box's owner, Invoke runs AddInfo
        ' synchronously on the UI thread, which then takes the Else branch.
        If RichTextBox1.InvokeRequired Then
            Dim uDelegate As New AddInfoDelegate(AddressOf AddInfo)
            Me.Invoke(uDelegate, New Object() {pInfo})
        Else
            Me.RichTextBox1.AppendText(pInfo & vbCrLf)
        End If


    End Sub
    ''' <summary>
    ''' Closes the session and shuts down the API. gHSNMP_SESSION keeps its value, so the next
    ''' Button1 run sees a nonzero handle and closes it again.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim lRet As Integer

        Try
            lRet = SNMPAPI.SnmpClose(gHSNMP_SESSION)
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            End If

            ' "Connection Closed" appears only when cleanup succeeds; a failed close is reported
            ' but does not stop the cleanup.
            lRet = SNMPAPI.SnmpCleanup()
            If lRet = 0 Then
                lRet = SNMPAPI.SnmpGetLastError(IntPtr.Zero)
                Me.RichTextBox1.AppendText("SNMP error description:" & gSNMPAPI.SnmpApiErrorDescriptions(lRet) & vbCrLf)
            Else
                Me.RichTextBox1.AppendText("Connection Closed" & vbCrLf)
            End If

        Catch ex As Exception
            Me.RichTextBox1.AppendText(vbCrLf)
            Me.RichTextBox1.AppendText("Err.Description:" & Err.Description & vbCrLf)
            Me.RichTextBox1.AppendText("Err.LastDllError:" & Err.LastDllError & vbCrLf)
            Me.RichTextBox1.AppendText("Err.Number:" & Err.Number & vbCrLf)
            Me.RichTextBox1.AppendText(vbCrLf)
        End Try
    End Sub

    ''' <summary>
    ''' Only the output is cleared; the session and all handles stay as they were.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.RichTextBox1.Clear()
    End Sub
End Class
