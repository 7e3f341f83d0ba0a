' Keeps alarm records for units 0 to 3 in pipe-delimited text files, with one current-alarm file
' and one history file per unit, and looks up default loop settings. CreateAlarmFile and
' CreateHistoryAlarmFile must run first for a unit. They copy a template from READDRIVE's Locked
' folder into WRITEDRIVE's Active folder when needed, and store the path in the gsAlmFile0n or
' gsAlmHisFile0n variables that the unit-numbered routines read. SetNewFileAlarm,
' AlarmStructToString and AddHISData write records that AlarmStringToStruct parses, so they all
' share one seven-field layout in which each field ends in a separator. Readers skip lines
' starting with "[" and stop at the first empty line or at end of file. Each routine catches its
' own errors and reports them with a message box and the event logger.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports B310CTRL

Namespace RalmeVo
Partial Module Module1

    Function GetFSValue(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                             ByVal sSection As String) As String

        Dim bInFerment As Boolean
        Dim sRet As String
        Dim iLpType As Integer
        Dim sFileFull As String
        Dim sFilePath As String
        Dim sFileExt As String
        Dim sLoopSect As String
        Dim sFileConts As String

        sRet = ""
        sFilePath = ""
        sFileFull = ""
        sFileExt = ".txt"
        Try
            If UnitIni(iUnit).ControlMode = "Fermentation" Then
                bInFerment = True
            Else
                bInFerment = False
            End If
            If sSection = "PGain" Or sSection = "IGain" Then
                iLpType = goLoops(iUnit, iLoop).LoopType
                Select Case iLpType
                    Case 1, 0, 3, 4, 14
                        sRet = GetDefGain(UnitIni(iUnit).UnitType, bInFerment, iLpType, _
                                          UnitIni(iUnit).VesselSize, sSection)
                        Return sRet
                    ' Type 15 borrows the gains of type 3 and type 16 those of type 4, so a
                    ' type-16 loop asks GetDefGain for loop type 4 with the same unit type, mode
                    ' and vessel size.
                    Case 15
                        sRet = GetDefGain(UnitIni(iUnit).UnitType, bInFerment, 3, _
                                          UnitIni(iUnit).VesselSize, sSection)
                        Return sRet
                    Case 16
                        sRet = GetDefGain(UnitIni(iUnit).UnitType, bInFerment, 4, _
                                          UnitIni(iUnit).VesselSize, sSection)
                        Return sRet
                End Select
            End If
            ' Unit types 0, 1 and 2 each read their own definition file; any other type leaves
            ' sFileFull empty.
            Select Case UnitIni(iUnit).UnitType
                Case 0
                    sFileFull = READDRIVE & "Locked\BF310CONTROL.DEF"
                Case 1
                    sFileFull = READDRIVE & "Locked\BF415CONTROL.DEF"
                Case 2
                    sFileFull = READDRIVE & "Locked\BF510CONTROL.DEF"
            End Select
            sFileConts = ReadTextFile(sFileFull)
            ' GetLoopSection narrows the file contents to iLoop's part, so GetString looks up
            ' sSection only within that loop's block.
            sLoopSect = GetLoopSection(sFileConts, iLoop)
            sRet = GetString(sLoopSect, sSection)

            Return sRet
        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetDBValue")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Return sRet
        Finally


        End Try

    End Function
    ''' <summary>
    ''' Prepares a unit's current-alarm file; for iUnit 2 the working file is WRITEDRIVE &amp;
    ''' "Active\NBSALM02.txt". It is copied from the Locked template only when it does not exist
    ''' yet, so an existing file and its records are kept. The path is then stored in gsAlmFile0n,
    ''' which SetNewFileAlarm and GetFileCurAlarms need; a path is stored only for units 0 to 3.
    ''' </summary>
    Public Sub CreateAlarmFile(ByVal iUnit As Integer)
        Dim sFileExt As String = ".txt"
        Dim sFileFullPathX As String
        Dim sFileFullPathY As String
        Dim sSplit As String = ".tmp"

        Try

            sFileFullPathX = WRITEDRIVE & "Active\NBSALM0" & iUnit & sFileExt
            sFileFullPathY = READDRIVE & "Locked\NBSALM0" & iUnit & sFileExt
            If DoesFileExist(sFileFullPathX) = True Then

            Else
                myFileCopy(sFileFullPathY, sFileFullPathX)
            End If

            Select Case iUnit
                Case 0
                    gsAlmFile00 = sFileFullPathX
                Case 1
                    gsAlmFile01 = sFileFullPathX
                Case 2
                    gsAlmFile02 = sFileFullPathX
                Case 3
                    gsAlmFile03 = sFileFullPathX
            End Select

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetUnitData")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
        Finally
        End Try


    End Sub
    ''' <summary>
    ''' Same steps as CreateAlarmFile for the history file NBSHIS0n, storing the path in
    ''' gsAlmHisFile0n for GetFileHisAlarms, RemoveHisRecord and AddHISData.
    ''' </summary>
    Public Sub CreateHistoryAlarmFile(ByVal iUnit As Integer)
        Dim sFileExt As String = ".txt"
        Dim sFileFullPathX As String
        Dim sFileFullPathY As String
        Dim sSplit As String = ".tmp"

        Try

            sFileFullPathX = WRITEDRIVE & "Active\NBSHIS0" & iUnit & sFileExt
            sFileFullPathY = READDRIVE & "Locked\NBSHIS0" & iUnit & sFileExt
            If DoesFileExist(sFileFullPathX) = True Then

            Else
                myFileCopy(sFileFullPathY, sFileFullPathX)
            End If

            Select Case iUnit
                Case 0
                    gsAlmHisFile00 = sFileFullPathX
                Case 1
                    gsAlmHisFile01 = sFileFullPathX
                Case 2
                    gsAlmHisFile02 = sFileFullPathX
                Case 3
                    gsAlmHisFile03 = sFileFullPathX
            End Select

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetUnitData")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
        Finally
        End Try


    End Sub
    ''' <summary>
    ''' Appends one new current alarm for a loop to the unit's alarm file, with status 1 and an
    ''' empty acknowledge time. CreateAlarmFile must already have stored the unit's path.
    ''' </summary>
    Public Sub SetNewFileAlarm(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                                   ByVal sDesc As String)
        Dim sDataText As String
        Dim sSplit As String = "|"
        Dim sFileFullPath As String
        Dim iTemp, iNewIdx As Integer
        Dim tM As Date
        Dim tFile As StreamWriter

        Try
            Select Case iUnit
                Case 0
                    sFileFullPath = gsAlmFile00
                Case 1
                    sFileFullPath = gsAlmFile01
                Case 2
                    sFileFullPath = gsAlmFile02
                Case 3
                    sFileFullPath = gsAlmFile03
                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, _
                        MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
            End Select

            iTemp = 0
            ' The new index is one above the highest already in the file, so with records 1, 2 and
            ' 7 present the alarm gets 8; gaps are never refilled.
            iNewIdx = GetNewCurAlarmIndex(sFileFullPath)

            Dim tAlmS As New AlarmStruct
            tAlmS.idx = iNewIdx
            tAlmS.Lpnum = iLoop
            tAlmS.LpName = goLoops(iUnit, iLoop).LpName
            tM = Now()
            ' PurgeExpiredAlarms parses this exact invariant pattern with ParseExact, so changing
            ' the format here makes the purge fail.
            tAlmS.TimeOfAlarm = tM.ToString("dd MMM yyyy   HH:mm:ss", Globalization.DateTimeFormatInfo.InvariantInfo)
            tAlmS.Status = 1
            tAlmS.Description = sDesc

            ' Fields follow the order AlarmStringToStruct reads them, each closed by a separator:
            ' index 5 on loop 3 starts as 5|3|name|time|1|text|.
            sDataText = tAlmS.idx & sSplit
            sDataText = sDataText & tAlmS.Lpnum & sSplit
            sDataText = sDataText & tAlmS.LpName & sSplit
            sDataText = sDataText & tAlmS.TimeOfAlarm & sSplit
            sDataText = sDataText & tAlmS.Status & sSplit
            sDataText = sDataText & tAlmS.Description & sSplit

            ' The extra separator closes an empty seventh field, so the line ends in "||" and
            ' AlarmStringToStruct reads TimeOfAck as an empty string.
            sDataText = sDataText & sSplit

            ' Append mode adds the line at the end without rewriting earlier records.
            tFile = New StreamWriter(sFileFullPath, True)
            tFile.WriteLine(sDataText)
            tFile.Close()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetUnitData")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
        Finally


        End Try

    End Sub

    ''' <summary>
    ''' Splits one record into an AlarmStruct by walking the string one character at a time. n is
    ''' the position in the whole string and carries on from field to field, while the inner loop
    ''' stops at each separator. Fields 0, 1 and 4 go through CInt and the rest stay text. A field
    ''' with no closing separator keeps its default value, and an empty string gives a default
    ''' struct.
    ''' </summary>
    Public Function AlarmStringToStruct(ByVal sAlm As String) As AlarmStruct
        Dim iTemp, i, iCount, n As Integer
        Dim sTemp, sValue, sSplit, sEOL As String

        sTemp = ""
        sSplit = "|"
        sEOL = "||"
        n = 0

        Dim tAlm As New AlarmStruct

        Try
            iTemp = Len(sAlm)
            If Len(sAlm) > 0 Then
                For iCount = 0 To 6 '7 items
                    ' The inner bound only caps the scan; a field normally ends early through Exit
                    ' For at its separator.
                    For i = 0 To iTemp - 1
                        n = n + 1
                        sValue = Mid(sAlm, n, 1)
                        If sValue = sSplit Then
                            ' Tracing 5|3|TIC|t|1|d|| gives idx 5, Lpnum 3, LpName TIC,
                            ' TimeOfAlarm t, Status 1 and Description d; the final separator
                            ' yields an empty TimeOfAck.
                            Select Case iCount
                                Case 0
                                    tAlm.idx = CInt(sTemp)
                                Case 1
                                    tAlm.Lpnum = CInt(sTemp)
                                Case 2
                                    tAlm.LpName = sTemp
                                Case 3
                                    tAlm.TimeOfAlarm = sTemp
                                Case 4
                                    tAlm.Status = CInt(sTemp)
                                Case 5
                                    tAlm.Description = sTemp
                                Case 6
                                    tAlm.TimeOfAck = sTemp
                            End Select
                            ' Clearing sTemp starts the next field fresh, so a separator inside a
                            ' name or description would shift every later field by one.
                            sTemp = ""
                            Exit For
                        Else
                            sTemp = sTemp & sValue
                        End If
                    Next i
                Next iCount
            End If
            Return tAlm
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-AlarmStringToStruct")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            ' A non-numeric index, loop or status makes CInt throw, and the function then returns
            ' its default result rather than a partly filled struct.
            Exit Function

        Finally
        End Try
    End Function
    ''' <summary>
    ''' Fills sary with the unit's current alarms for one loop, or for all loops when iLoop is 200,
    ''' and returns how many were found. sary is reset to one blank slot. Each match is written into
    ''' the last slot and the array then grows by one, so three matches fill sary(0) to sary(2),
    ''' leave sary(3) blank and return 3.
    ''' </summary>
    Public Function GetFileCurAlarms(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                                     ByRef sary() As AlarmStruct) As Integer
        Dim iCount As Integer = 0
        Dim sTemp, sFirst, sFileFullPath As String
        Dim tFile As StreamReader
        Dim tAlarm As New AlarmStruct
        ReDim sary(0)
        Try

            Select Case iUnit
                Case 0
                    sFileFullPath = gsAlmFile00

                Case 1
                    sFileFullPath = gsAlmFile01

                Case 2
                    sFileFullPath = gsAlmFile02

                Case 3
                    sFileFullPath = gsAlmFile03

                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, _
                        MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
                    Return 0

            End Select


            tFile = New StreamReader(sFileFullPath)
            sTemp = tFile.ReadLine

            ' ReadLine gives Nothing at end of file, which VB compares equal to an empty string.
            ' Reading therefore stops at end of file or at the first blank line, and records after
            ' a blank line are not seen.
            Do While sTemp <> ""
                sFirst = Mid(sTemp, 1, 1)

                ' Lines beginning with "[" are headings, not records, and are passed over.
                If sFirst = "[" Then
                    'skip
                Else


                    tAlarm = AlarmStringToStruct(sTemp)

                    If iLoop = 200 Or iLoop = tAlarm.Lpnum Then  '200 denotes all loops
                        'include in return array
                        With sary(UBound(sary))
                            .idx = tAlarm.idx
                            .Lpnum = tAlarm.Lpnum
                            .LpName = tAlarm.LpName
                            .TimeOfAlarm = tAlarm.TimeOfAlarm
                            .Status = tAlarm.Status
                            .Description = tAlarm.Description
                            .TimeOfAck = tAlarm.TimeOfAck
                        End With
                        ReDim Preserve sary(UBound(sary) + 1)
                    End If
                End If
                sTemp = tFile.ReadLine
            Loop
            tFile.Close()

            Return UBound(sary)

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetFileCurAlarms")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            ' On an error the Integer result is left at its default, so callers get 0 matches.
            Exit Function
        Finally

        End Try


    End Function
    ''' <summary>
    ''' Returns the highest idx found in the given file plus one, or 1 when the file holds no
    ''' records. The file must exist; on an error the result is 0.
    ''' </summary>
    Public Function GetNewCurAlarmIndex(ByVal sfile As String) As Integer

        Dim tFile As StreamReader
        Dim sTemp, sFirst As String
        Dim iUsed As Integer = 0
        Dim iIdx As Integer
        Dim tAlarm As New AlarmStruct

        iIdx = 0

        Try

            tFile = New StreamReader(sfile)
            sTemp = tFile.ReadLine
            Do While sTemp <> ""
                sFirst = Mid(sTemp, 1, 1)

                If sFirst = "[" Then
                    'skip
                Else
                    tAlarm = AlarmStringToStruct(sTemp)
                    If tAlarm.idx > iIdx Then
                        iIdx = tAlarm.idx
                    End If
                End If
                sTemp = tFile.ReadLine
            Loop
            tFile.Close()
            Return iIdx + 1

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetNewCurAlarmIndex")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Exit Function
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Deletes history alarms more than 30 days old for units 0 to 3. Each unit's history is read
    ''' in full first. Expired records are then removed one at a time through RemoveHisRecord, which
    ''' rereads and rewrites the file on every call.
    ''' </summary>
    Public Sub PurgeExpiredAlarms()
        Dim dOld As Date
        Dim ix, nx, ny As Integer
        Dim tAlarm() As AlarmStruct

        Try

            ReDim tAlarm(0)
            For ny = 0 To 3

                ' GetFileHisAlarms appends to the array it is given, so the array is reset for
                ' each unit. Without this the previous unit's records would stay in it and their
                ' indexes would be removed from this unit's file.
                ReDim tAlarm(0)
                nx = GetFileHisAlarms(ny, 200, tAlarm)
                If nx > 0 Then

                    For ix = 0 To (nx - 1)
                        'alarm is before 30 days ago
                        dOld = Date.ParseExact(tAlarm(ix).TimeOfAlarm, "dd MMM yyyy   HH:mm:ss", Globalization.DateTimeFormatInfo.InvariantInfo)
                        ' Only alarms more than 30 whole calendar days old are removed.
                        ' TimeOfAlarm is read in the invariant format it was written in.
                        If DateDiff(DateInterval.Day, dOld, Now) > 30 Then
                            RemoveHisRecord(ny, tAlarm(ix).idx)
                        End If
                    Next ix
                End If
            Next ny
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-PurgeExpiredAlarms")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Exit Sub

        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Works like GetFileCurAlarms but on the unit's history file, and it does not reset sary.
    ''' Matches are appended after whatever the caller passed, and the returned upper bound equals
    ''' the match count only when the caller passes a one-element array, as PurgeExpiredAlarms does.
    ''' </summary>
    Public Function GetFileHisAlarms(ByVal iUnit As Integer, ByVal iLoop As Integer, _
                                     ByRef sary() As AlarmStruct) As Integer

        Dim tFile As StreamReader
        Dim sTemp, sFirst, sFileFullPath As String
        Dim iCount As Integer = 0
        Dim tAlarm As New AlarmStruct
        Try

            Select Case iUnit
                Case 0
                    sFileFullPath = gsAlmHisFile00

                Case 1
                    sFileFullPath = gsAlmHisFile01

                Case 2
                    sFileFullPath = gsAlmHisFile02

                Case 3
                    sFileFullPath = gsAlmHisFile03

                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, _
                        MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")
                    Return 0

            End Select


            tFile = New StreamReader(sFileFullPath)
            sTemp = tFile.ReadLine

            Do While sTemp <> ""
                sFirst = Mid(sTemp, 1, 1)

                If sFirst = "[" Then
                    'skip
                Else


                    tAlarm = AlarmStringToStruct(sTemp)

                    If iLoop = 200 Or iLoop = tAlarm.Lpnum Then  '200 denotes all loops
                        'include in return array
                        With sary(UBound(sary))
                            .idx = tAlarm.idx
                            .Lpnum = tAlarm.Lpnum
                            .LpName = tAlarm.LpName
                            .TimeOfAlarm = tAlarm.TimeOfAlarm
                            .Status = tAlarm.Status
                            .Description = tAlarm.Description
                            .TimeOfAck = tAlarm.TimeOfAck
                        End With
                        ReDim Preserve sary(UBound(sary) + 1)
                    End If

                End If
                sTemp = tFile.ReadLine
            Loop
            tFile.Close()

            Return UBound(sary)

        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetFileHisAlarms")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Exit Function
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same calculation as GetNewCurAlarmIndex, for history files: highest idx plus one, 1 when the
    ''' file has no records and 0 on an error.
    ''' </summary>
    Public Function GetNewHisAlarmIndex(ByVal sfile As String) As Integer

        Dim tFile As StreamReader
        Dim sTemp, sFirst As String
        Dim iUsed As Integer = 0
        Dim iIdx As Integer
        Dim tAlarm As New AlarmStruct

        iIdx = 0

        Try
            tFile = New StreamReader(sfile)
            sTemp = tFile.ReadLine
            Do While sTemp <> ""
                sFirst = Mid(sTemp, 1, 1)

                If sFirst = "[" Then
                    'skip
                Else
                    tAlarm = AlarmStringToStruct(sTemp)
                    If tAlarm.idx > iIdx Then
                        iIdx = tAlarm.idx
                    End If
                End If
                sTemp = tFile.ReadLine
            Loop
            tFile.Close()
            Return iIdx + 1

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-GetNewHisAlarmIndex")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Exit Function

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Removes every history record of the unit whose idx equals the given value. It reads the
    ''' records to keep into memory and writes them all back over the file. Only records are written
    ''' back, so heading lines starting with "[" and anything after the first blank line are not
    ''' carried over.
    ''' </summary>
    Public Sub RemoveHisRecord(ByVal iUnit As Integer, ByVal idx As Integer)
        Dim i, iTotal As Integer
        Dim sTemp, sTemp2, sFileFullPath, sFileNew As String
        Dim tFile As StreamReader
        Dim sAry() As AlarmStruct
        Dim oStruct As AlarmStruct
        Dim sRecord As String
        Dim sTotal As String
        iTotal = 0

        Try

            Select Case iUnit
                Case 0
                    sFileFullPath = gsAlmHisFile00

                Case 1
                    sFileFullPath = gsAlmHisFile01

                Case 2
                    sFileFullPath = gsAlmHisFile02

                Case 3
                    sFileFullPath = gsAlmHisFile03

                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, _
                        MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")

            End Select
            ' Replaces the last three characters with tmp, so NBSHIS01.txt is copied to
            ' NBSHIS01.tmp before the original is rewritten.
            sFileNew = Mid(sFileFullPath, 1, Len(sFileFullPath) - 3)
            sFileNew = sFileNew & "tmp"
            FileSystem.FileCopy(sFileFullPath, sFileNew)

            tFile = New StreamReader(sFileFullPath)
            sTemp = tFile.ReadLine


            ' Kept records start at slot 1 and the last slot is always blank. With four records
            ' and one removed, sAry(1) to sAry(3) hold the rest, UBound is 4 and iTotal becomes 3.
            ReDim sAry(1)
            Do While sTemp <> ""
                sTemp2 = Mid(sTemp, 1, 1)

                If sTemp2 = "[" Then
                    'skip
                Else
                    oStruct = New AlarmStruct
                    oStruct = AlarmStringToStruct(sTemp)

                    If idx <> oStruct.idx Then
                        'include in return array
                        sAry(UBound(sAry)) = oStruct
                        ReDim Preserve sAry(UBound(sAry) + 1)
                    End If

                End If
                sTemp = tFile.ReadLine
            Loop
            tFile.Close()

            iTotal = UBound(sAry) - 1

            For i = 1 To iTotal
                sRecord = ""
                ' Records are written back in the same seven-field layout they were read in, so
                ' the rewritten lines parse again.
                sRecord = AlarmStructToString(sAry(i))
                sTotal = sTotal & sRecord & vbCrLf
            Next i
            WriteTextFile(sFileFullPath, sTotal, True)

            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-RemoveHisRecord")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Exit Sub
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Turns an AlarmStruct back into a record line, with each of the seven fields followed by a
    ''' separator as AlarmStringToStruct expects. An empty TimeOfAck gives the same trailing "||"
    ''' that SetNewFileAlarm writes.
    ''' </summary>
    Public Function AlarmStructToString(ByVal oStruct As AlarmStruct) As String
        Dim sResult, sSplit, sTemp As String

        Try

            sResult = ""
            sSplit = "|"
            sTemp = ""
            sTemp = oStruct.idx & sSplit
            sTemp = sTemp & oStruct.Lpnum & sSplit
            sTemp = sTemp & oStruct.LpName & sSplit
            sTemp = sTemp & oStruct.TimeOfAlarm & sSplit
            sTemp = sTemp & oStruct.Status & sSplit
            sTemp = sTemp & oStruct.Description & sSplit
            sTemp = sTemp & oStruct.TimeOfAck & sSplit


            sResult = sTemp

            Return sResult


        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-AlarmStructToString")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Exit Function

        Finally


        End Try
    End Function

    ''' <summary>
    ''' Appends one line unchanged to the unit's history file. The caller must pass a record already
    ''' in the seven-field layout, for example from AlarmStructToString, so that GetFileHisAlarms
    ''' and RemoveHisRecord can parse it.
    ''' </summary>
    Public Sub AddHISData(ByVal iunit As Integer, ByVal sTemp As String)
        Dim sFileFullPath As String

        Try

            Select Case iunit
                Case 0
                    sFileFullPath = gsAlmHisFile00

                Case 1
                    sFileFullPath = gsAlmHisFile01

                Case 2
                    sFileFullPath = gsAlmHisFile02

                Case 3
                    sFileFullPath = gsAlmHisFile03

                Case Else
                    MsgBox("Invalid Unit Number !!!" & vbCrLf & vbCrLf, _
                        MsgBoxStyle.Critical, "ERROR:Module1-SaveDBValue")

            End Select

            ' Append mode leaves existing history lines in place and adds this one at the end.
            Dim tFile As New StreamWriter(sFileFullPath, True)
            tFile.WriteLine(sTemp)
            tFile.Close()


            Exit Sub
        Catch ex As Exception

            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace, _
                MsgBoxStyle.Critical, "ERROR:Module1-AddHISData")
            If Not EvLogger Is Nothing Then
                EvLogger.LogEvent(clsQUAVOVEXEventLogger.LogType.Err, clsQUAVOVEXEventLogger.LogTargets.FileOnly, _
                ex.Message & ex.StackTrace)
            End If
            Exit Sub

        Finally
        End Try
    End Sub

End Module
End Namespace
