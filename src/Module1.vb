''' <summary>
''' Checks every file matching Tlog*.* in a configured folder and sorts it into a good or a bad
''' folder, printing one result line per file. Main runs ImportParam first, because ImportExceptions
''' and ImportExcludeFile open the paths it stores in the module fields. Each file is read as
''' tab-separated records and checked field by field, then as groups: a "10" header, its detail
''' records and a "99" trailer, with record counts that must agree. The first fault stops the file's
''' scan and becomes its reason. CheckExceptions relaxes several checks for listed stores,
''' CheckExcluded picks the good folder, and MoveFile renames the file into the chosen folder.
''' </summary>
Module Module1

    ''' <summary>
    ''' Folder paths read from the parameter file. MoveFile joins them to file names by plain
    ''' concatenation, so each must end with a path separator, and the text NULL for a good folder
    ''' means the file stays put.
    ''' </summary>
    Dim parTlogs, parMoveGood, parMoveBad, parExceptions As String
    ''' <summary>
    ''' Store numbers from the exceptions file; Nothing when that file held no store lines.
    ''' </summary>
    Dim arrExceptions() As Long
    Dim parExcludeFile As String
    ''' <summary>
    ''' Store numbers from the exclude file, whose good tlogs go to parMoveGoodExclude instead of
    ''' parMoveGood.
    ''' </summary>
    Dim arrExcluded() As Long
    Dim parMoveGoodExclude As String


    Public Sub Main()


        Dim strResults, strLine As String
        Dim strFields() As String
        Dim f, lngRecNo, lngTlogFileNo, lngTranRecNo As Long
        Dim strRecType, strStore, strReg, strTran, strDate As String
        Dim strTranDate, strSku As String
        Dim lngMinFields, lngTranHeaderRecNo, lngTranRecs, lngTranRecsD, lngTranFields, lngTranFieldsD, lngTranRecCount As Long
        Dim strTranStore, strTranReg, strTranTranNo, strMessage As String
        Dim strTlog, strMoveTo, strTemp As String
        Dim boolDateError As Boolean

        ' The whole argument string must equal one of these help words exactly; any other text is
        ' treated as the parameter file path.
        Select Case Command()
            Case "?", "/?", "help", "/help"
                Console.WriteLine()
                Console.WriteLine("   ********************")
                Console.WriteLine("   *  ValidateTlogsT  *")
                Console.WriteLine("   * By Robin Fielder *")
                Console.WriteLine("   ********************")
                Console.WriteLine()
                Console.WriteLine("   This program Validates Trovato tlogs.")
                Console.WriteLine()
                Console.WriteLine("   Syntax:")
                Console.WriteLine("   ValidateTlogsT [Path\ParameterFileName]")
                Console.WriteLine()
                Console.WriteLine("   Example:")
                Console.WriteLine("   ValidateTlogsT E:\Poll\Bin\ValidateTlogsT.TlogT.par")
                Console.WriteLine()
                Console.WriteLine("   This example will use the ValidateTlogsT.TlogT.par")
                Console.WriteLine("   file to run the ValidateTlogsT program.")
                Console.WriteLine()
                Console.WriteLine()
                Exit Sub
        End Select


        If Not ImportParam(Command) Then
            Exit Sub
        End If

        If Not ImportExceptions() Then
            Exit Sub
        End If

        If Not ImportExcludeFile() Then
            Exit Sub
        End If

        ' lngMinFields is a minimum UBound, so every record needs at least five fields. The others
        ' index the record count on a header: field 9 for register 0 or an exception store, field
        ' 38 otherwise.
        lngMinFields = 4
        lngTranRecs = 9
        lngTranFields = 38
        lngTranRecsD = 9
        lngTranFieldsD = 38

        Try
            ' The tlogs are found by Dir in the current directory, so a failed ChDir must stop the
            ' run before any file is read.
            ChDir(parTlogs)
        Catch
            If parTlogs = "" Then
                strTemp = "You must enter or browse to a path " & vbCrLf & _
                    "where the Tlogs can be found."
            Else
                strTemp = "Invalid Tlog Path."
            End If
        End Try

        If strTemp <> "" Then
            Console.WriteLine("ERROR!!!")
            Console.WriteLine(strTemp)
            Exit Sub
        End If

        ' Dir with a pattern starts the listing; Dir() with no argument at the loop's end returns
        ' the next match, and an empty string ends the loop.
        strTlog = Dir("Tlog*.*")
        While strTlog <> ""

            ' An empty file is not opened; it skips straight to the bad-file move with this
            ' reason.
            If FileLen(strTlog) = 0 Then
                strResults = "File is empty."
            Else
                ' Characters 5 to 9 of the name are taken as the store number, so "Tlog01234.dat"
                ' gives 1234, which is matched against header store numbers and both store lists.
                lngTlogFileNo = Mid(strTlog, 5, 5)
                Try
                    f = FreeFile()
                    ' Open tlog file for reading.
                    FileOpen(f, strTlog, OpenMode.Input)
                Catch
                    strTemp = "Error Opening " & strTlog & "."
                End Try
                If strTemp <> "" Then
                    Console.WriteLine("ERROR!!!")
                    Console.WriteLine(strTemp)
                    Exit Sub
                End If
                lngRecNo = 0
                lngTranRecNo = 0
                ' strResults holds the first fault; each check sets it and leaves the loop, and an
                ' empty strResults after the loop means the file passed. lngTranRecNo is the
                ' position inside the current transaction, zero between transactions.
                Do Until EOF(f)
                    lngRecNo = lngRecNo + 1
                    strLine = LineInput(f)
                    strFields = Split(strLine, vbTab)
                    strRecType = strFields(0)

                    ' A record type must be exactly two digits, such as "10", "30" or "99".
                    If Not IsNumeric(strRecType) Or Len(strRecType) <> 2 Then
                        strResults = "Invalid record type '" & strRecType & _
                            "' at record #" & lngRecNo & "."
                        Exit Do
                    End If
                    ' UBound below 4 means fewer than five fields, so fields 1 to 4 read below
                    ' could not be indexed.
                    If UBound(strFields) < lngMinFields Then
                        strResults = "Record #" & lngRecNo & " is corrupt."
                        Exit Do
                    End If

                    If Not IsNumeric(strFields(1)) Or strFields(1) = "0" Then
                        strResults = "Invalid store number '" & _
                            strFields(1) & "' at record #" & lngRecNo & "."
                        Exit Do
                    End If
                    If Not IsNumeric(strFields(2)) Then
                        strResults = "Invalid register number '" & _
                            strFields(2) & "' at record #" & lngRecNo & "."
                        Exit Do
                    End If
                    If Not IsNumeric(strFields(3)) Then
                        strResults = "Invalid transaction number '" & _
                            strFields(3) & "' at record #" & lngRecNo & "."
                        Exit Do
                    End If

                    boolDateError = False
                    ' Field 4 must parse as a date and also be laid out exactly as yyyy-MM-dd
                    ' HH:mm:ss: 19 characters, with dashes at positions 5 and 8, a space at 11 and
                    ' colons at 14 and 17.
                    strDate = strFields(4)
                    If Not IsDate(strDate) Then
                        boolDateError = True
                    Else
                        If Len(strDate) <> 19 Then
                            boolDateError = True
                        Else
                            If Mid(strDate, 5, 1) <> "-" Or _
                            Mid(strDate, 8, 1) <> "-" Or _
                            Mid(strDate, 11, 1) <> " " Or _
                            Mid(strDate, 14, 1) <> ":" Or _
                            Mid(strDate, 17, 1) <> ":" Then
                                boolDateError = True
                            End If
                        End If
                    End If
                    If boolDateError Then
                        strResults = "Invalid transaction date '" & _
                            strDate & "' at record #" & lngRecNo & "."
                        Exit Do
                    End If

                    ' Exception stores skip the age limit. For others, the cutoff is midnight 14
                    ' days before today, so a record stamped any time on that day passes and one
                    ' stamped the day before fails.
                    If Not CheckExceptions(lngTlogFileNo) Then
                        If CDate(strDate) < Now.Date.AddDays(-14) Then
                            strResults = "Transaction date '" & _
                                strDate & "' is too old at record #" & lngRecNo & "."
                            Exit Do
                        End If
                    End If

                    Select Case strRecType
                        Case "10"
                            ' A header while lngTranRecNo is non-zero means the previous
                            ' transaction never reached its trailer.
                            If lngTranRecNo > 0 Then
                                strResults = "Unexpected transaction header at record #" & _
                                    lngRecNo & "."
                                Exit Do
                            End If
                            ' Only non-exception stores must match the file name's store, compared
                            ' as numbers, so header store "1234" matches file number 1234 from
                            ' "Tlog01234".
                            If Not CheckExceptions(lngTlogFileNo) Then
                                strStore = strFields(1)
                                If CDbl(strStore) <> lngTlogFileNo Then
                                    strResults = "Store number " & strStore & _
                                        " at record #" & lngRecNo & _
                                        " does not match store number " & lngTlogFileNo & _
                                        " found in filename."
                                    Exit Do
                                End If
                            Else
                                strStore = strFields(1)
                            End If
                            ' The header's store, register, transaction number and date are kept
                            ' as text; every later record up to the trailer is compared against
                            ' them.
                            lngTranHeaderRecNo = lngRecNo
                            strTranStore = strStore
                            strTranReg = strFields(2)
                            strTranTranNo = strFields(3)
                            strTranDate = strFields(4)
                            ' Register 0 headers carry the record count in field 9, so they need
                            ' only UBound 9 (ten fields) and a non-zero count there.
                            If CDbl(strTranReg) = 0 Then
                                If UBound(strFields) < lngTranRecs Then
                                    strResults = "Record #" & lngRecNo & " is corrupt."
                                    Exit Do
                                End If
                                If Not IsNumeric(strFields(lngTranRecsD)) Or strFields(lngTranRecsD) = "0" Then
                                    strResults = "Invalid record count '" & _
                                        strFields(lngTranRecsD) & "' at record #" & lngRecNo & "."
                                    Exit Do
                                End If
                                lngTranRecCount = CLng(strFields(lngTranRecsD))
                            Else
                                ' Non-exception stores with a register other than 0 need at least
                                ' 39 fields, a non-zero count in field 38, and a sane optional
                                ' original date in field 13.
                                If Not CheckExceptions(lngTlogFileNo) Then
                                    If UBound(strFields) < lngTranFields Then
                                        strResults = "Record #" & lngRecNo & " is corrupt."
                                        Exit Do
                                    End If
                                    If Not IsNumeric(strFields(lngTranFieldsD)) Or strFields(lngTranFieldsD) = "0" Then
                                        strResults = "Invalid record count '" & _
                                            strFields(lngTranFieldsD) & "' at record #" & lngRecNo & "."
                                        Exit Do
                                    End If
                                    If Not String.IsNullOrEmpty(strFields(13)) Then
                                        Dim origTransDate As DateTime
                                        If Not Date.TryParse(strFields(13), origTransDate) Then
                                            strResults = "Invalid orig_trans_date '" & _
                                                strFields(13) & "' at record #" & lngRecNo & "."
                                            Exit Do
                                        End If

                                        ' A non-empty field 13 must parse as a date within 20
                                        ' years either side of the current time; an empty field is
                                        ' allowed.
                                        If origTransDate < DateTime.Now.AddYears(-20) Then
                                            strResults = "Orig_trans_date '" & strFields(13) & _
                                                "' is too long ago at record #" & lngRecNo & "."
                                            Exit Do
                                        End If

                                        If origTransDate > DateTime.Now.AddYears(20) Then
                                            strResults = "Orig_trans_date '" & strFields(13) & _
                                                "' is too far in the future at record #" & lngRecNo & "."
                                            Exit Do
                                        End If
                                    End If
                                    lngTranRecCount = CLng(strFields(lngTranFieldsD))
                                Else
                                    ' Exception stores with a register other than 0 use the short
                                    ' layout, and a count of zero is not rejected here.
                                    If UBound(strFields) < lngTranRecs Then
                                        strResults = "Record #" & lngRecNo & " is corrupt."
                                        Exit Do
                                    End If
                                    If Not IsNumeric(strFields(lngTranRecsD)) Then
                                        strResults = "Invalid record count '" & _
                                            strFields(lngTranRecsD) & "' at record #" & lngRecNo & "."
                                        Exit Do
                                    End If
                                    lngTranRecCount = CLng(strFields(lngTranRecsD))
                                End If
                            End If

                            ' The count includes the header and the trailer. With a count of 4,
                            ' the header sets position 1, two details reach 2 and 3, and the
                            ' trailer reaches 4, which matches.
                            lngTranRecNo = 1
                        Case "99"
                            ' The trailer's position must equal the count exactly; an early
                            ' trailer gives a smaller position and fails here. Reset to zero so
                            ' the next record must be a header.
                            lngTranRecNo = lngTranRecNo + 1
                            If lngTranRecNo <> lngTranRecCount Then
                                strResults = "Unexpected transaction trailer at record #" & _
                                    lngRecNo & " for transaction header at record #" & _
                                    lngTranHeaderRecNo & "."
                                Exit Do
                            End If
                            lngTranRecNo = 0
                        Case Else
                            ' A detail record outside any transaction is rejected before the
                            ' counter moves.
                            If lngTranRecNo = 0 Then
                                strResults = "Expected transaction header at record #" & _
                                    lngRecNo & "."
                                Exit Do
                            End If
                            lngTranRecNo = lngTranRecNo + 1
                            ' A detail record that reaches the count has taken the slot the
                            ' trailer needs, so the file fails. With a count of 3, the second
                            ' detail would reach position 3.
                            If lngTranRecNo = lngTranRecCount Then
                                strResults = "Expected transaction trailer at record #" & _
                                    lngRecNo & " for transaction header at record #" & _
                                    lngTranHeaderRecNo & "."
                                Exit Do
                            End If
                    End Select

                    ' Runs after the sequencing checks, so lngTranRecNo is already updated. Every
                    ' non-header record, trailer included, must repeat its header's store,
                    ' register and transaction number exactly as text; "01" and "1" do not match.
                    Select Case strRecType
                        Case "10"
                        Case Else
                            strStore = strFields(1)
                            If strStore <> strTranStore Then
                                strResults = "Store number " & strStore & _
                                    " at record #" & lngRecNo & _
                                    " does not match store number " & strTranStore & _
                                    " at header record #" & lngTranHeaderRecNo & "."
                                Exit Do
                            End If
                            strReg = strFields(2)
                            If strReg <> strTranReg Then
                                strResults = "Register number " & strReg & _
                                    " at record #" & lngRecNo & _
                                    " does not match register number " & strTranReg & _
                                    " at header record #" & lngTranHeaderRecNo & "."
                                Exit Do
                            End If
                            strTran = strFields(3)
                            If strTran <> strTranTranNo Then
                                strResults = "Transaction number " & strTran & _
                                    " at record #" & lngRecNo & _
                                    " does not match transaction number " & strTranTranNo & _
                                    " at header record #" & lngTranHeaderRecNo & "."
                                Exit Do
                            End If
                            ' The record's date and the header's date are compared as text.
                            If strDate <> strTranDate Then
                                strResults = "Transaction date " & strDate & _
                                    " at record #" & lngRecNo & _
                                    " does not match transaction date " & strTranDate & _
                                    " at header record #" & lngTranHeaderRecNo & "."
                                Exit Do
                            End If
                    End Select

                    ' Only type "30" records are checked for a SKU. It needs at least seven
                    ' fields, and field 6 may be empty; if not, it must parse as a Long, so "12A"
                    ' fails.
                    Select Case strRecType
                        Case "30"
                            If UBound(strFields) < 6 Then
                                strResults = "Record #" & lngRecNo & " is corrupt."
                                Exit Do
                            End If
                            strSku = strFields(6)
                            If Not String.IsNullOrEmpty(strSku) Then
                                Dim lngSKU As Long = 0
                                If Not Long.TryParse(strSku, lngSKU) Then
                                    strResults = "The SKU value '" & strSku & _
                                        "' at record #" & lngRecNo & " is not numeric."
                                    Exit Do
                                End If
                            End If
                    End Select

                Loop
                ' When no fault was found, the last record read must be a trailer; a file ending
                ' mid-transaction is rejected.
                If strResults = "" AndAlso strRecType <> 99 Then
                    strResults = "Expected transaction trailer before end-of-file."
                End If
                FileClose(f)
            End If
            ' strResults is cleared before the next file so one file's fault is not carried into
            ' the next. A failed move ends the whole run.
            If strResults <> "" Then
                strMessage = "*** Bad Tlog '" & strTlog & "' " & strResults
                strResults = ""
                If Not MoveFile(parTlogs, parMoveBad, strTlog) Then
                    Exit Sub
                End If
                strMessage = strMessage & vbCrLf & "Moved to " & parMoveBad
            Else
                ' The record count shown is the number of lines read from the file.
                strMessage = "*** Good Tlog '" & _
                    strTlog & "' (" & lngRecNo & ")"
                ' Good tlogs from excluded stores go to the alternate good folder. A folder value
                ' of NULL leaves the file where it is and reports it as not moved.
                If CheckExcluded(lngTlogFileNo) Then
                    strMoveTo = parMoveGoodExclude
                Else
                    strMoveTo = parMoveGood
                End If
                If Not MoveFile(parTlogs, strMoveTo, strTlog) Then
                    Exit Sub
                End If
                strMessage = strMessage & vbCrLf & _
                    IIf(strMoveTo = "NULL", "Tlog Not Moved", "Moved to " & strMoveTo)

            End If

            Console.WriteLine(strMessage)

            strTlog = Dir()
        End While
    End Sub

    ''' <summary>
    ''' Loads the exceptions file into arrExceptions, one store per line. Lines starting with ";"
    ''' are skipped, and every other line must be exactly five numeric characters, so a blank line
    ''' fails. It returns False after printing the error, and Main then stops.
    ''' </summary>
    Public Function ImportExceptions() As Boolean
        ImportExceptions = True
        Dim f, lngStoreCount As Long
        Dim strTemp, strLine As String

        Try
            f = FreeFile()
            ' Open exception file for reading.
            FileOpen(f, parExceptions, OpenMode.Input)
        Catch
            strTemp = "Error Opening " & parExceptions & "."
        End Try
        If strTemp <> "" Then
            Console.WriteLine("ERROR!!!")
            Console.WriteLine(strTemp)
            Return False
        End If
        lngStoreCount = 0
        Do Until EOF(f)
            strLine = LineInput(f)
            If Mid(strLine, 1, 1) <> ";" Then
                If Len(strLine) <> 5 Or Not IsNumeric(strLine) Then
                    strTemp = "Invalid Store #'" & strLine & "' found in the Exceptions File."

                    Console.WriteLine("ERROR!!!")
                    Console.WriteLine(strTemp)
                    FileClose(f)
                    Return False
                End If
                ' The array grows by one slot per accepted store, so it stays Nothing when the
                ' file has no store lines.
                ReDim Preserve arrExceptions(lngStoreCount)
                arrExceptions(lngStoreCount) = CLng(strLine)
                lngStoreCount = lngStoreCount + 1
            End If
        Loop
        FileClose(f)
        Return True
    End Function
    ''' <summary>
    ''' Loads the exclude file into arrExcluded. Unlike the exceptions file it has no comment lines.
    ''' Each line must have at least five characters, and only the first five are kept and must be
    ''' numeric, so "01234 Main St" gives store 1234.
    ''' </summary>
    Public Function ImportExcludeFile() As Boolean
        ImportExcludeFile = True
        Dim f, lngStoreCount As Long
        Dim strTemp, strLine As String

        Try
            f = FreeFile()
            ' Open exclude file for reading.
            FileOpen(f, parExcludeFile, OpenMode.Input)
        Catch
            strTemp = "Error Opening " & parExcludeFile & "."
        End Try

        If strTemp <> "" Then
            Console.WriteLine("ERROR!!!")
            Console.WriteLine(strTemp)
            Return False
        End If

        lngStoreCount = 0
        Do Until EOF(f)
            strLine = LineInput(f)
            If Len(strLine) < 5 Then
                strTemp = "Invalid Store #'" & strLine & "' found in the Exclude File."

                Console.WriteLine("ERROR!!!")
                Console.WriteLine(strTemp)
                FileClose(f)
                Return False
            End If
            strLine = Left(strLine, 5)
            If Not IsNumeric(strLine) Then
                strTemp = "Invalid Store #'" & strLine & "' found in the Exclude File."

                Console.WriteLine("ERROR!!!")
                Console.WriteLine(strTemp)
                FileClose(f)
                Return False
            End If
            ReDim Preserve arrExcluded(lngStoreCount)
            arrExcluded(lngStoreCount) = CLng(strLine)
            lngStoreCount = lngStoreCount + 1
        Loop
        FileClose(f)
        Return True

    End Function
    ''' <summary>
    ''' Linear search of arrExceptions for the store number; it returns False when the list is
    ''' empty. Main calls it for every record, so the same store is looked up repeatedly.
    ''' </summary>
    Public Function CheckExceptions(ByVal lngStore As Long) As Boolean
        CheckExceptions = False
        If arrExceptions Is Nothing Then
            Exit Function
        End If
        Dim lngIndex As Integer
        For lngIndex = 0 To UBound(arrExceptions)
            If arrExceptions(lngIndex) = lngStore Then
                CheckExceptions = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Same linear search over arrExcluded, used once per good file to pick its destination folder.
    ''' </summary>
    Public Function CheckExcluded(ByVal lngStore As Long) As Boolean
        CheckExcluded = False
        If arrExcluded Is Nothing Then
            Exit Function
        End If
        Dim lngIndex As Integer
        For lngIndex = 0 To UBound(arrExcluded)
            If arrExcluded(lngIndex) = lngStore Then
                CheckExcluded = True
                Exit For
            End If
        Next

    End Function
    ''' <summary>
    ''' Reads KEY = value or KEY&lt;tab&gt;value lines into the module path fields. " = " is first
    ''' turned into a tab, and the key is the text before the first tab. Unknown keys are ignored,
    ''' and a line with no separator, including a blank one, fails the whole file. The function
    ''' returns True through its name when it reaches the end.
    ''' </summary>
    Public Function ImportParam(ByVal strPath As String) As Boolean
        ImportParam = True
        Dim f, lngTabPos As Long
        Dim strTemp, strLine, strKey As String
        Try
            f = FreeFile()
            ' Open parameter file for reading.
            FileOpen(f, strPath, OpenMode.Input)
        Catch
            strTemp = "Error Opening " & strPath & "."
        End Try
        If strTemp <> "" Then
            Console.WriteLine("ERROR!!!")
            Console.WriteLine(strTemp)
            Return False
        End If
        Do Until EOF(f)
            ' Only " = " with spaces on both sides is converted, so "TLOGS=path" has no tab and is
            ' rejected as corrupt.
            strLine = Replace(LineInput(f), " = ", vbTab)
            lngTabPos = InStr(strLine, vbTab)
            If lngTabPos = 0 Then
                strTemp = "Corrupt Parameter File."

                Console.WriteLine("ERROR!!!")
                Console.WriteLine(strTemp)
                FileClose(f)
                Return False
            End If
            strKey = Mid(strLine, 1, lngTabPos - 1)
            Select Case strKey
                Case "TLOGS"
                    ' The value is everything after the first tab, so any later tabs stay in the
                    ' path.
                    parTlogs = Mid(strLine, lngTabPos + 1)
                Case "MOVEGOOD"
                    parMoveGood = Mid(strLine, lngTabPos + 1)
                Case "MOVEBAD"
                    parMoveBad = Mid(strLine, lngTabPos + 1)
                Case "EXCEPTIONS"
                    parExceptions = Mid(strLine, lngTabPos + 1)
                Case "EXCLUDEFILE"
                    parExcludeFile = Mid(strLine, lngTabPos + 1)
                Case "MOVEGOODEXCLUDE"
                    parMoveGoodExclude = Mid(strLine, lngTabPos + 1)
            End Select
        Loop
        FileClose(f)
    End Function

    ''' <summary>
    ''' A destination of NULL is a successful no-op. Otherwise the first free name is probed: the
    ''' plain name, then .001, .002 and so on. For example, if "Tlog01234.dat" and
    ''' "Tlog01234.dat.001" already exist, the file becomes "Tlog01234.dat.002".
    ''' </summary>
    Public Function MoveFile(ByVal strIn As String, ByVal strOut As String, ByVal strFile As String) As Boolean
        MoveFile = True
        If strOut = "NULL" Then
            Exit Function
        End If
        Dim lngNameNum As Integer
        Dim boolEndLoop As Boolean
        lngNameNum = 0
        boolEndLoop = True
        While boolEndLoop
            boolEndLoop = True
            Try
                ' GetAttr throws when the path does not exist, which ends the probe; any name that
                ' exists bumps the suffix number.
                GetAttr(strOut & strFile & IIf(lngNameNum = 0, "", "." & AddZeroes(3, lngNameNum)))
            Catch ex As Exception
                boolEndLoop = False
            End Try
            If boolEndLoop Then
                lngNameNum = lngNameNum + 1
            End If
        End While
        Dim strNewFile As String = strFile & IIf(lngNameNum = 0, "", "." & AddZeroes(3, lngNameNum))
        ' Rename moves the file between folders. strIn must end with a separator, since it is
        ' joined directly to the file name.
        Rename(strIn & strFile, strOut & strNewFile)
        Return True
    End Function

    ''' <summary>
    ''' Left-pads strText with zeroes to intLength characters: (3, "2") gives "002" and (3, "123")
    ''' stays "123". Text longer than intLength returns the word FALSE instead.
    ''' </summary>
    Function AddZeroes(ByVal intLength As Integer, ByVal strText As String) As String
        Dim lngPlace As Integer
        If Len(strText) > intLength Then
            AddZeroes = "FALSE"
        ElseIf Len(strText) = intLength Then
            AddZeroes = strText
        Else
            For lngPlace = 1 To intLength - Len(strText)
                AddZeroes = AddZeroes & "0"
            Next
            AddZeroes = AddZeroes & strText
        End If
    End Function

End Module
