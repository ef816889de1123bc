''' <summary>
''' Start of MiniBackup.exe: one backup run of all folders in config.dat, the log on standard
''' output. The parameters are those Common.GetHelp lists.
''' </summary>
Public Module modMain

#Region " Command line "

    Public Function CommandLine_Quiet() As Boolean
        Return HasParameter("-quiet")
    End Function

    Public Function CommandLine_HideSkipped() As Boolean
        Return HasParameter("-hideskipped")
    End Function

    Private Function HasParameter(ByVal strParameter As String) As Boolean
        Return Array.Exists(Environment.GetCommandLineArgs, Function(strArg As String) strArg.Equals(strParameter, StringComparison.OrdinalIgnoreCase))
    End Function

#End Region

#Region " Main "

    Public Sub Main(ByVal strArgs() As String)

        Dim lstArgs As New List(Of String)(strArgs)
        Dim intLog As Integer = lstArgs.FindIndex(Function(strArg As String) strArg.Equals("-log", StringComparison.OrdinalIgnoreCase))

        If HasParameter("-help") Then

            Console.WriteLine(Common.GetHelp())

        Else

            Dim bckBackup As New Backup

            If HasParameter("-stderr") Then
                AddHandler bckBackup.Error, Sub(staStatus As Status) Console.Error.WriteLine(staStatus.Message)
            End If

            bckBackup.Start()

            Console.WriteLine(bckBackup.Log)

            ' A file name may follow -log; without one the log goes to the default file in the
            ' target root.
            If intLog > -1 Then
                If intLog + 1 < lstArgs.Count AndAlso Not lstArgs(intLog + 1).StartsWith("-") Then
                    bckBackup.SaveLog(lstArgs(intLog + 1))
                Else
                    bckBackup.SaveLog()
                End If
            End If

            If Not HasParameter("-autoquit") Then
                Console.WriteLine("Zum Beenden die Eingabetaste drücken.")
                Console.ReadLine()
            End If

        End If

    End Sub

#End Region

End Module
