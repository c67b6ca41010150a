''' <summary>
''' Parses command-line flags into Public module fields, checks that the required ones are present,
''' then either lists matching files itself for a dry run or passes the original arguments to
''' FileReporter.mdlMain.Main for move and copy. Main must fill the fields before DryRun reads them,
''' and DebugInfo appends to the shared strDebug log. A runtime error raised in Main or in DryRun
''' goes to errHandler, which prints that log and ends the process.
''' </summary>
Module mdlMain
    Public intLoop As Integer
    Public intLoop2 As Integer
    Public strDebug As String
    ''' <summary>
    ''' Element 0 of the command-line arguments is the program's own path, which the usage messages
    ''' print.
    ''' </summary>
    Public strAppName As String = Environment.GetCommandLineArgs(0)
    Public bolVVVerbose As Boolean
    Public strRunMode As String
    Public strWorkDir As String
    Public strDestDir As String
    ''' <summary>
    ''' Both dates stay Nothing when their flag is absent, and Nothing compares equal to "" in the
    ''' checks below.
    ''' </summary>
    Public dtAccessed As String
    Public dtModified As String
    Public objFileExt() As String
    Public lstFiles() As String
    Public lstSizes() As String
    Public intTotalSize As Integer
    Sub Main(ByVal args() As String)
        On Error GoTo errHandler
        ' With no arguments, the usage text is printed and End stops the process at once.
        If args.Length = 0 Then
            Console.WriteLine("You have specified an insufficient number of arguments;")
            Console.WriteLine("Use: " & strAppName & " -d/m/c -w C:\MyFolder -n E:\MyFolder -x *.txt,*.mp3,*.avi -a/e 25/12/1234 [-v]")
            Console.WriteLine("Or use: " & strAppName & " --help " & vbTab & " for more information")
            End
        Else
            ' The debug log starts here and each DebugInfo call adds a line to it. It is only
            ' shown by errHandler.
            strDebug = "Number of arguments supplied:   " & args.Length
            For intLoop = 0 to args.Length - 1
                ' Flags are matched exactly and case-sensitively. Any other argument, such as an
                ' unknown flag, is skipped without a message.
                Select Case args(intLoop)
                    Case "-d"
                        strRunMode = "dry"
                        DebugInfo("Run Mode:  Dry", False)
                    Case "-m"
                        strRunMode = "move"
                        DebugInfo("Run Mode:  Move", False)
                    Case "-c"
                        strRunMode = "copy"
                        DebugInfo("Run Mode:  Copy", False)
                    Case "-w"
                        ' The flag is the last argument when it has no value after it. For
                        ' example, with "-d -w" the length is 2 and intLoop is 1, so 2 > 1 prints
                        ' the message and ends.
                        If intLoop + 1 > args.Length - 1 Then
                            Console.WriteLine("Please specify a directory to work from")    
                            Console.WriteLine("Use: " & strAppName & " -w C:\MyFolder\Archived")    
                            End                    
                        Else
                            strWorkDir = args(intLoop + 1)
                            DebugInfo("Working Directory:   " & args(intLoop + 1), False)
                            ' Moving past the value stops a path such as "-d" from being read as a
                            ' flag on the next pass.
                            intLoop += 1
                        End If
                    Case "-n"
                        If intLoop + 1 > args.Length - 1 Then
                            Console.WriteLine("Please specify a target directory to copy/move files to")    
                            Console.WriteLine("Use: " & strAppName & " -n D:\MyFolder\Storage")
                            End
                        Else
                            strDestDir = args(intLoop + 1)
                            DebugInfo("Target Directory:   " & args(intLoop + 1), False)
                            intLoop += 1
                        End If
                    Case "-x"
                        If intLoop + 1 > args.Length - 1 Then
                            Console.WriteLine("Please specify at least one valid file extenion to look for, use '*' for anything. For multiple values seperate them with a comma ','")    
                            Console.WriteLine("Use: " & strAppName & " -x *.txt,*.mp3,*.avi,*.*")
                            End
                        Else
                            ' Each entry is later matched with Like, case-sensitively, against the
                            ' whole file name: "*.txt" matches "a.txt", and "*" any name.
                            objFileExt = Split(args(intLoop + 1), ",")
                            DebugInfo("File Extentions:   ", False)
                            ' Split returns a zero-based array, so this runs from 0 to UBound. For
                            ' example, "*.txt,*.mp3" gives indices 0 and 1.
                            For intLoop2 = 0 to UBound(objFileExt) - LBound(objFileExt)
                                DebugInfo(objFileExt.GetValue(intLoop2), False)
                            Next intLoop2
                            intLoop +=1
                        End If
                    Case "-a"
                        If intLoop + 1 > args.Length - 1 Then
                            Console.WriteLine("Please specify the minimum date the file was last accessed ")    
                            Console.WriteLine("Use: " & strAppName & " -a 21/06/1973")
                            End
                        Else
                            ' The date is kept as the text given. DryRun converts it when it
                            ' compares the file times.
                            dtAccessed = args(intLoop + 1)
                            DebugInfo("Date Last Accessed:   " & args(intLoop + 1), False)
                            intLoop += 1
                        End If
                    Case "-e"
                        If intLoop + 1 > args.Length - 1 Then
                            Console.WriteLine("Please specify the minimum date the file was last modified")    
                            Console.WriteLine("Use: " & strAppName & " -e 21/06/1973")
                            End
                        Else
                            dtModified = args(intLoop + 1)
                            DebugInfo("Date Last Modified:   " & args(intLoop + 1), False)
                            intLoop += 1
                        End If
                    Case "-v"
                        ' DebugInfo checks this only for entries passed with bolVerbos True.
                        bolVVVerbose = true
                    ' Help text is printed but nothing ends here, so parsing and the checks below
                    ' still run. "--help" on its own then fails the run-mode check and ends there.
                    Case "--help"
                        Console.WriteLine(strAppName & " - A program for copying or moving files from one directory to another based on either their:" & vbCrLf & "Date Last Accessed - The date the file was last opened or viewed" & vbCrLf & "Date Last Modified - The last time the file was editied or modified")
                        Console.WriteLine("Program use is [executable name].exe [run mode -d/m/c] [working directory -w C:\MyFolder] [target directory -n E:\MyFolder] [file extension -x *.txt,*.avi,*.avi] [date last accessed/modified -a/e 25/12/1234] [be verbose -v]")
                End Select
            Next intLoop
            ' The checks run in order, and the first missing setting ends the process. A later
            ' run-mode flag overwrites an earlier one.
            If strRunMode = "" Then
                Console.WriteLine(vbCrLf & "Please specify a run mode to either do a dry run, copy files or move files")    
                Console.WriteLine("Use: " & strAppName & " -d/m/c")
                Console.WriteLine("-d   Dry Run: Run through a proposed action and log the action that would take place")
                Console.WriteLine("-m   Mopy: Run through a file older than the date modified or that have not been used since the date last accessed")
                Console.WriteLine("-c   Copy: The same as 'Move' except we copy the files somewhere instead (Useful incase a file was processed incorrectly)")
                End
            End If
            If strWorkDir = "" Then
                Console.WriteLine(vbCrLf & "Please specify a working directory to scan for file access/modification matching")    
                Console.WriteLine("Use: " & strAppName & " -w C:\MyFolder\Archived")
                End
            End If
            ' At least one date is required, and either one is enough.
            If dtAccessed = "" Then
                If dtModified = "" Then
                    Console.WriteLine(vbCrLf & "Please specify either a date the file was last access or last modified other no acction shall be taken")    
                    Console.WriteLine("Use: " & strAppName & " -a/e 21/06/1973")
                    Console.WriteLine("-a   Date Last Accessed: Files which have not been ACCESSED since the date given will be actioned")
                    Console.WriteLine("-e   Date Last Modified: Files which have not been MODIFIED since the date given will be actioned")
                    End
                End If
            End If
            ' Only move and copy need a destination. A dry run writes nothing.
            If strRunMode <> "dry" then
                If strDestDir = "" Then
                    Console.WriteLine(vbCrLf & "Please specify a Destination directory to where files shall either be copied or moved")    
                    Console.WriteLine("Use: " & strAppName & " -n D:\MyFolder\Storage")
                    End
                End If
            End If 
            ' Only "dry", "move" or "copy" can reach this point, because an empty mode ended
            ' above.
            Select Case strRunMode
                Case "dry"
                    DryRun()
                Case "move", "copy"
                    FileReporter.mdlMain.Main(args)
            End Select
        End If
        ' Keeps a normal return from falling into errHandler.
        Exit Sub

        errHandler:
        ' Each line of this report ends the run with End, so no error is retried or resumed.
        Console.WriteLine(vbcrlf & vbcrlf & "An error has occured during the operation. Please read below for further debugging information.")
        Console.WriteLine("Error Description:    " & Err.Description)
        Console.WriteLine("Error Source:    " & Err.Source)
        Console.WriteLine("Error Line:  " & Err.Erl)
        Console.WriteLine("Application Details " & vbcrlf & strDebug)
        End
    End Sub

    ''' <summary>
    ''' Prints the full path of each file that matches a pattern and the given dates. It ends the
    ''' process with END instead of returning to Main.
    ''' </summary>
    Public Sub DryRun()
        Dim dirWorking As New System.IO.DirectoryInfo(strWorkDir)
        Dim objFiles() As System.IO.FileInfo
        Dim objFile As System.IO.FileInfo

        Console.WriteLine("1")
        Dim objDir As System.IO.DirectoryInfo
        ' Prepend (LINQ) puts the working folder ahead of the recursive subfolder list, so its own
        ' files are scanned too.
        Dim aryDirectories() As System.IO.DirectoryInfo = dirWorking.GetDirectories("*", System.IO.SearchOption.AllDirectories).Prepend(dirWorking).ToArray()
        Console.WriteLine("2")
        Console.WriteLine("3")
        ' The working folder itself and all its subfolders, at any depth, are scanned.
        For Each objDir in aryDirectories
            Console.WriteLine("4")
            ' GetFiles lists only this folder's files. Subfolders come from their own entries in
            ' aryDirectories.
            objFiles = objDir.GetFiles()
            For Each objFile in objFiles
                Console.WriteLine("5")
                ' Every pattern is tested against each file, so a file that matches two patterns
                ' is printed twice. For example, with "*.txt,*", "a.txt" appears twice.
                For intLoop = 0 to UBound(objFileExt) - LBound(objFileExt)
                    Console.WriteLine("6")
                    ' A date that was not given does not filter; a given one converts in the
                    ' machine's culture, and text that does not convert reaches errHandler.
                    If objFile.Name Like objFileExt.GetValue(intLoop) AndAlso (dtAccessed = "" OrElse objFile.LastAccessTime < CDate(dtAccessed)) AndAlso (dtModified = "" OrElse objFile.LastWriteTime < CDate(dtModified)) Then
                        Console.WriteLine("7")
                        Console.WriteLine(objFile.FullName)
                    End If
                Next intLoop
            Next objFile
        Next objDir
	    END
    End Sub

    ''' <summary>
    ''' Entries passed with bolVerbos False are always appended. Entries passed with True are
    ''' appended only after -v has set bolVVVerbose.
    ''' </summary>
    Public Sub DebugInfo( ByVal strDebugInfo As String, ByVal bolVerbos As Boolean) 
        If bolVerbos Then
            If bolVVVerbose Then
                strDebug = strDebug & vbCrLf & strDebugInfo
            End If  
        Else 
            strDebug = strDebug & vbCrLf & strDebugInfo
        End If
    End Sub

End Module
