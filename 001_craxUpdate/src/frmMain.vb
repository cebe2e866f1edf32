''' <summary>
''' Runs an upgrade: the upgrade button downloads an archive named from the available version into
''' an Upgrade folder beside the executable, moves it next to the install folder, has decomp.exe
''' extract it, then calls CloseUpdater, which cancel also calls to relaunch the executable and end
''' this process. It relies on the module fields executable and availVer being set before the form
''' is shown.
''' </summary>
Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Base address that the download file name is appended to directly, so it must keep its
    ''' trailing slash.
    ''' </summary>
    Public fileserver As String = "http://files.update-server.example/downloads/"
    Private Sub CloseUpdater()
        Dim retCode As Integer
        ' Shell returns the started process ID, so zero means the program could not be launched;
        ' End then stops the whole updater either way.
        retCode = Shell(executable, AppWinStyle.NormalFocus)
        If retCode = 0 Then
            MsgBox("Error restarting Craxtion!", MsgBoxStyle.Exclamation, "Error")
        End If
        Me.Dispose()
        End
    End Sub
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        CloseUpdater()
    End Sub
    Private Function downloadUpgrade(ByVal tDir As String, ByVal filen As String) As Boolean

        Dim wrq As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(fileserver & filen)
        Dim wrp As System.Net.HttpWebResponse = wrq.GetResponse()
        Dim bStream As System.IO.Stream = wrp.GetResponseStream()
        ' VB array bounds are inclusive, so the buffer holds ContentLength plus one bytes and the
        ' loop normally stops on a zero-byte read rather than on the count reaching zero.
        Dim bBuffer(wrp.ContentLength) As Byte
        Dim iBytesToRead As Integer = bBuffer.Length
        Dim iBytesRead As Integer = 0


        Dim fs As System.IO.FileStream
        On Error Resume Next
        ' The bar counts kilobytes; a 5,000-byte file gives Int(4.88) = 4 as the maximum.
        ProgressBar1.Maximum = Int(wrp.ContentLength / 1024)

        Do Until iBytesToRead <= 0
            Dim iBytesReadOnThisPass As Integer = bStream.Read(bBuffer, iBytesRead, iBytesToRead)
            If iBytesReadOnThisPass = 0 Then Exit Do
            iBytesRead += iBytesReadOnThisPass
            iBytesToRead -= iBytesReadOnThisPass
            ProgressBar1.Value = Int(iBytesRead / 1024)
            lblStatus.Text = "Downloading [" & iBytesRead & "/" & wrp.ContentLength & "] Bytes Recieved"
            Application.DoEvents()
        Loop

        fs = New System.IO.FileStream(tDir & "\" & filen, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write)
        fs.Write(bBuffer, 0, iBytesRead)
        bStream.Close()
        fs.Close()
        ' False when an error was skipped above or fewer bytes came than the server announced.
        Return Err.Number = 0 And iBytesRead = wrp.ContentLength
    End Function
    Private Sub cmdUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpgrade.Click
        Dim craxDir As String

        Dim tDir As String = System.IO.Path.GetDirectoryName(executable)
        If Not System.IO.Directory.Exists(tDir & "\Upgrade") Then
            MkDir(tDir & "\Upgrade")
        End If
        tDir = tDir & "\Upgrade"
        ' Dots are stripped from the version, so 4.1.2 becomes craxupg412.rar.
        Dim filn As String = "craxupg" & Replace(availVer, ".", "") & ".rar"
        craxDir = System.IO.Path.GetDirectoryName(executable)
        If Not downloadUpgrade(tDir, filn) Then
            MsgBox("Download of the upgrade failed! Upgrade unsuccessful!", MsgBoxStyle.Critical, "Error")
            End
        End If
        ProgressBar1.Value = 0
        lblStatus.Text = "Installing New Version"
        If System.IO.File.Exists(craxDir & "\decomp.exe") Then
            ' For C:\Apps\Crax, cP is C:\Apps\ and cN is Crax, so the archive lands at
            ' C:\Apps\Crax.rar beside the install folder.
            Dim cP = getPath(craxDir)
            Dim cN = getName(craxDir)
            If System.IO.File.Exists(cP & cN & ".rar") Then
                System.IO.File.Delete(cP & cN & ".rar")
            End If
            System.IO.File.Move(tDir & "\" & filn, cP & cN & ".rar")
            Dim tEx As String = "decomp.exe x -y """ & cP & cN & ".rar"""
            ' Waits for extraction to finish before the archive is deleted below.
            Shell(tEx, AppWinStyle.Hide, True)
            ProgressBar1.Maximum = 10
            ProgressBar1.Value = 10
            System.IO.File.Delete(cP & cN & ".rar")
        Else
            MsgBox("Decompression tool not found in Craxtion root directory! Upgrade unsuccessful!", MsgBoxStyle.Critical, "Error")
            End
        End If
        MsgBox("Upgrade Complete, Craxtion v" & availVer & " successfully installed! Press OK to launch Craxtion!", MsgBoxStyle.Exclamation, "Upgrade Complete")
        CloseUpdater()
    End Sub
End Class
