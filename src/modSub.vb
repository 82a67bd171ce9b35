''' <summary>
''' Shared helpers for the updater. They parse the fixed-width address text of the masked box, check
''' input paths and the package folder, compare byte buffers, busy-wait on the modTimer counter,
''' identify the connected target and detect a second running copy. The address helpers all assume
''' the layout nnn.nnn.nnn.nnn, reading three characters at positions 1, 5, 9 and 13. The chosen
''' package paths are kept in tReadFilePath through the Get/Set pair.
''' </summary>
Module modSub
    Private tReadFilePath As modDefine.T_FILE_PATH
    Private chPlanFilePath(0) As String

    Function CheckIPAddress(ByVal strIP As String) As Boolean
        Dim ip1, ip2, ip3, ip4 As Integer
        On Error GoTo err_end

        ip1 = CInt(Mid(strIP, 1, 3))
        ip2 = CInt(Mid(strIP, 5, 3))
        ip3 = CInt(Mid(strIP, 9, 3))
        ip4 = CInt(Mid(strIP, 13, 3))

        If ip1 > 255 Then
            Exit Function
        ElseIf ip2 > 255 Then
            Exit Function
        ElseIf ip3 > 255 Then
            Exit Function
        ElseIf ip4 > 255 Then
            Exit Function
        End If


        Return True
err_end:
        Return False
    End Function

    ''' <summary>
    ''' True for any non-empty string; whether the path exists is not checked.
    ''' </summary>
    Function CheckFilePath(ByVal strFilePath As String) As Boolean
        On Error GoTo err_end

        If strFilePath = "" Then
        Else
            Return True
        End If
err_end:
        Return False
    End Function

    ''' <summary>
    ''' Walks every file in the folder and records the full path of a name that contains
    ''' TargetInfo.strMainCpu or strRmCpu (case-insensitive); when a name contains both, the
    ''' main-CPU test wins. A later match overwrites the earlier path but still adds to fileNum, so
    ''' succeeding requires exactly TargetInfo.intFileNum matches.
    ''' </summary>
    Function CheckPackage(ByVal strFilePath As String, ByRef ptFileName As T_FILE_PATH) As Boolean
        Dim files As String
        Dim fileNum As Integer = 0

        On Error GoTo err_end

        files = Dir(strFilePath + "\*.*")
        While files <> ""
            If InStr(1, files, TargetInfo.strMainCpu, vbTextCompare) <> 0 Then


                ptFileName.mainCpu = strFilePath + "\" + files

                fileNum = fileNum + 1
            ElseIf InStr(1, files, TargetInfo.strRmCpu, vbTextCompare) <> 0 Then


                ptFileName.rmCpu = strFilePath + "\" + files

                fileNum = fileNum + 1

            End If
            ' Called with no argument, Dir continues the listing started above.
            files = Dir()

        End While

        If fileNum = TargetInfo.intFileNum Then
            Return True
        End If

err_end:
        Return False
    End Function

    Function GetReadFilePath() As T_FILE_PATH
        Return tReadFilePath
    End Function

    Sub SetReadFilePath(ByVal tFilePath As T_FILE_PATH)
        tReadFilePath = tFilePath
    End Sub

    Function TrimStrIp(ByVal strIP As String) As String
        Dim strIP0, strIP1, strIP2, strIP3, ret As String
        Dim ip0, ip1, ip2, ip3 As Integer

        ret = ""
        strIP0 = Mid(strIP, 1, 3)
        strIP1 = Mid(strIP, 5, 3)
        strIP2 = Mid(strIP, 9, 3)
        strIP3 = Mid(strIP, 13, 3)

        ip0 = CInt(strIP0)
        ip1 = CInt(strIP1)
        ip2 = CInt(strIP2)
        ip3 = CInt(strIP3)

        strIP0 = CStr(ip0)
        strIP1 = CStr(ip1)
        strIP2 = CStr(ip2)
        strIP3 = CStr(ip3)

        ret = strIP0 + "." + strIP1 + "." + strIP2 + "." + strIP3

        TrimStrIp = ret

    End Function

    ''' <summary>
    ''' Pads each field to three digits with ToString("D3"), producing the fixed-width layout again.
    ''' </summary>
    Function ZeroFillStrIp(ByVal strIP As String) As String
        Dim strIP0, strIP1, strIP2, strIP3, ret As String
        Dim ip0, ip1, ip2, ip3 As Integer

        ret = ""
        strIP0 = Mid(strIP, 1, 3)
        strIP1 = Mid(strIP, 5, 3)
        strIP2 = Mid(strIP, 9, 3)
        strIP3 = Mid(strIP, 13, 3)

        ip0 = CInt(strIP0)
        ip1 = CInt(strIP1)
        ip2 = CInt(strIP2)
        ip3 = CInt(strIP3)

        ret = ip0.ToString("D3") + "." + ip1.ToString("D3") + "." + ip2.ToString("D3") + "." + ip3.ToString("D3")

        ZeroFillStrIp = ret

    End Function

    Sub InitForm()
        Dim str As String

        str = modDefine.TargetInfo.strTarget + " Updater"

        FrmMain.Text = str

    End Sub

    ''' <summary>
    ''' Compares the first len bytes. A mismatch, or an index past the end of either array, returns
    ''' False; a len of 0 or less returns True.
    ''' </summary>
    Function VbMemCmp(ByVal data1() As Byte, ByVal data2() As Byte, ByVal len As Integer) As Boolean
        Dim i As Integer

        On Error GoTo err_end

        For i = 0 To (len - 1)
            If data1(i) <> data2(i) Then
                GoTo err_end
            End If
        Next i

        Return True

err_end:
        Return False
    End Function

    ''' <summary>
    ''' Pumps events until the wait counter reaches waitSec. It clears the same counter that
    ''' TcpSendPacket_Cyvavio uses for its timeout.
    ''' </summary>
    Sub SoftWait(ByVal waitSec As Integer)
        ClrTimWait()
        Do
            ' Application.DoEvents
            My.Application.DoEvents()
        Loop While waitSec > GetTimWait()
    End Sub

    ''' <summary>
    ''' Reads the boot version block through modCommand, builds a string from bytes 0-15 of the
    ''' 17-byte buffer, and accepts the target when characters 12-13 read "RM".
    ''' </summary>
    Function CheckTarget() As Boolean
        Dim ret As Boolean = False
        Dim cmdRet As Boolean
        Dim i As Integer
        Dim strBuf As String

        Dim pDataDetail() As Byte
        pDataDetail = New Byte(16) {}

        strBuf = ""
        cmdRet = modCommand.CmdMainCpuBootVersionInfo(pDataDetail)
        If cmdRet = False Then
            Return False
        Else
            For i = 0 To 15
                strBuf = strBuf + Chr(pDataDetail(i))
            Next i
            If Mid(strBuf, 12, 2) = "RM" Then
                ret = True
            Else
                ret = False
            End If

            Return ret
        End If
    End Function
    ''' <summary>
    ''' True when another process with the same process name is already running.
    ''' </summary>
    Function PrevInstance() As Boolean
        Dim myProc As Process
        Dim myProcName As String
        Dim myProcs() As Process
        Dim ret As Boolean = False

        myProc = Process.GetCurrentProcess()
        myProcName = myProc.ProcessName

        myProcs = Process.GetProcessesByName(myProcName)


        If myProcs.Length > 1 Then
            ret = True
        End If

        Return ret
    End Function


End Module
