''' <summary>
''' Shows the updater's message boxes, choosing the text and icon style from a numeric code and
''' using the main form's caption as the title. Codes 0 and 10 give about texts, 5 reports
''' modDefine.PackageVersion (filled by Tl_Apl_Version_Job), and 1 reports a finished update. Codes
''' 128, 140, 141 and 142 are error texts for a bad address, a connection problem, an update error
''' and a device possibly in boot mode. An unlisted code still shows a box, with an empty message
''' and the default style. The function returns False only if a runtime error occurs.
''' </summary>
Module modMsg
    Function SubMsg(ByVal intMsg As Integer) As Boolean
        Dim strDlgMsg As String = ""
        Dim strTitleMsg As String
        Dim Style As MsgBoxStyle

        On Error GoTo err_end

        strTitleMsg = FrmMain.Text

        Select Case intMsg
            Case 0
                strDlgMsg = "RMU-01 Version 1.25 Updater"
                Style = MsgBoxStyle.OkOnly

            Case 5
                strDlgMsg += "Package Version:  " + modDefine.PackageVersion
                Style = MsgBoxStyle.OkOnly

            Case 1
                strDlgMsg = "Firmware of RMU-01 was updated to 1.25. "
                strDlgMsg += vbNewLine + "Please confirm a version of RMU-01 from Apl Version of the Version menu."
                Style = MsgBoxStyle.Information

            Case 128
                strDlgMsg = "Please confirm RMU-01 which you input."
                Style = MsgBoxStyle.Critical

            Case 140
                strDlgMsg = "Please identify connection between RMU-01 and PC."
                strDlgMsg += vbNewLine + "Or please confirm whether IP address of RMU-01 accords with IP address which you input."
                strDlgMsg += vbNewLine + "Or after rebooting RMU-01, please update it again."
                Style = MsgBoxStyle.Critical

            Case 141
                strDlgMsg = "An error occurred during update. After rebooting RMU-01, please update it again."
                Style = MsgBoxStyle.Critical

            Case 142
                strDlgMsg = "RMU-01 may work in Boot Mode. "
                strDlgMsg += vbNewLine + "Please try it again after update was completed."
                Style = MsgBoxStyle.Critical

            Case 10
                strDlgMsg = "RMU-01 Version 1.25 Updater" + vbNewLine + vbNewLine
                strDlgMsg += "GUI Version: 1.00" + vbNewLine + vbNewLine
                strDlgMsg += "Date: 151002A"
                Style = MsgBoxStyle.OkOnly

        End Select

        MsgBox(strDlgMsg, Style, strTitleMsg)

        Return True

err_end:
        Return False

    End Function
End Module
