Imports System.Net

Module main
    ''' <summary>
    ''' Shared with frmMain; Main fills all three before the form opens.
    ''' </summary>
    Public executable, currVer, availVer As String
    ''' <summary>
    ''' Returns everything up to and including the last backslash or forward slash, whichever comes
    ''' later; with no separator slashPos is 0 and the result is empty.
    ''' </summary>
    Public Function getPath(ByVal fName As String) As String
        Dim slashPos, fwdSlashPos As Long
        slashPos = InStrRev(fName, "\", -1, CompareMethod.Binary)
        fwdSlashPos = InStrRev(fName, "/", -1, CompareMethod.Binary)
        If fwdSlashPos > slashPos Then slashPos = fwdSlashPos
        Return fName.Substring(0, slashPos)
    End Function

    Public Function getName(ByVal fName As String) As String
        Dim slashPos, fwdSlashPos As Long
        slashPos = InStrRev(fName, "\", -1, CompareMethod.Binary)
        fwdSlashPos = InStrRev(fName, "/", -1, CompareMethod.Binary)
        If fwdSlashPos > slashPos Then slashPos = fwdSlashPos
        ' Mid is 1-based, so slashPos + 1 starts just past the separator, and with no separator
        ' the whole string comes back.
        Return Mid(fName, slashPos + 1)
    End Function
    Public Function getAvailVer()
        Dim wReq As System.Net.WebRequest
        Dim wResp As System.Net.WebResponse
        Dim rStream As System.IO.Stream
        Dim bData() As Byte
        Dim cnt, sCnt As Integer
        Dim availV2 As String
        wReq = System.Net.WebRequest.Create("http://www.update-server.example/program/avail.bin")
        wResp = wReq.GetResponse()
        rStream = wResp.GetResponseStream()
        ReDim bData(wResp.ContentLength)
        cnt = 0

        ' Reads exactly ContentLength bytes one at a time and turns each into a character with
        ' Chr; any exception here reaches the Try in Main, which shows N/A.
        For cnt = 0 To wResp.ContentLength - 1
            bData(cnt) = rStream.ReadByte()
        Next
        For sCnt = 0 To wResp.ContentLength - 1
            availV2 = availV2 & Chr(bData(sCnt))
        Next
        rStream.Close()
        wResp.Close()
        Return availV2
    End Function
    Sub Main()
        ' The install location is required; an empty value, including one from a failed registry
        ' read, ends the program.
        executable = getRegKey("installLoc")
        If executable = "" Then
            MsgBox("Error: Craxtion has not been installed or has not yet been run!", MsgBoxStyle.Critical, "Error")
            End
        End If
        currVer = getRegKey("currVer")
        Try
            availVer = getAvailVer()
        Catch : MsgBox("You are not connected to the internet!", MsgBoxStyle.Exclamation, "No Connection")
            availVer = "N/A"
        End Try

        Dim frm As New frmMain()
        frm.lblInstalled.Text = currVer
        frm.lblAvailable.Text = availVer
        If availVer = "N/A" Then
            frm.cmdUpgrade.Enabled = False
        End If
        ' Versions are compared as exact strings, so the button stays enabled whenever the two
        ' texts differ.
        If currVer = availVer Then
            frm.cmdUpgrade.Enabled = False
            MsgBox("Your version of craxtion is up to date!", MsgBoxStyle.Information, "No Upgrade Available")
        End If
        frm.ShowDialog()


    End Sub
    Public Function getRegKey(ByVal key As String) As String
        Dim RegKey As Microsoft.Win32.RegistryKey
        Try
            ' CreateSubKey opens the key or creates it, and the default passed to GetValue makes a
            ' missing value come back as an empty string.
            RegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\TeamCraxtion\ISCraxtion40")
            getRegKey = RegKey.GetValue(key, "")
            RegKey.Close()
        Catch
            getRegKey = ""
        End Try

    End Function
End Module
