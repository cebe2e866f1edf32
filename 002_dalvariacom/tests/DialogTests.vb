' The folder browser of the stand-in reads the chosen folder from standard input.
Public Class DialogTests
    ''' <summary>
    ''' Each test runs the library's example as a separate mono process, or shows the dialog in this
    ''' process, and supplies the chosen folder as standard input. RunExample drives the child
    ''' process and returns all it printed, which the first two tests search for the example's
    ''' result lines. The third test points this process's own standard input at an answer file.
    ''' </summary>
    Private Declare Function dup2 Lib "libc" (ByVal oldfd As Integer, ByVal newfd As Integer) As Integer

    Private Shared Function RunExample(ByVal input As String) As String
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Example.exe") & """")
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        Using example As Process = Process.Start(info)
            ' Closing input after writing it ends the stream, so a read beyond the given answers
            ' finds nothing.
            example.StandardInput.Write(input)
            example.StandardInput.Close()
            ' Reading all output before WaitForExit keeps a full output pipe from stalling the
            ' child.
            RunExample = example.StandardOutput.ReadToEnd()
            example.WaitForExit()
        End Using
    End Function

    <Fact> Public Sub ChosenFolderGivesOkEmptyAnswerCancelsTitleAgainAfterReset()
        Dim folder As String = Path.GetTempPath().TrimEnd("/"c)
        ' The example shows the dialog twice: the folder answers the first, the empty line the
        ' second.
        Dim output As String = RunExample(folder & vbLf & vbLf)
        Assert.Contains("DialogResult: OK" & vbLf & "SelectedItem: " & folder & vbLf, output)
        Assert.Contains("DialogResult: Cancel" & vbLf & "SelectedItem: Nothing" & vbLf, output)
        ' Splitting yields one more piece than there are matches, so 2 here means the title
        ' appeared at both showings.
        Assert.Equal(2, output.Split(New String() {"title] Example folder browser"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Choose a folder:", output)
    End Sub

    <Fact> Public Sub MissingFolderCancels()
        Dim output As String = RunExample("/no/such/folder" & vbLf)
        Assert.Contains("DialogResult: Cancel" & vbLf & "SelectedItem: Nothing", output)
        Assert.DoesNotContain("OK", output)
    End Sub

    <Fact> Public Sub OwnedDialogGivesTheChosenFolder()
        Dim answer As String = Path.GetTempFileName()
        File.WriteAllText(answer, Path.GetTempPath() & vbLf)
        Using input As New FileStream(answer, FileMode.Open), owner As New Form(), dialog As New dalvaria.com.DsBrowseForFolderDialog()
            ' dup2 puts the answer file on descriptor 0, so the dialog reads it as this process's
            ' standard input.
            dup2(input.SafeFileHandle.DangerousGetHandle().ToInt32(), 0)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog(owner))
            Assert.Equal(Path.GetTempPath(), dialog.SelectedItem)
        End Using
    End Sub
End Class
