''' <summary>
''' Both programs end with End, so each test starts the built program as its own process, on files
''' it makes in a new temp folder.
''' </summary>
Module Run
    Function Program(name As String, ParamArray args() As String) As String
        Dim start As New ProcessStartInfo("dotnet") With {.RedirectStandardOutput = True}
        start.ArgumentList.Add(Path.Combine(AppContext.BaseDirectory, name & ".dll"))
        For Each arg In args
            start.ArgumentList.Add(arg)
        Next
        Using process = Diagnostics.Process.Start(start)
            Dim output = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output
        End Using
    End Function

    Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>
    ''' Writes the file and, unless old is False, dates its times to 2020.
    ''' </summary>
    Function MakeFile(folder As String, name As String, Optional old As Boolean = True) As String
        Dim fullName = Path.Combine(folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(fullName))
        File.WriteAllText(fullName, name)
        If old Then
            File.SetCreationTime(fullName, #1/1/2020#)
            File.SetLastWriteTime(fullName, #1/1/2020#)
            File.SetLastAccessTime(fullName, #1/1/2020#)
        End If
        Return fullName
    End Function

    Function Names(folder As String) As String()
        Return Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name).ToArray()
    End Function

    ''' <summary>
    ''' A working folder with old a.txt, sub/b.txt, sub/c.log and d.dat, and a new new.txt.
    ''' </summary>
    Function Tree() As String
        Dim work = NewFolder()
        For Each name In {"a.txt", "sub/b.txt", "sub/c.log", "d.dat"}
            MakeFile(work, name)
        Next
        MakeFile(work, "new.txt", False)
        Return work
    End Function
End Module
