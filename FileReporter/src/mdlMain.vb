Imports System.IO

''' <summary>
''' All state lives in module-level fields, so each process handles exactly one run. Main ends the
''' program with End on every path.
''' </summary>
Public Module mdlMain

    'Global vars
    Public intLoop As Integer
    Public intLoop2 As Integer
    ''' <summary>
    ''' The first command-line item is the program name as invoked. The help texts below are built
    ''' from it when the module is first used.
    ''' </summary>
    Public strAppName As String = System.Environment.GetCommandLineArgs(0)
    Public rflAssembly As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
    ''' <summary>
    ''' InStrRev gives the 1-based position of the last separator, so the substring keeps it:
    ''' "/opt/tools/fr.dll" gives "/opt/tools/". The default log path relies on that trailing separator.
    ''' </summary>
    Public strAppPath As String = rflAssembly.Location.Substring(0, InStrRev(rflAssembly.Location, Path.DirectorySeparatorChar))
    ''' <summary>
    ''' The debug text starts with a line break, so it prints apart from whatever came before it.
    ''' </summary>
    Public strDebug As String = vbCrLf
    Public bolVVVerbose As Boolean
    Public strLogFile As String
    ''' <summary>
    ''' This takes the bare program name without its folder or extension. It replaces "/" and
    ''' ":", which file names cannot hold, in the culture-formatted date and time.
    ''' </summary>
    Public strLogName As String = Path.GetFileNameWithoutExtension(strAppName) & "_" & Replace(Date.Today, "/", "-") & "_" & Replace(TimeOfDay, ":", "-") & ".log"
    Public bolLogging As Boolean
    Public strRunMode As String
    Public strWorkDir As String
    Public strDestDir As String
    Public dtSupplied As Date
    Public bolAccessed As Boolean
    Public bolModified As Boolean
    Public bolCreated As Boolean
    Public objFileExt() As String
    Public lstFiles As New ArrayList
    Public lstSizes As New ArrayList
    Public intTotalSize As Long
    Public intTotalFiles As Integer
    Public intTotalScandFiles As Integer
    Public intTotalScandSize As Long
    Public intTotalFolders As Long
    Public strHelpRunMode As String = "Use: " & strAppName & " -d/m/c/o" & vbCrLf & vbCrLf & _
                                      "-d   Dry Run: Run through a proposed actions and log the action that would take place" & vbCrLf & vbCrLf & _
                                      "-m   Move: Move files from the working directory to the target directory that match the search criteria" & vbCrLf & vbCrLf & _
                                      "-c   Copy: Copy files from the working directory to the target directory that match the search criteria (Useful incase a file was processed incorrectly)" & vbCrLf & vbCrLf & _
                                      "-o   Delete: THIS WILL DELETE FILES THAT MATCH THE SEARCH CRITERIA AND SHOULD BE USED WITH EXTREME CAUTION"
    Public strHelpWorkDir As String = "Use: " & strAppName & " -w C:\MyFolder\Archived" & vbCrLf & "**You must have Read and Write permissions in the working directory**"
    Public strHelpDestDir As String = "Use: " & strAppName & " -n E:\MyFolder\LongTermStore" & vbCrLf & "**You must have Read and Write permissions in the destination directory**"
    Public strHelpFileExt As String = "Any file extention can be given or '.*' which is used for all file extentions" & vbCrLf & _
                                      "For multiple values seperate them with a comma     `" & vbCrLf & vbCrLf & _
                                      "Use: " & strAppName & " -x .txt,.mp3,.avi" & vbCrLf & _
                                      "Or Use: " & strAppName & " -x .*"
    Public strHelpDateAoM As String = "Use: " & strAppName & " -a/e/g 21/06/1973" & vbCrLf & _
                                      "-a   Date Last Accessed: Files which have not been ACCESSED since the date given will be actioned" & vbCrLf & _
                                      "-e   Date Last Modified: Files which have not been MODIFIED since the date given will be actioned" & vbCrLf & _
                                      "-g   Date Created: Files which have been CREATED before this date will be actioned"
    Public strHelpVerbose As String = "The verbose option simple enables a greater more verbose level of debug logging for when errors occued and the debug log is dumped to the screen" & vbCrLf & _
                                      "Use: " & strAppName & " -v"
    Public strHelpLogging As String = "This option enables the creation of an output log which will store debugging info of the program. You use the logging switch '-l' and specifiy a full path to store the log in a custom directory or if no path is given the program execution directorty is used" & vbCrLf & _
                                      "Use :" & strAppName & " -l C:\Folder1\Folder2\Logs" & vbCrLf & _
                                      "Or use: " & strAppName & " -l    Which will use:" & vbCrLf & _
                                      strAppPath & "\" & strAppName & "-" & Date.Today & "-" & TimeOfDay & ".log"
    Public strProgDesc As String = strAppName & " - A program for copying or moving files from one directory to another based on either their:" & vbCrLf & vbCrLf & _
                                    "Date Last Accessed - The date the file was last opened or viewed" & vbCrLf & vbCrLf & _
                                    "Date Last Modified - The last time the file was editied or modified" & vbCrLf & vbCrLf & _
                                    "This process can be further filtered with file extention filtering"
    Public strProgUsage As String = "Program use is [executable name].exe [run mode -d/m/c/o]" & vbCrLf & _
                                    "[working directory -w C:\MyFolder]" & vbCrLf & _
                                    "[target directory -n E:\MyFolder]" & vbCrLf & _
                                    "[file extension -x .txt,.mp3,.avi]" & vbCrLf & _
                                    "[date last accessed/modified/created -a/e/g 25/12/1234]" & vbCrLf & _
                                    "[be verbose -v]" & vbCrLf & _
                                    "[enable output logging -l C:\Folder1\Folder2\Logs]" & vbCrLf & _
                                    "[display credits -z]"
    Public strProgCredits As String = ""

    Sub Main(ByVal args() As String)

        ' Any runtime error here or in the subs called from here jumps to e, which ends the
        ' program. Files already moved or copied stay where they are, and the log file is not
        ' written.
        On Error GoTo e

        'Make sure we have passed some arguments
        If args.Length = 0 Then
            Console.WriteLine("You have specified an insufficient number of arguments;")
            Console.WriteLine(strProgUsage)
            Console.WriteLine("Or use: " & strAppName & " --help " & vbTab & " for more information")
            End
        End If

        'Loop the arguements
        For intLoop = 0 To args.Length - 1
            ' Switches match exactly and case-sensitively. Any other argument, including an
            ' unknown switch, is ignored without a message.
            Select Case args(intLoop)
                Case "-d"
                    strRunMode = "dry"
                    DebugInfo("Run Mode:  Dry", 0)
                Case "-m"
                    strRunMode = "move"
                    DebugInfo("Run Mode:  Move", 0)
                Case "-c"
                    strRunMode = "copy"
                    DebugInfo("Run Mode:  Copy", 0)
                Case "-o"
                    strRunMode = "delete"
                    DebugInfo("Run Mode:  Delete", 0)
                Case "-w"
                    ' This is true when the switch is the last argument, so no value follows it.
                    ' Otherwise intLoop is advanced once more to skip the consumed value.
                    If intLoop + 1 > args.Length - 1 Then
                        Console.WriteLine("Please specify a directory to work from")
                        Console.WriteLine(strHelpWorkDir)
                        End
                    Else
                        strWorkDir = args(intLoop + 1)
                        DebugInfo("Working Directory:   " & args(intLoop + 1), 0)
                        intLoop += 1
                    End If
                Case "-n"
                    If intLoop + 1 > args.Length - 1 Then
                        Console.WriteLine("Please specify a target directory to copy/move files to")
                        Console.WriteLine(strHelpDestDir)
                        End
                    Else
                        strDestDir = args(intLoop + 1)
                        DebugInfo("Target Directory:   " & args(intLoop + 1), 0)
                        intLoop += 1
                    End If
                Case "-x"
                    If intLoop + 1 > args.Length - 1 Then
                        Console.WriteLine("Please specify at least one valid file extenion")
                        Console.WriteLine(strHelpFileExt)
                        End
                    Else
                        objFileExt = Split(args(intLoop + 1), ",")
                        DebugInfo("File Extentions:   ", 0)
                        ' LBound of a Split result is 0, so this covers every element.
                        For intLoop2 = 0 To UBound(objFileExt) - LBound(objFileExt)
                            DebugInfo(objFileExt.GetValue(intLoop2), 0)
                        Next
                        intLoop += 1
                    End If
                Case "-a"
                    If intLoop + 1 > args.Length - 1 Then
                        Console.WriteLine("Please specify the minimum date the file was last accessed ")
                        Console.WriteLine(strHelpDateAoM)
                        End
                    Else
                        ' The text is converted to a Date using the current culture, so the
                        ' machine decides the day/month order of the help text. Text that cannot
                        ' be converted raises an error handled at e. Repeating the same switch
                        ' keeps the last value, and mixing -a, -e and -g is rejected after the
                        ' loop.
                        dtSupplied = args(intLoop + 1)
                        bolAccessed = True
                        DebugInfo("Date Last Accessed:   " & args(intLoop + 1), 0)
                        intLoop += 1
                    End If
                Case "-e"
                    If intLoop + 1 > args.Length - 1 Then
                        Console.WriteLine("Please specify the minimum date the file was last modified")
                        Console.WriteLine(strHelpDateAoM)
                        End
                    Else
                        dtSupplied = args(intLoop + 1)
                        bolModified = True
                        DebugInfo("Date Last Modified:   " & args(intLoop + 1), 0)
                        intLoop += 1
                    End If
                Case "-g"
                    If intLoop + 1 > args.Length - 1 Then
                        Console.WriteLine("Please specify the minimum date the file was created")
                        Console.WriteLine(strHelpDateAoM)
                        End
                    Else
                        dtSupplied = args(intLoop + 1)
                        bolCreated = True
                        DebugInfo("Date Created:   " & args(intLoop + 1), 0)
                        intLoop += 1
                    End If
                Case "-v"
                    bolVVVerbose = True
                Case "--help"
                    If intLoop + 1 > args.Length - 1 Then
                        Console.WriteLine(strProgDesc)
                        Console.WriteLine(strProgUsage)
                        Console.WriteLine(vbCrLf & "For full details of a command line option use: " & strAppName & " --help [OPTION]" & vbCrLf & "Example: " & strAppName & " --help -d" & vbCrLf & "This will display the full help text about the dry run option")
                        End
                    Else
                        Select Case args(intLoop + 1)
                            Case "-d"
                                Console.WriteLine(strHelpRunMode)
                                End
                            Case "-m"
                                Console.WriteLine(strHelpRunMode)
                                End
                            Case "-c"
                                Console.WriteLine(strHelpRunMode)
                                End
                            Case "-o"
                                Console.WriteLine(strHelpRunMode)
                                End
                            Case "-w"
                                Console.WriteLine(strHelpWorkDir)
                                End
                            Case "-n"
                                Console.WriteLine(strHelpDestDir)
                                End
                            Case "-x"
                                Console.WriteLine(strHelpFileExt)
                                End
                            Case "-a"
                                Console.WriteLine(strHelpDateAoM)
                                End
                            Case "-e"
                                Console.WriteLine(strHelpDateAoM)
                                End
                            Case "-g"
                                Console.WriteLine(strHelpDateAoM)
                                End
                            Case "-v"
                                Console.WriteLine(strHelpVerbose)
                                End
                            Case "-l"
                                Console.WriteLine(strHelpLogging)
                                End
                            Case Else
                                Console.WriteLine("You have specified an incorrect option for requestion full help text")
                                Console.WriteLine(strProgUsage)
                                End
                        End Select
                    End If
                Case "-l"
                    bolLogging = True
                    If intLoop + 1 > args.Length - 1 Then
                        strLogFile = strAppPath & strLogName
                    Else
                        ' The log goes inside the folder. Whatever argument follows -l is taken
                        ' as the folder, even another switch.
                        strLogFile = Path.Combine(args(intLoop + 1), strLogName)
                        intLoop += 1
                    End If
                Case "-z"
                    Credits()
                    End
            End Select
        Next

        ' VB treats Nothing as equal to "", so this also catches a switch that was never given.
        If strRunMode = "" Then
            Console.WriteLine(vbCrLf & "Please specify a run mode to either do a dry run, copy files or move files")
            Console.WriteLine(strHelpRunMode)
            End
        End If

        If strWorkDir = "" Then
            Console.WriteLine(vbCrLf & "Please specify a working directory to scan for file access/modification matching")
            Console.WriteLine(strHelpWorkDir)
            End
        End If

        If bolAccessed = False Then
            If bolModified = False Then
                If bolCreated = False Then
                    Console.WriteLine(vbCrLf & "Please specify either a date the file was last access, modified or created")
                    Console.WriteLine(strHelpDateAoM)
                    End
                End If
            End If
        End If

        ' On Booleans, And is a logical test. This is true when any two, or all three, date
        ' switches were given.
        If (bolAccessed And bolModified) Or (bolAccessed And bolCreated) Or (bolModified And bolCreated) Then
            Console.WriteLine(vbCrLf & "You can not specify a more than one: " & vbCrLf & "Date Last Accessed, Date Last Modified or Date Created when search for files. Please specify only one.")
            Console.WriteLine(strHelpDateAoM)
            End
        End If

        ' Only a dry run may go without a destination.
        If strRunMode <> "dry" Then
            If strDestDir = "" Then
                Console.WriteLine(vbCrLf & "Please specify a destination directory to where files shall either be copied or moved")
                Console.WriteLine(strHelpDestDir)
                Console.WriteLine(strHelpRunMode)
                End
            End If
        End If

        ' Nothing means -x was never given.
        If objFileExt Is Nothing OrElse objFileExt.Length = 0 Then
            Console.WriteLine("Please specify at least one valid file extenion to look for, use '.*' for anything. For multiple values seperate them with a comma ','")
            Console.WriteLine(strHelpFileExt)
            End
        End If

        ' Move, copy and delete first run DryRun, because Action works only from the lstFiles that the
        ' scan fills.
        Select Case strRunMode
            Case "dry"
                'Start a dry run
                DryRun()
                'Write out the log
                For intLoop = 0 To lstFiles.Count - 1
                    Console.WriteLine(lstFiles(intLoop))
                Next
            Case "move"
                'First do a drtry run 
                DryRun()
                'Then do the file actions
                Action()
            Case "copy", "delete"
                DryRun()
                Action()
        End Select

        'Write out the debugging info
        Console.WriteLine(strDebug)
        'Write out the log
        If bolLogging = True Then
            ' False overwrites any existing file of that name instead of appending.
            Dim sw As New StreamWriter(strLogFile, False)
            For intLoop = 0 To lstFiles.Count - 1
                ' The two lists stay index-aligned because AddFile always adds to both together.
                sw.WriteLine(lstSizes(intLoop) & " " & vbTab & vbTab & lstFiles(intLoop))
            Next
            sw.WriteLine(strDebug)
            sw.Close()
        End If

        End

e:
        Console.WriteLine(vbCrLf & vbCrLf & "An error has occured during the operation. Please read below for further debugging information.")
        Console.WriteLine("Error Description:    " & Err.Description)
        Console.WriteLine("Error Source:    " & Err.Source)
        Console.WriteLine("Error Line:  " & Err.Erl)
        Console.WriteLine("Application Details " & vbCrLf & strDebug)

        End

    End Sub

    ''' <summary>
    ''' This fills lstFiles and the totals by adding to them without clearing, so it runs once per
    ''' process.
    ''' </summary>
    Sub DryRun()
        'This sub runs a dry run on what files match the search criteria

        'Create a new DirectoryInfo object named dirInfo. This is a special class in .NET that can be used to reference folders and files on hard disks. 
        'For all functions see http://msdn.microsoft.com/library/en-us/cpref/html/frlrfsystemiodirectoryinfoclasstopic.asp
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(strWorkDir)

        ' Call our user-created (below) recursive function RecurseFolders, and pass to it dirInfo.
        ' This function goes through the passed directory to search all subdirectories recursively.
        RecurseFolders(dirInfo)
        'End of dry run, report the outcome
        DebugInfo("Total number of files to be actioned:   " & intTotalFiles, 0)
        DebugInfo("Total size of all files to be actioned:   " & SizeUnits(intTotalSize), 0)
        DebugInfo("Total number of all files scanned:   " & intTotalScandFiles, 1)
        DebugInfo("Total size of all files scanned:   " & SizeUnits(intTotalScandSize), 1)
        DebugInfo("Total number of all folders scanned:   " & intTotalFolders, 1)
    End Sub

    ''' <summary>
    ''' Each folder's files are checked before its subfolders, and recursion goes as deep as the
    ''' tree. The folder count includes the starting folder. If GetDirectories or GetFiles fails on
    ''' any folder, for example for lack of permission, the error ends the whole run.
    ''' </summary>
    Sub RecurseFolders(ByVal dirInfo As DirectoryInfo)

        ' Call our user-created (below) recursive function RecurseFiles(dirInfo), to recursively 
        ' check all files in this directory (passed in dirInfo)
        RecurseFiles(dirInfo)

        ' We've now done all the files in this directory, now add 1 to our total folder count
        intTotalFolders = intTotalFolders + 1

        ' Call our user-created function (above) RecurseFolders for each sub-directory of this directory (passed in dirInfo).
        ' This lets us do all the folders and their files in one single pass.
        Dim diNext As DirectoryInfo

        For Each diNext In dirInfo.GetDirectories()
            RecurseFolders(diNext)
        Next

    End Sub

    Sub RecurseFiles(ByVal dirInfo As DirectoryInfo)
        ' Simply loop through all the FileInfo objects within the passed directory object's GetFiles() collection.
        Dim fiNext As FileInfo
        For Each fiNext In dirInfo.GetFiles()
            ' Add 1 to our total file count
            intTotalScandFiles += 1
            ' Add the size in bytes of this file to our total size count
            intTotalScandSize += fiNext.Length
            ' intLoop is module-wide and this loop overwrites it, so the scan must not run from
            ' inside another loop over intLoop.
            For intLoop = 0 To UBound(objFileExt) - LBound(objFileExt)
                ' The "=" comparison is case-sensitive under the default Option Compare Binary,
                ' and Extension includes the dot. So ".TXT" does not match ".txt", and list
                ' entries need their dot. An entry in FileReported's wildcard form, such as
                ' "*.txt", is matched against the whole name with Like. A file is checked once,
                ' at the first entry it matches, even when it matches ".txt" and ".*".
                If fiNext.Extension = objFileExt.GetValue(intLoop) OrElse objFileExt.GetValue(intLoop) = ".*" OrElse fiNext.Name Like objFileExt.GetValue(intLoop) Then
                    'Check if the file meets the date criteria
                    'pass the full name to the checker and let it decide what to do
                    CheckFile(fiNext.FullName)
                    Exit For
                End If
            Next
        Next
    End Sub

    Sub CheckFile(ByVal strFullName As String)

        If bolAccessed = True Then
            ' The test is strictly earlier. A date given without a time means midnight at its
            ' start, so files touched during that day itself are not matched.
            If File.GetLastAccessTime(strFullName) < dtSupplied Then
                AddFile(strFullName)
            End If
        End If

        If bolModified = True Then
            If File.GetLastWriteTime(strFullName) < dtSupplied Then
                AddFile(strFullName)
            End If
        End If

        If bolCreated = True Then
            If File.GetCreationTime(strFullName) < dtSupplied Then
                AddFile(strFullName)
            End If
        End If

    End Sub

    Sub AddFile(ByVal strFullName As String)

        intTotalFiles += 1
        ' The size is read again from disk, once for the total and once for the listed text.
        intTotalSize += FileLen(strFullName)
        lstFiles.Add(strFullName)
        lstSizes.Add(SizeUnits(FileLen(strFullName)))

    End Sub

    Sub Action()

        Dim strPartName As String
        Dim strParts() As String

        For intLoop = 0 To lstFiles.Count - 1
            strParts = Split(lstFiles(intLoop), Path.DirectorySeparatorChar)
            ' The last piece after splitting on the platform's separator is the bare file name.
            strPartName = strParts.GetValue(strParts.GetUpperBound(0))
            If strRunMode = "move" Then
                Console.WriteLine("Moving " & strPartName)
                ' The folder tree is flattened. Every match lands directly in strDestDir under its
                ' bare name, so two matches with the same name from different subfolders meet at
                ' one target. File.Move and File.Copy without overwrite throw when the target
                ' exists, and the handler in Main then ends the run.
                File.Move(lstFiles(intLoop), strDestDir & Path.DirectorySeparatorChar & strPartName)
            End If
            If strRunMode = "copy" Then
                Console.WriteLine("Copying " & strPartName)
                File.Copy(lstFiles(intLoop), strDestDir & Path.DirectorySeparatorChar & strPartName)
            End If
            If strRunMode = "delete" Then
                Console.WriteLine("Deleting " & strPartName)
                File.Delete(lstFiles(intLoop))
            End If
        Next
    End Sub

    Function SizeUnits(ByVal intBytes As Long) As String

        Select Case intBytes
            Case Is < 10
                ' Values below ten get a leading zero, so 7 gives "07 Bytes".
                SizeUnits = "0" & intBytes & " Bytes"
            Case Is < 1024
                SizeUnits = intBytes & " Bytes"
            Case Is < 1048576
                ' The thresholds are powers of 1024 but the divisors are powers of 1000. Len of a
                ' Double is its size, 8, so Left keeps at most six characters here and four in
                ' the larger units, without rounding: 2048 bytes gives "2.048 KB", 2000 "2 KB".
                SizeUnits = Left(intBytes / 1000, Len(intBytes / 1000) - 2) & " KB"
            Case Is < 1073741824
                SizeUnits = Left(intBytes / 1000000, Len(intBytes / 1000000) - 4) & " MB"
            Case Is < 1099511627776
                SizeUnits = Left(intBytes / 1000000000, Len(intBytes / 1000000000) - 4) & " GB"
            Case Is < 1125899906842624
                SizeUnits = Left(intBytes / 1000000000000, Len(intBytes / 1000000000000) - 4) & " TB"
            Case Else
                SizeUnits = intBytes & " Bytes (PB?)"
        End Select

    End Function

    ''' <summary>
    ''' Messages flagged verbose are kept only when -v was given; all others are always kept. The
    ''' verbose messages are added only after every switch is read, so -v may appear anywhere on the
    ''' command line.
    ''' </summary>
    Sub DebugInfo(ByVal strDebugInfo As String, ByVal bolVerbos As Boolean)
        If bolVerbos = True Then
            If bolVVVerbose = True Then
                strDebug = strDebug & vbCrLf & strDebugInfo
            End If
            Exit Sub
        End If
        strDebug = strDebug & vbCrLf & strDebugInfo
    End Sub

    Sub Credits()
        Dim strMessage As String
        Dim intExtraLines As Integer
        strMessage = "                        Alan Porter and Simon Trelawny                         " & vbCrLf & _
                     "                          Property of Example Works                           " & vbCrLf & vbCrLf & _
                     "                               Free To Distribute                               " & vbCrLf & vbCrLf & _
                     "     Please share this application with all your friends, family and admins    " & vbCrLf & _
                     "                    and keep the worlds servers clean!                       "
        intExtraLines = 0
        ' Each pass prints a longer prefix of the message followed by blank lines, so the text
        ' scrolls upward. At 100 ms per character, the display takes a tenth of a second per
        ' character of the message. intExtraLines, roughly the lines the message takes below its
        ' first, lowers the blank-line count as the position passes each band of about 80 characters.
        For intLoop = 1 To Len(strMessage)
            Select Case intLoop
                Case Is <= 80
                    intExtraLines = 0
                Case Is <= 161
                    intExtraLines = 1
                Case Is <= 241
                    intExtraLines = 3
                Case Is <= 321
                    intExtraLines = 6
                Case Is <= 400
                    intExtraLines = 7
            End Select
            Console.WriteLine(Left(strMessage, intLoop))
            For intLoop2 = 1 To (23 - intExtraLines)
                Console.WriteLine("")
            Next
            System.Threading.Thread.Sleep(100)
        Next
        Console.WriteLine(strMessage)
    End Sub
End Module
