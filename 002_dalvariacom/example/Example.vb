' The library's example: shows the folder dialog, prints what it gives, then resets it and shows
' it once more.
Module Example
    Sub Main()
        Dim dialog As New dalvaria.com.DsBrowseForFolderDialog()
        dialog.Title = "Example folder browser"
        dialog.Caption = "Choose a folder:"
        For Each show As Integer In {1, 2}
            Console.WriteLine("DialogResult: " & dialog.ShowDialog().ToString())
            Console.WriteLine("SelectedItem: " & If(dialog.SelectedItem, "Nothing"))
            dialog.Reset()
        Next
    End Sub
End Module
