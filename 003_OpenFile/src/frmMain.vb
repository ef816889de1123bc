' Opens the file named on the command line with its associated program, then waits hidden and
' deletes the file once that program is done with it. The load handler records the file's write
' time and the start time before launching. Each timer tick decides whether the program has
' finished: by the process exiting, or, when Process.Start returned no process, by opening the
' file exclusively after 20 seconds.
Imports Delimon.Win32.IO
Public Class frmMain

    Private _prcProcess As Process
    Private _strFile As String = ""
    Private _datLastWrite As DateTime
    Private _datStart As DateTime
    Private _boolLocked As Boolean = False

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strFile As String = Command.Trim

        ' Strips surrounding quotes, so "C:\a b.txt" becomes C:\a b.txt; the length check keeps a
        ' lone quote from being cut to a negative length.
        If strFile.Length >= 2 AndAlso strFile.StartsWith("""") AndAlso strFile.EndsWith("""") Then
            strFile = strFile.Substring(1, strFile.Length - 2)
        End If

        If strFile.Length > 0 AndAlso File.Exists(strFile) Then
            lblFile.Text = $"{strFile} wird geöffnet..."
            tmrDelete.Enabled = True
            Try
                ' Captured before launch so that any later edit by the opened program shows up as
                ' a different write time.
                _datLastWrite = File.GetLastWriteTime(strFile)
                _datStart = Now
                _strFile = strFile
                _prcProcess = Process.Start(strFile)
                tmrDelete.Enabled = True
            Catch
                Me.Close()
                End
            End Try
        Else
            Me.Close()
            End
        End If
    End Sub

    Private Sub tmrDelete_Tick(sender As Object, e As EventArgs) Handles tmrDelete.Tick
        Dim boolProcessClosed As Boolean = False

        If Visible Then
            Hide()
        End If

        If _prcProcess IsNot Nothing Then
            boolProcessClosed = _prcProcess.HasExited
        ElseIf Now.Subtract(_datStart).TotalSeconds > 20 Then
            Try
                ' An exclusive open succeeds only when no other handle holds the file; a failure
                ' leaves the flag False and the check repeats on the next tick.
                File.Open(_strFile, Delimon.Win32.IO.FileMode.Open, Delimon.Win32.IO.FileAccess.Read, Delimon.Win32.IO.FileShare.None).Close()
                boolProcessClosed = True
            Catch ex As Exception
            End Try
        End If

        If boolProcessClosed Then
            ' Stopped first so that further ticks during the modal message box cannot raise a
            ' second prompt.
            tmrDelete.Stop()
            Try
                ' An unchanged write time deletes silently; any change needs an explicit Yes. A file
                ' that is already gone only ends the program.
                If File.Exists(_strFile) AndAlso (File.GetLastWriteTime(_strFile) = _datLastWrite OrElse
                        MsgBox($"Die temporäre Datei {_strFile} wurde geändert, soll sie trotzdem gelöscht werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "Temporäre Datei löschen") = MsgBoxResult.Yes) Then
                    File.Delete(_strFile)
                End If
            Catch ex As Exception
            End Try
            Me.Close()
            End
        End If
    End Sub
End Class
