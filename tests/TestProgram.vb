' Starts the built program the way its users do, and makes the folders, parameter file and tlog
' records that the tests run it on.
Module TestProgram

    ' The present moment, some days back, in the records' date layout.
    Function DaysAgo(days As Integer) As String
        Return DateTime.Now.AddDays(-days).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public ReadOnly TodayText As String = DaysAgo(0)

    ' Runs "dotnet ValidateTlogsT.dll argument" and returns what it printed.
    Function RunProgram(argument As String) As String
        Dim start As New ProcessStartInfo("dotnet")
        start.ArgumentList.Add(Path.Combine(AppContext.BaseDirectory, "ValidateTlogsT.dll"))
        start.ArgumentList.Add(argument)
        start.RedirectStandardOutput = True
        Using program = Process.Start(start)
            Dim output = program.StandardOutput.ReadToEnd()
            program.WaitForExit()
            Return output
        End Using
    End Function

    ' Makes a new temp folder holding tlogs/, good/, bad/ and goodexclude/, the exceptions and
    ' exclude files, and ValidateTlogsT.par naming them all. Returns the folder, ending with "/".
    Function MakeSetup(exceptions As String, exclude As String, Optional moveGood As String = Nothing) As String
        Dim root = Directory.CreateTempSubdirectory("ValidateTlogsT").FullName & "/"
        For Each folder In {"tlogs", "good", "bad", "goodexclude"}
            Directory.CreateDirectory(root & folder)
        Next
        File.WriteAllText(root & "exceptions.txt", exceptions)
        File.WriteAllText(root & "exclude.txt", exclude)
        File.WriteAllLines(root & "ValidateTlogsT.par", {
            "TLOGS = " & root & "tlogs/",
            "MOVEGOOD = " & If(moveGood, root & "good/"),
            "MOVEBAD = " & root & "bad/",
            "EXCEPTIONS = " & root & "exceptions.txt",
            "EXCLUDEFILE = " & root & "exclude.txt",
            "MOVEGOODEXCLUDE = " & root & "goodexclude/"})
        Return root
    End Function

    ' One tlog record: its fields joined by tabs.
    Function Rec(ParamArray fields() As String) As String
        Return String.Join(vbTab, fields)
    End Function

    ' A good transaction, of today unless dated: a header counting three records at field 9, a detail
    ' and a trailer.
    Function GoodLog(store As String, Optional register As String = "0", Optional dated As String = Nothing) As String()
        dated = If(dated, TodayText)
        Return {Rec("10", store, register, "1", dated, "", "", "", "", "3"),
                Rec("20", store, register, "1", dated),
                Rec("99", store, register, "1", dated)}
    End Function

End Module
