<System.Drawing.ToolboxBitmapAttribute(GetType(dalvaria.com.DsBrowseForFolderDialog))> _
Public Class DsBrowseForFolderDialog
    Inherits System.Windows.Forms.CommonDialog

    ' Message loop callback delegate definition
    Private Delegate Function BrowseCallbackProc( _
        ByVal hwnd As IntPtr, _
        ByVal uMsg As Integer, _
        ByVal lParam As IntPtr, _
        ByVal lpData As IntPtr _
        ) As IntPtr

    ' BROWSEINFO structure definition
    Private Structure BROWSEINFO
        Public hwndOwner As IntPtr
        Public pidlRoot As IntPtr
        <System.Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.LPTStr)> _
        Public pszDisplayName As String
        <System.Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.LPTStr)> _
        Public lpszTitle As String
        Public ulFlags As Integer
        <System.Runtime.InteropServices.MarshalAs( _
            System.Runtime.InteropServices.UnmanagedType.FunctionPtr)> _
        Public lpfn As BrowseCallbackProc
        Public lParam As IntPtr    'Not used by us.
        Public iImage As Integer    'Not used by us.
    End Structure

    ' Required APIs

    ' Browse window
    Private Declare Auto Function SHBrowseForFolder Lib "shell32.dll" ( _
        ByRef lpbi As BROWSEINFO) As IntPtr

    ' File path
    Private Declare Auto Function SHGetPathFromIDList Lib "shell32.dll" ( _
        ByVal pidl As IntPtr, _
        ByVal pszPath As String) As Integer

    ' Window manipulations
    Private Declare Auto Function SetWindowText Lib "user32.dll" ( _
        ByVal hwnd As Integer, _
        ByVal lpString As String) As Integer

    ' Memory management
    Private Declare Auto Sub CoTaskMemFree Lib "ole32.dll" ( _
        ByVal pv As IntPtr)

    ' Falgs bits used to indicate type of dialog
    Private Enum BrowseForFolderFlags As Integer
        ReturnOnlyFileSystemDirectories = &H1
        DoNotIncludeNetworkFoldersBelowDomain = &H2
        ShowStatusTextInDialog = &H4
        ReturnOnlyFileSystemAncestors = &H8
        ShowEditControl = &H10
        ValidateEditControl = &H20
        NewDialogStyle = &H40
        ''' <summary>
        ''' 0x40 Or 0x10 = 0x50.
        ''' </summary>
        UseNewUI = NewDialogStyle Or ShowEditControl
        IncludeURLS = &H80
        ShowUsageHint = &H100
        NoNewFolderButton = &H200
        NoTranslateShortcutTargets = &H400
        BrowseForComputersOnly = &H1000
        BrowseForPrintersOnly = &H2000
        IncludeFilesInBrowse = &H4000
        IncludeSharableResourcesInBrowse = _
            1 << 15 'i.e. 0x8000 (Shift needed for .Net support)
    End Enum

    ' 
    ' Member variable declarations
    '
    Private m_sSelectedItem As String = Nothing
    Private m_bFirstEvent As Boolean = True
    Private m_eDialogResult As DialogResult = DialogResult.Cancel
    Private m_sDialogTitle As String = Nothing
    Private m_sDialogCaption As String = Nothing
    Private ReadOnly m_ptrZero As IntPtr = IntPtr.Zero 'Pre-initialized null pointer used in message loop
    Private Const m_iMAX_PATH As Integer = 260

    ' 
    ' Constructor and destructor section
    '
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Container must not be Nothing.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows.Forms Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows.Forms Form Designer
    'It can be modified using the Windows.Forms Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ' 
    ' Function section
    '

    ' Shows the dialog
    Public Overloads Function ShowDialog() As DialogResult
        Try
            Dim oProcess As System.Diagnostics.Process = _
                System.Diagnostics.Process.GetCurrentProcess
            ' MainWindowHandle is zero when the process has no main window, and the dialog then
            ' has no owner.
            RunDialog(oProcess.MainWindowHandle)
            oProcess.Dispose()
        Catch e As System.Exception
            Throw e
        End Try

        Return m_eDialogResult
    End Function

    ' Shows the dialog once the owner has been established
    Public Overloads Function ShowDialog( _
                               ByVal owner As System.Windows.Forms.IWin32Window _
                               ) As DialogResult
        Try
            ' owner must not be Nothing.
            RunDialog(owner.Handle)
        Catch e As Exception
            Throw e
        End Try

        Return m_eDialogResult
    End Function

    ' Runs the dialog and returns the results
    Protected Overrides Function RunDialog(ByVal hwndOwner As IntPtr) As Boolean
        ' Misc. variables used in loop that calls the dialog
        Dim bResult As Boolean = False
        Dim sDirectory As String = Nothing
        ' Cleared before showing so a cancel or failure never leaves a previous selection
        ' readable.
        m_sSelectedItem = Nothing   'Reset
        m_eDialogResult = DialogResult.Cancel

        Try
            ' Initialize the structure passed to dialog
            Dim mBrowseInfo As New BROWSEINFO
            mBrowseInfo.hwndOwner = hwndOwner
            mBrowseInfo.pidlRoot = IntPtr.Zero
            mBrowseInfo.pszDisplayName = New String(Chr(0), m_iMAX_PATH)
            ' Caption goes into lpszTitle, the prompt text inside the dialog. The window's title
            ' bar text comes from Title, applied in HookProc.
            mBrowseInfo.lpszTitle = m_sDialogCaption
            ' 0x40 Or 0x10 Or 0x1 = 0x51: new style, edit box, file system folders only.
            mBrowseInfo.ulFlags = BrowseForFolderFlags.NewDialogStyle Or _
                BrowseForFolderFlags.ShowEditControl Or _
                BrowseForFolderFlags.ReturnOnlyFileSystemDirectories
            ' HookProc receives the callback's arguments in order, so its wparam holds the
            ' message's lParam and its lparam holds lpData.
            mBrowseInfo.lpfn = AddressOf HookProc

            ' Show the Dialog
            Dim pidl As IntPtr = SHBrowseForFolder(mBrowseInfo)

            ' A zero item-list pointer means the user cancelled, leaving the result at Cancel.
            If pidl <> IntPtr.Zero Then
                ' Get the folder name
                sDirectory = New String(Chr(0), m_iMAX_PATH)
                ' The path is written into the preallocated 260-character buffer. Only a return
                ' value of exactly 1 counts as success.
                Dim nResult As Integer = SHGetPathFromIDList(pidl, sDirectory)
                If nResult <> 1 Then
                    sDirectory = Nothing
                Else
                    ' Trim the end of the string of the null characters
                    sDirectory = sDirectory.TrimEnd(New Char() {Chr(0)})

                    ' Only return non-null string
                    If sDirectory <> Nothing Then
                        bResult = True
                    End If
                End If

                ' Freed only after the path has been read from it, and only when the pointer was
                ' nonzero.
                CoTaskMemFree(pidl)
            End If

        Catch exp As Exception
            Throw exp
        End Try

        If bResult = True Then
            m_eDialogResult = DialogResult.OK
            ' SelectedItem is only set when the dialog result is OK.
            m_sSelectedItem = sDirectory
        End If

        Return bResult
    End Function

    ' Resets the dialog to initial state
    Public Overrides Sub Reset()
        m_sSelectedItem = Nothing
        ' RunDialog does not restore this flag, so Reset must be called between shows for Title to
        ' be applied again.
        m_bFirstEvent = True
        m_eDialogResult = DialogResult.Cancel
    End Sub

    ' Message loop to modify the dialog
    Protected Overrides Function HookProc( _
                          ByVal hWnd As System.IntPtr, _
                          ByVal msg As Integer, _
                          ByVal wparam As System.IntPtr, _
                          ByVal lparam As System.IntPtr _
                          ) As System.IntPtr
        MyBase.HookProc(hWnd, msg, wparam, lparam)

        ' We want to set the title only once
        If m_bFirstEvent Then
            Try
                ' Set the dialoget title 
                If m_sDialogTitle <> Nothing Then
                    ' Title changes the window's title bar text. Nothing is set when Title is
                    ' Nothing or empty.
                    SetWindowText(hWnd.ToInt32, m_sDialogTitle)
                End If

            Catch oEx As Exception
                ' Ignore exceptions
            Finally
                ' Set in Finally so the title is attempted on the first callback only, even if
                ' SetWindowText throws.
                m_bFirstEvent = False
            End Try
        End If

        ' Every callback message gets zero back, and the base HookProc result is discarded.
        Return m_ptrZero

    End Function

    ' 
    ' Property section
    '

    ' Pulic access to the selected item
    Public ReadOnly Property SelectedItem() As String
        Get
            Return m_sSelectedItem
        End Get
    End Property

    ' Access to the caption of the text box
    Public Property Caption() As String
        Get
            Return m_sDialogCaption
        End Get
        Set(ByVal Value As String)
            m_sDialogCaption = Value
        End Set
    End Property

    ' Access to the title
    Public Property Title() As String
        Get
            Return m_sDialogTitle
        End Get
        Set(ByVal Value As String)
            m_sDialogTitle = Value
        End Set
    End Property
End Class
