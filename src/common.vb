''' <summary>
''' Startup logic and shared state for the screen saver. Main quits at once if another process with
''' the same name is already running. On a 1.x runtime it then moves the settings file between
''' ".config" and ".cfg" according to the runtime revision, shows the restart form and exits.
''' Otherwise it acts on the first command-line switch: /c shows a message, /p does nothing, and
''' anything else runs Form1. The module also holds globals shared across forms, such as the options
''' structure and the argument array, plus SetWindowPos wrappers that change only a window's topmost
''' status.
''' </summary>
Module common
    Public g_running As Boolean
    Public Const BADWORD_FILE As String = "\spigot.bw"
    Public Const APP_NAME As String = "WebSpigot"
    Public bad_words As ListBox
    Public opts As opt_struct

    Public args() As String

    ''' <summary>
    ''' These are the special insert-after handles that SetWindowPos recognises for moving a window
    ''' into or out of the topmost band.
    ''' </summary>
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOSIZE As Integer = &H1
    ''' <summary>
    ''' The value 3 is SWP_NOMOVE Or SWP_NOSIZE (2 Or 1), so SetWindowPos ignores the zero position
    ''' and size arguments and changes only the z-order.
    ''' </summary>
    Private Const TOPMOST_FLAGS As Integer = &H3

    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As IntPtr, ByVal _
        hWndInsertAfter As IntPtr, ByVal x As Integer, ByVal y As Integer, _
        ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Boolean

    Public Sub Main(ByVal CmdArgs() As String)
        Dim first_arg As String = ""

        '#####################################################################
        ' Single Instance Check
        '#####################################################################
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            ' A count above one means another process with this name is running, so this instance
            ' stops before touching files or creating forms.
            Application.Exit()
            Exit Sub
        End If
        '#####################################################################

        Const DOT_NET_REV_1_0_v3705 As Integer = 2032
        ' The nested Select below runs only for major 0 or 1 with minor 0 or 1, and then branches
        ' on the revision number alone.
        Dim mv, mvi, rv As Integer
        mv = System.Environment.Version.Major
        mvi = System.Environment.Version.Minor
        rv = System.Environment.Version.Revision

        '###############################################
        '     Version Upgrade bits from this point on
        '###############################################
        Select Case mv
            Case 0, 1
                Select Case mvi
                    Case 0, 1
                        Select Case rv
                            ' For example, a revision of 573 falls into this branch, while a
                            ' revision of 2032 or higher takes the next one.
                            Case Is < DOT_NET_REV_1_0_v3705
                                If IO.File.Exists(Application.StartupPath & "\spigot.scr.config") Then
                                    If IO.File.Exists(Application.StartupPath & "\spigot.scr.cfg") Then
                                        IO.File.Delete(Application.StartupPath & "\spigot.scr.cfg")
                                    End If
                                    ' File.Move throws if the destination already exists, which is
                                    ' why any old ".cfg" is deleted first.
                                    IO.File.Move(Application.StartupPath & "\spigot.scr.config", Application.StartupPath & "\spigot.scr.cfg")
                                    Dim rfrm As Form = New restart
                                    ' The modal restart dialog is followed by an exit, so a run
                                    ' that renames the file never reaches the switch handling
                                    ' below.
                                    rfrm.ShowDialog()
                                    Application.Exit()
                                    Exit Sub
                                End If '.config to .cfg
                            ' At or above the threshold a .cfg file is renamed back to .config,
                            ' replacing an existing .config, followed by the same restart and exit.
                            Case Is >= DOT_NET_REV_1_0_v3705
                                If IO.File.Exists(Application.StartupPath & "\spigot.scr.cfg") Then 'default
                                    If IO.File.Exists(Application.StartupPath & "\spigot.scr.config") Then
                                        IO.File.Delete(Application.StartupPath & "\spigot.scr.config")
                                    End If
                                    IO.File.Move(Application.StartupPath & "\spigot.scr.cfg", Application.StartupPath & "\spigot.scr.config")
                                    Dim rfrm As Form = New restart
                                    rfrm.ShowDialog()
                                    Application.Exit()
                                    Exit Sub
                                End If
                            Case Else
                                MsgBox("Unknown DotNet version " & mv & "." & mvi & "." & rv, MsgBoxStyle.Information)
                        End Select
                End Select
        End Select
        ''#####################################################################

        args = CmdArgs
        ' UBound of an empty array is -1, so with no arguments first_arg stays empty and the Case
        ' Else path runs the main form.
        If UBound(CmdArgs) >= 0 Then
            first_arg = CmdArgs(0)
        End If

        ''#####################################################################
        ' Handle commandline switches
        ''#####################################################################
        Dim switch_code As String = Left(first_arg, 2)
        ' Only the first two characters are compared, so an argument such as "/c:123" is still
        ' handled as /c.
        Select Case switch_code
            Case "/c" 'Config, aka options
                MsgBox("There are no settings for this screensaver.", MsgBoxStyle.Information, "No Settings")
            ' Preview mode draws nothing and falls straight through to Application.Exit.
            Case "/p" 'Preview
            Case Else
                Dim mfrm As Form = New Form1
                Application.Run(mfrm)
        End Select
        ' This is reached once Application.Run returns after the main form closes, or right after
        ' the /c and /p cases.
        Application.Exit()
        ''#####################################################################
    End Sub

    Public Sub MakeNormal(ByVal hwnd As Long)
        ' The handle arrives as a Long and is wrapped in an IntPtr. HWND_NOTOPMOST moves the
        ' window back behind all topmost windows.
        SetWindowPos(New IntPtr(hwnd), New IntPtr(HWND_NOTOPMOST), 0, 0, 0, 0, TOPMOST_FLAGS)
    End Sub

    Public Sub MakeTopMost(ByVal hwnd As Long)
        SetWindowPos(New IntPtr(hwnd), New IntPtr(HWND_TOPMOST), 0, 0, 0, 0, TOPMOST_FLAGS)
    End Sub

    ''' <summary>
    ''' Because opts is a single module-level value, a change such as the Filters form setting
    ''' use_filters is seen by any other code that reads opts afterwards.
    ''' </summary>
    Public Structure opt_struct
        Public w As Integer
        Public h As Integer
        Public l As Integer
        Public t As Integer
        Public min_h As Integer
        Public max_h As Integer
        Public min_w As Integer
        Public max_w As Integer
        Public debug_mode As Boolean
        Public screen_saver As Boolean
        Public use_filters As Boolean
    End Structure

End Module
