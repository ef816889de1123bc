' Shows a text file in a form one page of at most MAX_LINES lines at a time. Init fills the
' encoding list and stores the path, then calls LoadText. LoadText runs again whenever the
' encoding or the scrollbar changes, and each time it rereads the file from its start. The first
' load counts all lines into _intLines, which then sizes the scrollbar. The text box supports Ctrl
' or Alt plus mouse-wheel zoom and a case-insensitive regex search that wraps around.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports MiniBackup

Public Class frmTextPreview
    ''' <summary>
    ''' Page size in lines; it is also the scrollbar's LargeChange.
    ''' </summary>
    Private Const MAX_LINES As Integer = 10000
    Private _strFile As String
    Private _strLastSearch As String
    ''' <summary>
    ''' Total line count of the file; it stays 0 until the first load has read the whole file.
    ''' </summary>
    Private _intLines As Integer = 0

    Private Sub txtText_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtText.KeyUp
        If e.KeyCode = Keys.F3 Then
            Search()
        ElseIf e.KeyCode = Keys.F6 OrElse (e.KeyCode = Keys.F AndAlso e.Control) Then
            txtSearch.Focus()
        End If
    End Sub

    Private Sub txtText_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtText.MouseWheel
        If My.Computer.Keyboard.CtrlKeyDown OrElse My.Computer.Keyboard.AltKeyDown Then
            ' Each wheel turn changes the size by one point in its direction, held between 8 and
            ' 36, so a 36-point font stays at 36 when scrolled up.
            Dim dblSize As Single = Math.Min(36.0F, Math.Max(8.0F, txtText.Font.Size + Math.Sign(e.Delta)))
            Dim fntOld As Font = txtText.Font
            Dim fntNew As Font = New Font(fntOld.FontFamily, dblSize, fntOld.Style)
            txtText.Font = fntNew
            ' The old font is freed only after the text box has switched to the new one.
            fntOld.Dispose()
        End If
    End Sub

    Public Sub Init(ByVal strPath As String, ByVal strCaption As String)
        Dim lstEncodings As New List(Of String)
        Dim eDefault As Encoding = Encoding.Default

        ' Several encodings can report the same BodyName, so each name is listed once.
        For Each eOption As EncodingInfo In Encoding.GetEncodings()
            Dim strName As String = eOption.GetEncoding.BodyName
            If Not lstEncodings.Contains(strName) Then
                lstEncodings.Add(strName)
            End If
        Next
        lstEncodings.Sort()
        For Each strEncoding As String In lstEncodings
            cboEncoding.Items.Add(strEncoding)
        Next
        ' This raises SelectedIndexChanged and runs LoadText while _strFile is still unset, so
        ' that call loads nothing; the real load follows below.
        cboEncoding.SelectedItem = eDefault.BodyName

        _strFile = strPath
        Me.Text = strCaption
        LoadText()
    End Sub

    Private Sub LoadText()
        Dim eEncoding As Encoding
        Try
            ' An unknown name or an empty selection falls back to the system default encoding.
            eEncoding = Encoding.GetEncoding(CStr(cboEncoding.SelectedItem))
        Catch ex As Exception
            eEncoding = Encoding.Default
        End Try
        If If(_strFile, "").Length > 0 AndAlso Delimon.Win32.IO.File.Exists(_strFile) Then
            Dim fsStream As Delimon.Win32.IO.FileStream = Delimon.Win32.IO.File.OpenRead(_strFile)
            ' A byte order mark in the file overrides the encoding chosen in the list.
            Dim srStreamReader As StreamReader = New StreamReader(fsStream, eEncoding, True)
            Dim sbText As New StringBuilder()
            Dim intStartLine As Integer = 0
            Dim intLine As Integer = 0
            Dim intLoadedLines As Integer = 0

            intStartLine = vscRegion.Value
            Try
                Do While Not srStreamReader.EndOfStream
                    Dim strLine As String = srStreamReader.ReadLine()
                    intLine += 1
                    ' intLine is counted from 1, and every line after the scrollbar position is kept
                    ' until a page of MAX_LINES lines is full.
                    If intLine > intStartLine AndAlso intLoadedLines < MAX_LINES Then
                        sbText.AppendLine(strLine)
                        intLoadedLines += 1
                    ElseIf intLine > intStartLine AndAlso _intLines > 0 Then
                        Exit Do
                    End If
                Loop
                ' Taken before the close, which clears the reader's encoding.
                eEncoding = srStreamReader.CurrentEncoding
            Finally
                srStreamReader.Close()
            End Try

            If _intLines = 0 Then
                _intLines = intLine
            End If

            vscRegion.Minimum = 0
            vscRegion.Maximum = _intLines
            vscRegion.SmallChange = 2000
            vscRegion.LargeChange = MAX_LINES
            ' The scrollbar is hidden when the whole file fits in one page.
            vscRegion.Visible = (_intLines > MAX_LINES)

            Try
                ' When a byte order mark picked another encoding, the list follows it and is
                ' locked. Setting the item reloads the text with that encoding.
                If eEncoding.BodyName <> CStr(cboEncoding.SelectedItem) Then
                    cboEncoding.SelectedItem = eEncoding.BodyName
                    cboEncoding.Enabled = False
                End If
            Catch
            End Try

            ' The range label appears only when lines were read that are not on this page.
            lblRange.Visible = (intLine > intLoadedLines)
            lblRange.Text = String.Format("Angezeigt wird Zeile {0} bis {1} von insgesamt {2}.", intStartLine + 1, intStartLine + intLoadedLines, _intLines)
            txtText.Text = sbText.ToString()
            txtText.SelectionStart = 0
        End If
    End Sub

    Private Sub cboEncoding_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboEncoding.SelectedIndexChanged
        LoadText()
    End Sub

    Private Sub chkWrap_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkWrap.CheckedChanged
        txtText.WordWrap = chkWrap.Checked
    End Sub

    Private Sub txtSearch_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtSearch.KeyUp
        If e.KeyCode = Keys.Enter Then
            Search()
        End If
    End Sub

    Private Sub Search()
        If txtSearch.Text.Length > 0 Then
            Dim moMatches As MatchCollection = Nothing
            Try
                ' An invalid pattern throws, and the catch leaves no matches, so the search does
                ' nothing.
                moMatches = Regex.Matches(txtText.Text, txtSearch.Text, RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Catch
            End Try

            If moMatches IsNot Nothing AndAlso moMatches.Count > 0 Then
                Dim blnWrapped As Boolean = False
                Do While True
                    For Each mMatch As Match In moMatches
                        ' The first match starting at or after the end of the selection is taken.
                        ' With matches at 5 and 40 and "abc" selected at 40, none starts at 43 or
                        ' later, so the loop wraps and selects 5. It always ends because at least
                        ' one match exists.
                        If mMatch.Index >= txtText.SelectionStart + txtText.SelectionLength OrElse blnWrapped Then
                            txtText.Select(mMatch.Index, mMatch.Length)
                            txtText.ScrollToCaret()
                            Exit Sub
                        End If
                    Next
                    txtText.SelectionStart = 0
                    txtText.SelectionLength = 0
                    blnWrapped = True
                Loop
            End If
        End If
    End Sub

    Private Sub vscRegion_ValueChanged(sender As Object, e As System.EventArgs) Handles vscRegion.ValueChanged
        LoadText()
    End Sub
End Class
