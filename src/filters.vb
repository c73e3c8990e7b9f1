''' <summary>
''' A dialog for editing the list of bad words, which is kept in per-user application settings under
''' APP_NAME, section "BadWords", with keys "0", "1" and so on. On load it reads the consecutive
''' keys into the list box and copies opts.use_filters into the checkbox. OK deletes the stored
''' keys, writes the list back numbered from zero, and saves the checkbox state into opts. The
''' checkbox updates opts and enables or disables the editing controls as soon as it is toggled.
''' </summary>
Public Class Filters

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub Filters_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call load_badwords()
        delbut.Enabled = False
        enablefilts.Checked = opts.use_filters
        Call toggle_controls(enablefilts.Checked)
        ' The form is shown before Focus is called, because a control on a hidden form cannot take
        ' the focus.
        Me.Show()
        Me.Refresh()
        addbox.Focus()
    End Sub

    Private Sub addbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addbut.Click
        With addbox
            ' Empty input is ignored, but repeated words are added again without any check.
            If Len(.Text) <> 0 Then
                badwords.Items.Add(.Text)
            End If
            .Text = ""
            .Focus()
        End With
    End Sub

    Private Sub okbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okbut.Click
        Dim ind As Integer = 0
        ' Keys are deleted from "0" upward until DeleteSetting raises an error at the first
        ' missing key. For example, with keys 0 to 4 stored, five are removed and the attempt on
        ' "5" ends the loop.
        On Error Resume Next
        Do
            DeleteSetting(APP_NAME, "BadWords", CStr(ind))
            ind = ind + 1
        Loop Until Err.Number <> 0
        On Error GoTo 0
        ' Rewriting from index 0 with no gaps matches load_badwords, which stops at the first
        ' missing key.
        For ind = 0 To badwords.Items.Count - 1
            SaveSetting(APP_NAME, "BadWords", CStr(ind), CStr(badwords.Items.Item(ind)))
        Next
        opts.use_filters = enablefilts.Checked
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reading stops at the first key that is missing or empty, so stored keys 0, 1 and 3 would
    ''' load only the first two.
    ''' </summary>
    Private Sub load_badwords()
        Dim ind As Integer
        Dim val As String = ""
        ind = 0
        badwords.Items.Clear()
        Do
            val = GetSetting(APP_NAME, "BadWords", CStr(ind), "")
            If Len(val) <> 0 Then
                badwords.Items.Add(val)
            End If
            ind = ind + 1
        Loop While Len(val) <> 0
    End Sub

    Private Sub badwords_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles badwords.SelectedIndexChanged
        delbut.Enabled = True
    End Sub

    Private Sub delbut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delbut.Click
        ' SelectedIndex is -1 when nothing is selected, and RemoveAt would throw on that value.
        If badwords.SelectedIndex >= 0 Then
            badwords.Items.RemoveAt(badwords.SelectedIndex)
        End If
    End Sub

    Private Sub enablefilts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles enablefilts.CheckedChanged
        ' The shared option changes here, as soon as the box is toggled, not only when OK is
        ' clicked.
        opts.use_filters = enablefilts.Checked
        Call toggle_controls(opts.use_filters)
    End Sub

    Private Sub toggle_controls(ByVal which As Boolean)
        addbox.Enabled = which
        badwords.Enabled = which
        addbut.Enabled = which
        delbut.Enabled = which
    End Sub

End Class
