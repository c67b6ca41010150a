''' <summary>
''' Starts the FileReporter program as its own process and checks its console text, its log files
''' and the files it copies, moves or deletes. In every Tree, a.txt, sub/b.txt, sub/c.log and d.dat
''' are old and new.txt is current, so the expected lists and counts follow from that layout.
''' </summary>
Public Class FileReporterTests
    <Fact>
    Sub NoArgumentsPrintsUsage()
        Dim output = Program("FileReporter")
        Assert.Contains("insufficient number of arguments", output)
        Assert.Contains("[display credits -z]", output)
    End Sub

    <Fact>
    Sub HelpPrintsDescriptionOrOneOption()
        Dim output = Program("FileReporter", "--help")
        Assert.Contains("A program for copying or moving files", output)
        Assert.Contains("[display credits -z]", output)
        ' --help followed by an option prints that option's text, and an unknown option prints an
        ' error.
        Assert.Contains("'.*' which is used for all file extentions", Program("FileReporter", "--help", "-x"))
        Assert.Contains("incorrect option", Program("FileReporter", "--help", "-q"))
    End Sub

    <Fact>
    Sub DryRunListsOldFilesWithListedExtensions()
        Dim work = Tree()
        Dim output = Program("FileReporter", "-d", "-w", work, "-x", ".txt,.log", "-e", "2021-01-01")
        Assert.Contains(Path.Combine(work, "a.txt"), output)
        Assert.Contains(Path.Combine(work, "sub", "b.txt"), output)
        Assert.Contains(Path.Combine(work, "sub", "c.log"), output)
        Assert.DoesNotContain(Path.Combine(work, "d.dat"), output)
        Assert.DoesNotContain(Path.Combine(work, "new.txt"), output)
        ' 3 is a.txt, sub/b.txt and sub/c.log; d.dat is left out by extension and new.txt by age.
        Assert.Contains("Total number of files to be actioned:   3", output)
        Assert.DoesNotContain("files scanned", output)
        output = Program("FileReporter", "-d", "-w", work, "-x", ".txt,.log", "-e", "2021-01-01", "-v")
        ' -v adds totals: 5 is every Tree file, whatever its extension or age, and 2 is the
        ' working folder and sub.
        Assert.Contains("Total number of all files scanned:   5", output)
        Assert.Contains("Total number of all folders scanned:   2", output)
    End Sub

    <Fact>
    Sub AccessedAndCreatedRules()
        Dim work = Tree()
        ' Only the access time is made old, so -a lists this file and -e does not.
        Dim opened = MakeFile(work, "opened.txt", False)
        File.SetLastAccessTime(opened, #1/1/2020#)
        Dim output = Program("FileReporter", "-d", "-w", work, "-x", ".txt", "-a", "2021-01-01")
        Assert.Contains(opened, output)
        Assert.Contains(Path.Combine(work, "a.txt"), output)
        Assert.DoesNotContain(opened, Program("FileReporter", "-d", "-w", work, "-x", ".txt", "-e", "2021-01-01"))
        ' -g goes by creation time, so the old Tree files pass and new.txt does not.
        output = Program("FileReporter", "-d", "-w", work, "-x", ".txt", "-g", "2021-01-01")
        Assert.Contains(Path.Combine(work, "a.txt"), output)
        Assert.DoesNotContain(Path.Combine(work, "new.txt"), output)
        Assert.Contains("Date Created:   2021-01-01", output)
    End Sub

    <Fact>
    Sub LogWithoutFolderGoesBesideTheProgram()
        ' Logs that are already there are recorded first, so the new log is the single match
        ' outside that list; it is deleted afterwards.
        Dim before = Directory.GetFiles(AppContext.BaseDirectory, "FileReporter_*.log")
        Dim work = Tree()
        Program("FileReporter", "-d", "-w", work, "-x", ".txt", "-e", "2021-01-01", "-l")
        Dim log = Assert.Single(Directory.GetFiles(AppContext.BaseDirectory, "FileReporter_*.log").Except(before))
        Assert.Contains(Path.Combine(work, "a.txt"), File.ReadAllText(log))
        File.Delete(log)
    End Sub

    <Fact>
    Sub LogGoesIntoTheGivenFolder()
        Dim work = Tree(), logs = NewFolder()
        Program("FileReporter", "-d", "-w", work, "-x", ".txt", "-e", "2021-01-01", "-l", logs)
        Dim log = File.ReadAllText(Assert.Single(Directory.GetFiles(logs, "FileReporter_*.log")))
        ' Each log line gives the size, then Bytes, two tabs and the full path.
        Assert.Contains(" Bytes " & vbTab & vbTab & Path.Combine(work, "a.txt"), log)
        Assert.Contains(" Bytes " & vbTab & vbTab & Path.Combine(work, "sub", "b.txt"), log)
        Assert.Contains("Total number of files to be actioned:   2", log)
    End Sub

    <Fact>
    Sub CreditsEndWithTheWholeMessage()
        Dim output = Program("FileReporter", "-z")
        ' Trimming the trailing line break lets EndsWith fail if the message is cut short.
        Dim message = output.Substring(output.LastIndexOf("Alan Porter"))
        Assert.Contains("Free To Distribute", message)
        Assert.EndsWith("and keep the worlds servers clean!", message.TrimEnd())
    End Sub

    <Fact>
    Sub ArgumentChecksPrintTheirMessage()
        ' Each call breaks one rule, and since the folder work is never made, each message must
        ' come out before the folder is used.
        Assert.Contains("Please specify a run mode", Program("FileReporter", "-w", "work", "-x", ".txt", "-e", "2021-01-01"))
        Assert.Contains("Please specify a working directory", Program("FileReporter", "-d", "-x", ".txt", "-e", "2021-01-01"))
        Assert.Contains("Please specify either a date", Program("FileReporter", "-d", "-w", "work", "-x", ".txt"))
        Assert.Contains("Please specify only one", Program("FileReporter", "-d", "-w", "work", "-x", ".txt", "-a", "2021-01-01", "-e", "2021-01-01"))
        Assert.Contains("Please specify a destination directory", Program("FileReporter", "-m", "-w", "work", "-x", ".txt", "-e", "2021-01-01"))
        Assert.Contains("Please specify at least one valid file extenion to look for", Program("FileReporter", "-d", "-w", "work", "-e", "2021-01-01"))
        Assert.Contains("Please specify a directory to work from", Program("FileReporter", "-d", "-w"))
    End Sub

    <Fact>
    Sub DateThatDoesNotConvertPrintsTheErrorReport()
        Dim output = Program("FileReporter", "-d", "-w", "work", "-x", ".txt", "-e", "not a date")
        Assert.Contains("An error has occured during the operation", output)
        Assert.Contains("Error Description:", output)
    End Sub

    <Fact>
    Sub MoveFlattensMatchesIntoTheTarget()
        Dim work = Tree(), target = NewFolder()
        ' sub/b.txt lands beside a.txt at the top of target, so sub folders are not rebuilt.
        Program("FileReporter", "-m", "-w", work, "-n", target, "-x", ".txt", "-e", "2021-01-01")
        Assert.Equal({"a.txt", "b.txt"}, Names(target))
        Assert.False(File.Exists(Path.Combine(work, "sub", "b.txt")))
        Assert.True(File.Exists(Path.Combine(work, "new.txt")))
    End Sub

    <Fact>
    Sub CopyLeavesTheFilesInBothFolders()
        Dim work = Tree(), target = NewFolder()
        Program("FileReporter", "-c", "-w", work, "-n", target, "-x", ".txt", "-e", "2021-01-01")
        Assert.True(File.Exists(Path.Combine(target, "b.txt")))
        Assert.True(File.Exists(Path.Combine(work, "sub", "b.txt")))
    End Sub

    <Fact>
    Sub DeleteRemovesOnlyTheMatches()
        Dim work = Tree()
        ' Delete removes only the old .txt files, even though a target folder is given.
        Program("FileReporter", "-o", "-w", work, "-n", NewFolder(), "-x", ".txt", "-e", "2021-01-01")
        Assert.Equal({"c.log"}, Names(Path.Combine(work, "sub")))
        Assert.False(File.Exists(Path.Combine(work, "a.txt")))
        Assert.True(File.Exists(Path.Combine(work, "d.dat")))
    End Sub
End Class
