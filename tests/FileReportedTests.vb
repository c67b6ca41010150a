''' <summary>
''' Starts the FileReported program as its own process through the Run helpers and checks its
''' printed text and the files left on disk. Each test builds its own temp folders, and names are
''' matched with wildcard patterns such as *.txt.
''' </summary>
Public Class FileReportedTests
    <Fact>
    Sub NoArgumentsPrintsUsage()
        Dim output = Program("FileReported")
        Assert.Contains("insufficient number of arguments", output)
        Assert.Contains("-a/e 25/12/1234 [-v]", output)
    End Sub

    <Fact>
    Sub HelpPrintsItsTextAndTheChecksStillRun()
        ' Help does not end the run, so the missing run mode message still follows the
        ' description.
        Dim output = Program("FileReported", "--help")
        Assert.Contains("A program for copying or moving files", output)
        Assert.Contains("Please specify a run mode", output)
    End Sub

    <Fact>
    Sub DryRunListsOldMatchingFilesAtEveryDepth()
        Dim work = Tree()
        ' Adds an old file two folders down, which shows matches are found below the first sub
        ' folder too.
        MakeFile(work, "sub/deeper/e.txt")
        Dim output = Program("FileReported", "-d", "-w", work, "-x", "*.txt", "-a", "2021-01-01")
        Assert.Contains(Path.Combine(work, "a.txt"), output)
        Assert.Contains(Path.Combine(work, "sub", "b.txt"), output)
        Assert.Contains(Path.Combine(work, "sub", "deeper", "e.txt"), output)
        Assert.DoesNotContain(Path.Combine(work, "sub", "c.log"), output)
        Assert.DoesNotContain(Path.Combine(work, "new.txt"), output)
        ' The pattern * matches any name, so under -e d.dat is listed, though *.txt left it out.
        Assert.Contains(Path.Combine(work, "d.dat"), Program("FileReported", "-d", "-w", work, "-x", "*", "-e", "2021-01-01"))
    End Sub

    <Fact>
    Sub ChecksPrintTheirMessage()
        Assert.Contains("Please specify a run mode", Program("FileReported", "-w", "work", "-x", ".txt", "-e", "2021-01-01"))
        Assert.Contains("Please specify a working directory", Program("FileReported", "-d", "-x", ".txt", "-e", "2021-01-01"))
        Assert.Contains("Please specify either a date", Program("FileReported", "-d", "-w", "work", "-x", ".txt"))
        Assert.Contains("Please specify a Destination directory", Program("FileReported", "-m", "-w", "work", "-x", ".txt", "-e", "2021-01-01"))
    End Sub

    <Fact>
    Sub MoveAndCopyHandOnToFileReporter()
        Dim work = Tree(), copies = NewFolder(), moved = NewFolder()
        Program("FileReported", "-c", "-w", work, "-n", copies, "-x", "*.txt", "-e", "2021-01-01")
        Assert.True(File.Exists(Path.Combine(copies, "b.txt")))
        Assert.True(File.Exists(Path.Combine(work, "sub", "b.txt")))
        ' The copy left every original in work, so this run moves a.txt and sub/b.txt into moved;
        ' new.txt is too recent to match.
        Program("FileReported", "-m", "-w", work, "-n", moved, "-x", "*.txt", "-e", "2021-01-01")
        Assert.Equal({"a.txt", "b.txt"}, Names(moved))
        Assert.False(File.Exists(Path.Combine(work, "sub", "b.txt")))
    End Sub
End Class
