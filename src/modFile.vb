''' <summary>
''' Loads text line arrays for the updater, either from a file on disk or from one of two embedded
''' string resources chosen by type 0 or 3. ReadFile returns every line of the file, or False on any
''' error. ReadResource splits the resource at CR-LF and then drops the last element, so a resource
''' that ends in CR-LF loses only its empty trailing entry. Any other type value returns False and
''' leaves the array untouched.
''' </summary>
Module modFile

    Function ReadFile(ByVal type As Integer, ByVal strFilePath As String, ByRef pStrFile() As String) As Boolean
        On Error GoTo err_end

        pStrFile = System.IO.File.ReadAllLines(strFilePath)
        Return True
err_end:
        Return False
    End Function

    Function ReadResource(ByVal type As Integer, ByRef pStrResource() As String)
        Dim strFile As String = ""
        Dim bRet As Boolean = False
        Dim size As Long

        On Error GoTo err_end

        Select Case type
            Case 0
                strFile = My.Resources.Resource1.RMU_01_CPU_V_1_25_150529A
                bRet = True
            Case 3
                strFile = My.Resources.Resource1.RMU_01_RM_130829A
                bRet = True
            Case Else
                bRet = False
        End Select

        If bRet = True Then
            My.Application.DoEvents()
            pStrResource = Split(strFile, vbCrLf)

            My.Application.DoEvents()
            size = UBound(pStrResource)

            My.Application.DoEvents()
            ReDim Preserve pStrResource(size - 1)

            My.Application.DoEvents()

        End If

        Return bRet

err_end:
        Return False

    End Function

End Module
