''' <summary>
''' Runs the built program end to end and checks both what it prints and where each tlog file ends
''' up. Each test builds its own temp folder with MakeSetup, writes tlog files into tlogs/, and runs
''' the program once on that folder's parameter file. It then asserts on the output text and on the
''' files left in tlogs/, good/, bad/ and goodexclude/. No state is shared between tests, so they
''' can run in any order.
''' </summary>
Public Class ValidateTlogsTTests

    <Fact>
    Sub HelpPrintsTheUsage()
        Dim output = RunProgram("/?")

        Assert.Contains("Syntax:", output)
        Assert.Contains("ValidateTlogsT E:\Poll\Bin\ValidateTlogsT.TlogT.par", output)
    End Sub

    <Fact>
    Sub ValidatesEachLogAndMovesItWithoutOverwriting()
        ' The exceptions file holds only a line starting with ";". The exclude file names store
        ' 02222, so that store's good log goes to goodexclude/ rather than good/.
        Dim root = MakeSetup("; no exception stores" & vbLf, "02222 excluded store" & vbLf)
        File.WriteAllLines(root & "tlogs/Tlog01234.001", GoodLog("01234"))
        File.WriteAllLines(root & "tlogs/Tlog02222.001", GoodLog("02222"))
        ' A lone "XX" line is not a valid record type, so this log must land in bad/.
        File.WriteAllLines(root & "tlogs/Tlog03333.001", {"XX"})
        File.WriteAllLines(root & "tlogs/Tlog04444.001", GoodLog("04444"))
        File.WriteAllText(root & "good/Tlog04444.001", "moved earlier")

        Dim output = RunProgram(root & "ValidateTlogsT.par")

        ' The "(3)" matches the three records GoodLog writes.
        Assert.Contains("*** Good Tlog 'Tlog01234.001' (3)" & vbCrLf & "Moved to " & root & "good/", output)
        Assert.True(File.Exists(root & "good/Tlog01234.001"))
        Assert.Contains("*** Good Tlog 'Tlog02222.001' (3)" & vbCrLf & "Moved to " & root & "goodexclude/", output)
        Assert.True(File.Exists(root & "goodexclude/Tlog02222.001"))
        Assert.Contains("*** Bad Tlog 'Tlog03333.001' Invalid record type 'XX' at record #1." & vbCrLf & "Moved to " & root & "bad/", output)
        Assert.True(File.Exists(root & "bad/Tlog03333.001"))
        Assert.Equal(GoodLog("04444"), File.ReadAllLines(root & "good/Tlog04444.001.001"))
        Assert.Equal("moved earlier", File.ReadAllText(root & "good/Tlog04444.001"))
        ' Every log, whether good, bad or excluded, is moved out of tlogs/.
        Assert.Empty(Directory.GetFiles(root & "tlogs"))
    End Sub

    <Fact>
    Sub MoveGoodOfNullLeavesTheLogInPlace()
        ' MOVEGOOD is written as "NULL" here instead of a folder, and the good log is expected to
        ' stay in tlogs/.
        Dim root = MakeSetup("", "", "NULL")
        File.WriteAllLines(root & "tlogs/Tlog01234.001", GoodLog("01234"))

        Dim output = RunProgram(root & "ValidateTlogsT.par")

        Assert.Contains("*** Good Tlog 'Tlog01234.001' (3)" & vbCrLf & "Tlog Not Moved", output)
        Assert.True(File.Exists(root & "tlogs/Tlog01234.001"))
    End Sub

    <Fact>
    Sub EachBrokenRuleGivesItsReason()
        ' Fifteen days back is expected to be rejected as too old. The exception-store test uses
        ' twenty days, and that log passes.
        Dim old = DaysAgo(15)
        Dim header = Function(count As String) Rec("10", "01234", "0", "1", TodayText, "", "", "", "", count)
        Dim detail = Rec("20", "01234", "0", "1", TodayText)
        Dim trailer = Rec("99", "01234", "0", "1", TodayText)
        ' A register-1 header runs to its record count at field 38, with orig_trans_date at field 13.
        Dim longHeader = Split(Rec("10", "01234", "1", "1", TodayText) & StrDup(34, vbTab), vbTab)
        ' Five fields plus 34 tabs split into 39 fields, indices 0 to 38, so index 38 is the last
        ' field.
        longHeader(13) = "not a date"
        longHeader(38) = "3"
        ' Each case pairs a file's lines with the exact reason expected for it. For the "corrupt"
        ' case at record 1, the header stops at four fields, before the date.
        Dim cases As New List(Of (Lines As String(), Reason As String)) From {
            (New String() {}, "File is empty."),
            ({Rec("1X", "01234", "0", "1", TodayText)}, "Invalid record type '1X' at record #1."),
            ({Rec("10", "01234", "0", "1")}, "Record #1 is corrupt."),
            ({Rec("10", "0", "0", "1", TodayText)}, "Invalid store number '0' at record #1."),
            ({Rec("10", "01234", "0", "1", TodayText.Replace("-", "/"))}, "Invalid transaction date '" & TodayText.Replace("-", "/") & "' at record #1."),
            ({Rec("10", "01234", "0", "1", old)}, "Transaction date '" & old & "' is too old at record #1."),
            ({Rec("10", "01235", "0", "1", TodayText, "", "", "", "", "3")}, "Store number 01235 at record #1 does not match store number 1234 found in filename."),
            ({header("4"), detail, trailer}, "Unexpected transaction trailer at record #3 for transaction header at record #1."),
            ({header("3"), detail, detail, trailer}, "Expected transaction trailer at record #3 for transaction header at record #1."),
            ({detail}, "Expected transaction header at record #1."),
            ({header("3"), Rec("20", "01234", "2", "1", TodayText), trailer}, "Register number 2 at record #2 does not match register number 0 at header record #1."),
            ({Rec(longHeader)}, "Invalid orig_trans_date 'not a date' at record #1."),
            ({header("3"), Rec("30", "01234", "0", "1", TodayText, "", "SKU1"), trailer}, "The SKU value 'SKU1' at record #2 is not numeric."),
            ({header("3"), Rec("30", "01234", "0", "1", TodayText, ""), trailer}, "Record #2 is corrupt."),
            ({header("3"), detail}, "Expected transaction trailer before end-of-file.")}
        Dim root = MakeSetup("", "")
        For index = 0 To cases.Count - 1
            ' All cases share the name Tlog01234 and differ by a two-digit index extension. The
            ' store mismatch case is therefore reported against 1234, taken from the filename. The
            ' empty array writes an empty file.
            File.WriteAllLines(root & "tlogs/Tlog01234." & index.ToString("00"), cases(index).Lines)
        Next

        Dim output = RunProgram(root & "ValidateTlogsT.par")

        For index = 0 To cases.Count - 1
            ' Ending the match with vbCrLf checks that the whole reason was printed, not just a
            ' prefix of it.
            Assert.Contains("*** Bad Tlog 'Tlog01234." & index.ToString("00") & "' " & cases(index).Reason & vbCrLf, output)
        Next
        ' Every case must be moved to bad/, so bad/ holds one file per case.
        Assert.Equal(cases.Count, Directory.GetFiles(root & "bad").Length)
    End Sub

    <Fact>
    Sub ExceptionStoresSkipAgeStoreMatchAndLongHeader()
        ' The same old, register-1 log for store 09999 is written under two filenames. Under
        ' exception store 01111 it passes despite its age and the store mismatch, while under
        ' 05555 it fails.
        Dim log = GoodLog("09999", "1", DaysAgo(20))
        Dim root = MakeSetup("; exception stores" & vbLf & "01111" & vbLf, "")
        File.WriteAllLines(root & "tlogs/Tlog01111.001", log)
        File.WriteAllLines(root & "tlogs/Tlog05555.001", log)
        ' For an exception store, the register-1 header is read like a short header. With the
        ' count at field 5 the record is corrupt, and at field 9 the "x" is checked as a record
        ' count.
        File.WriteAllLines(root & "tlogs/Tlog01111.002", {Rec("10", "01111", "1", "1", TodayText, "3")})
        File.WriteAllLines(root & "tlogs/Tlog01111.003", {Rec("10", "01111", "1", "1", TodayText, "", "", "", "", "x")})

        Dim output = RunProgram(root & "ValidateTlogsT.par")

        Assert.Contains("*** Good Tlog 'Tlog01111.001' (3)", output)
        Assert.Contains("*** Bad Tlog 'Tlog05555.001'", output)
        Assert.Contains("*** Bad Tlog 'Tlog01111.002' Record #1 is corrupt.", output)
        Assert.Contains("*** Bad Tlog 'Tlog01111.003' Invalid record count 'x' at record #1.", output)
    End Sub

    <Fact>
    Sub SetupErrorsAreReported()
        Dim root = MakeSetup("", "")
        Assert.Contains("Error Opening " & root & "missing.par.", RunProgram(root & "missing.par"))

        ' Writing "TLOGS=" without the spaces MakeSetup uses around "=" makes the parameter file
        ' corrupt.
        File.WriteAllText(root & "corrupt.par", "TLOGS=" & root & "tlogs/" & vbLf)
        Assert.Contains("Corrupt Parameter File.", RunProgram(root & "corrupt.par"))

        File.WriteAllText(root & "exceptions.txt", "123" & vbLf)
        Assert.Contains("Invalid Store #'123' found in the Exceptions File.", RunProgram(root & "ValidateTlogsT.par"))

        ' The exceptions file is emptied again so that only the exclude file is wrong on the next
        ' run.
        File.WriteAllText(root & "exceptions.txt", "")
        File.WriteAllText(root & "exclude.txt", "12" & vbLf)
        Assert.Contains("Invalid Store #'12' found in the Exclude File.", RunProgram(root & "ValidateTlogsT.par"))

        File.WriteAllText(root & "exclude.txt", "")
        ' Removing tlogs/ leaves the TLOGS entry naming a folder that does not exist.
        Directory.Delete(root & "tlogs")
        Assert.Contains("Invalid Tlog Path.", RunProgram(root & "ValidateTlogsT.par"))
    End Sub

End Class
