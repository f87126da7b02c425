' Reads the interval-trend records of a CX5 flash dump and writes them to the database and to
' per-instrument trend files. getAdderssCX5 finds the start and end of the interval area from the
' device pointers, and IntervalTrendFileRead then walks that area one sector buffer at a time.
' Records begin with two 0xEE bytes, and a type byte selects a header, a trailer or a run of data.
' Each header opens a new interval that stays in the shared interval buffers until the next header
' or the end of the scan flushes it with InsertInterval. GetHeader decodes a header's instrument
' fields and per-gas settings into tmpGasBase and tmpGasLists and creates the trend folder for it.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows.Forms.Application
Imports DockingPC2.General

Partial Public Class CX5
    Inherits BaseDevice



    ''' <summary>
    ''' Returns 0 when the scan finishes and commits, or -9 after logging an exception and rolling
    ''' back. Every database write between Begin and CommitSubTrans belongs to one sub-transaction,
    ''' so a failure part way leaves no partial intervals behind.
    ''' </summary>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim fno As Integer
        Dim FnTrd As Integer
        Dim vData() As Byte
        Dim ebase As Long
        Dim esector As Long
        Dim rec_type As Integer
        Dim sectLen As Integer

        Try
            logOleDB.Begin()
            ' Sets ebase to the first byte to read, esector to the last sector of the area, and
            ' rec_type to the layout kind that NextOne later uses to move between sectors.
            getAdderssCX5(fpath, ebase, esector, rec_type)

            ' rec_type 0 means the non-overwrite area holds no sectors, so nothing is read and the
            ' sub-transaction is rolled back.
            If ebase = -1 Or rec_type = 0 Then
                'release bad file
                IntervalTrendFileRead = False
                logOleDB.RollbackSubTrans()
                Exit Function
            End If
            fno = FreeFile()
            FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)
            sectLen = IntervalSectorSz

            Dim bSpt, ePst As Long
            bSpt = ebase
            ePst = esector + IntervalSectorSz - 1

            Dim pst As Integer
            pst = 0
            Dim prereadOk As Boolean
            prereadOk = False
            ' vData always holds one IntervalSectorSz-sized window that starts at bSpt, and pst
            ' indexes into it; NextOne refills the window and resets pst.
            vData = getFlashDump(fno, bSpt, sectLen)
            Dim trayStoped As Boolean
            trayStoped = True
            Do
                ' The short sleep and DoEvents let the form stay responsive during a long scan.
                System.Threading.Thread.Sleep(10)
                Application.DoEvents()
                ' Two 238 (0xEE) bytes start a record, and the byte at +4 selects header, trailer
                ' or data. A marker with fewer than five bytes left in the buffer is passed to
                ' NextOne.
                If pst <= UBound(vData) - 4 AndAlso vData(pst) = 238 AndAlso vData(pst + 1) = 238 Then
                    Select Case vData(pst + 4)
                        Case 0, 64
                            ' A new header ends the interval that is still open, so it is stored
                            ' before its buffers are cleared.
                            If Not trayStoped Then
                                InsertInterval(logOleDB)

                                trayStoped = True
                            End If
                            ClearIntervalBuffer()
                            ' trayStoped stays False only while a header has been read
                            ' successfully, so the closing InsertInterval calls store only
                            ' intervals that have a valid header.
                            prereadOk = SetHeader(vData, pst, logOleDB, 0)
                            If prereadOk Then
                                trayStoped = False
                            Else
                                trayStoped = True
                                prereadOk = False
                            End If

                        ' Trailer codes 32 to 37 map to gas indexes 0 to 5 by subtracting 32; for
                        ' example, code 34 gives GasLists(2).
                        Case 32, 33, 34, 35, 36, 37

                            If prereadOk Then

                                SetTrailer(vData, pst, logOleDB)
                                ' After such a trailer, the next six bytes are compared with mkDt.
                                ' Both a full match and a mismatch move pst past the window, so
                                ' the check at the foot of the loop loads the next sector.
                                If pst <= UBound(vData) - 5 Then
                                    Dim i As Integer = 0
                                    Do Until i > 5
                                        If vData(pst + i) <> mkDt(i) Then
                                            Dim idx As Integer = vData(pst + 4) - 32
                                            ' -101 is the same value GetHeader uses for an unset
                                            ' 0xFFFF field, so a trailer without the mkDt bytes
                                            ' leaves that gas's statistics marked as absent.
                                            GasLists(idx).Avr = -101
                                            GasLists(idx).Max = -101
                                            GasLists(idx).Min = -101
                                            GasLists(idx).MaxDate = #1/1/1900#
                                            GasLists(idx).MinDate = #1/1/1900#
                                            pst = UBound(vData) + 1
                                            Exit Do
                                        End If
                                        i = i + 1
                                    Loop
                                    If i > 5 Then
                                        pst = UBound(vData) + 1
                                    Else
                                        Debug.Print("junk")
                                    End If

                                End If
                            Else
                                If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                    Exit Do
                                End If
                            End If
                            ' A trailer ends its interval's data, so later data records are
                            ' skipped until another header sets prereadOk again.
                            prereadOk = False
                        ' Trailer codes 96 to 101 are stored without the mkDt check that follows
                        ' codes 32 to 37.
                        Case 96, 97, 98, 99, 100, 101
                            If prereadOk Then
                                SetTrailer(vData, pst, logOleDB)
                            Else
                                If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                    Exit Do
                                End If
                            End If
                            prereadOk = False

                        ' Any other type byte after a valid header starts data records, which are
                        ' appended to the .Das file named from the current GasBase serial number,
                        ' folder and name.
                        Case Else
                            If prereadOk Then
                                Dim trdPath As String
                                trdPath = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) & "\" & GasBase.Names & ".Das"
                                FnTrd = FreeFile()
                                FileOpen(FnTrd, trdPath, OpenMode.Binary, OpenAccess.ReadWrite)
                                ' Skips the two marker bytes; SetData is expected to advance pst
                                ' past each record it consumes.
                                pst += 2
                                ' The inner loop runs until the next 0xEE 0xEE marker. A matching
                                ' mkDt block, or the end of the area reported by NextOne, also
                                ' stops it.
                                Do Until vData(pst) = 238 And vData(pst + 1) = 238
                                    SetData(vData, pst, logOleDB, FnTrd)
                                    If pst <= UBound(vData) - 5 Then
                                        Dim i As Integer = 0
                                        Do Until i > 5
                                            If vData(pst + i) <> mkDt(i) Then
                                                Exit Do
                                            End If
                                            i = i + 1
                                        Loop
                                        If i > 5 Then
                                            pst = UBound(vData) + 1
                                            Exit Do
                                        End If
                                    End If


                                    ' Data can run across a sector boundary; NextOne loads the
                                    ' following sector so the record stream continues, and a 0xFF
                                    ' byte marks erased space with no more data in that sector.
                                    If pst > UBound(vData) Then
                                        'read next
                                        If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                            Exit Do
                                        End If
                                    ElseIf vData(pst) = &HFF Then
                                        'data empty
                                        If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                            Exit Do
                                        End If
                                    End If
                                Loop
                                FileClose(FnTrd)
                                FnTrd = 0
                            Else
                                If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                                    Exit Do
                                End If
                            End If
                    End Select
                Else
                    If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                        Exit Do
                    End If
                End If

                ' Any branch that runs off the window or reaches erased 0xFF space moves on to the
                ' next sector; the outer loop ends only when NextOne reports no sector is left.
                If pst > UBound(vData) Then
                    'read next
                    If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                        Exit Do
                    End If
                ElseIf vData(pst) = &HFF Then
                    'data empty
                    If Not NextOne(rec_type, fno, esector, bSpt, pst, sectLen, vData) Then
                        Exit Do
                    End If

                End If

            Loop
            ' The last interval has no following header, so it is flushed here before the commit.
            If Not trayStoped Then
                InsertInterval(logOleDB)
                trayStoped = True
            End If
            logOleDB.CommitSubTrans()

            IntervalTrendFileRead = 0


        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            IntervalTrendFileRead = -9
        Finally
            ' fno is closed on every path; FnTrd is reset to 0 after each normal close so it is
            ' not closed twice here.
            FileClose(fno)
            If FnTrd <> 0 Then
                FileClose(FnTrd)
            End If
        End Try
    End Function
    ''' <summary>
    ''' rec_type 1 and 0 are the non-overwrite layouts, with and without sectors; 2 and 3 are the
    ''' overwrite layouts, chosen by whether the first sector is still erased.
    ''' </summary>
    Public Sub getAdderssCX5(ByVal fpath As String, ByRef sp As Long, ByRef eSec As Long, ByRef rec_type As Integer)
        'log type cx-5
        'type 1 overwrite
        'type 0 no over write
        Dim nofd As Integer
        Dim preadByte As Integer
        Dim vadr() As Byte
        preadByte = 4
        ' Fills fData from the dump; fData(11) holds the overwrite flag and fData(4) holds the
        ' current sector count or position, in 128-byte steps.
        getLOGA_POINTERS(fpath)
        If fData(11) = 1 Then
            'over write
            nofd = FreeFile()
            nofd = FreeFile()
            FileOpen(nofd, fpath, OpenMode.Binary, OpenAccess.Read)
            vadr = getFlashDump(nofd, IntervalSectorSp, preadByte)
            FileClose(nofd)
            ' In overwrite mode reading starts two steps past the end pointer. For example,
            ' fData(4) = 3 gives sp = IntervalSectorSp + 512 and, for rec_type 3, eSec =
            ' IntervalSectorSp + 256.
            sp = IntervalSectorSp + (fData(4) + 1) * 128
            ' If the first four bytes of the area are not all 0xFF, the ring has wrapped and the
            ' data ends just before the pointer; otherwise the data runs to IntervalSectorEp.
            If Not (vadr(0) = 255 And vadr(1) = 255 And vadr(2) = 255 And vadr(3) = 255) Then
                rec_type = 3
                eSec = IntervalSectorSp + (fData(4) - 1) * 128
            Else
                rec_type = 2
                eSec = IntervalSectorEp
            End If

        Else

            sp = IntervalSectorSp
            ' With no overwrite, a zero count means an empty log; otherwise the last sector is
            ' fData(4) - 1 steps after the start.
            If fData(4) = 0 Then
                rec_type = 0
                eSec = IntervalSectorSp
            Else
                rec_type = 1
                eSec = IntervalSectorSp + (fData(4) - 1) * 128
            End If


        End If
    End Sub

    ''' <summary>
    ''' st points at the first 0xEE marker byte, and because it is passed ByVal the caller's
    ''' position does not move. typ 0 names the interval "iv", typ 1 names it "al" and sets 720
    ''' points, and other values skip naming and folder creation.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Integer
        Dim gidx As Integer
        Dim ii As Integer
        Dim s1 As String
        Dim sampleTime As String

        ' Multi-byte numbers are big-endian; for example, bytes 0x01 and 0x2C give LogNo 300.
        tmpGasBase.LogNo = CLng(vData(st + 2)) * 256 + CLng(vData(st + 3))
        ' Blank 16-character text fields are replaced by a run of dashes so later names and paths
        ' are never empty.
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 16)) = "", "----------------", logStr(vData, st + 38, 16))
        tmpGasBase.Interval = CLng(vData(st + 54)) * 256 + CLng(vData(st + 55))
        st += 56

        ' Each gas block is 24 bytes and begins with a code whose low nibble minus 2 is the gas
        ' index 0 to 5; the high nibble 0x00 or 0x40 sets Sampling, and any other code ends the
        ' list.
        Do
            Select Case vData(st)
                Case &H2, &H3, &H4, &H5, &H6, &H7
                    gidx = vData(st) - &H2
                    tmpGasBase.Sampling = 0
                Case &H42, &H43, &H44, &H45, &H46, &H47
                    gidx = vData(st) - &H42
                    tmpGasBase.Sampling = 1
                Case &H22, &H23, &H24, &H25, &H26, &H27
                    gidx = vData(st) - &H22

                Case Else
                    Exit Do
            End Select

            tmpGasLists(gidx).Names = Trim(logStr(vData, st + 1, 10))
            ii = vData(st + 15)
            ' The low nibble of byte +15 is the number of decimal places and the high nibble is
            ' the unit code; for example, 0x21 gives 1 decimal place and ppm.
            tmpGasLists(gidx).Points = (ii And 1) + (ii And 2) + (ii And 4) + (ii And 8)

            ii = IIf((ii And 16) = 16, 1, 0) + IIf((ii And 32) = 32, 2, 0) + IIf((ii And 64) = 64, 4, 0) + IIf((ii And 128) = 128, 8, 0)
            Select Case ii
                Case 0
                    tmpGasLists(gidx).Units = "vol%"
                Case 1
                    tmpGasLists(gidx).Units = "%LEL"
                Case 2
                    tmpGasLists(gidx).Units = "ppm"
                Case 3
                    tmpGasLists(gidx).Units = "ppb"
                Case 4
                    tmpGasLists(gidx).Units = "%"
                Case Else
                    tmpGasLists(gidx).Units = " "

            End Select
            ' Raw 16-bit values are scaled by the decimal places; for example, 0x01F4 = 500 with
            ' Points 1 gives 50.
            tmpGasLists(gidx).FullScale = CInt(CLng(vData(st + 11)) * 256 + vData(st + 12)) / Math.Pow(10, tmpGasLists(gidx).Points)
            tmpGasLists(gidx).Digit = CInt(CLng(vData(st + 13)) * 256 + vData(st + 14)) / Math.Pow(10, tmpGasLists(gidx).Points)
            ' The byte pairs 0xDDDD, 0xFEFE and 0xFFFF are kept as the special values -121, -118
            ' and -101 instead of being scaled.
            If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                tmpGasLists(gidx).Warning = -121
            ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                tmpGasLists(gidx).Warning = -118
            ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                tmpGasLists(gidx).Warning = -101
            Else
                tmpGasLists(gidx).Warning = CInt(CLng(vData(st + 16)) * 256 + vData(st + 17)) / Math.Pow(10, tmpGasLists(gidx).Points)
            End If

            If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                tmpGasLists(gidx).Alarm = -121
            ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                tmpGasLists(gidx).Alarm = -118
            ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                tmpGasLists(gidx).Alarm = -101
            Else
                tmpGasLists(gidx).Alarm = CInt(CLng(vData(st + 18)) * 256 + vData(st + 19)) / Math.Pow(10, tmpGasLists(gidx).Points)
            End If

            If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                tmpGasLists(gidx).Stel = -121
            ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                tmpGasLists(gidx).Stel = -118
            ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                tmpGasLists(gidx).Stel = -101
            Else
                tmpGasLists(gidx).Stel = CInt(CLng(vData(st + 20)) * 256 + vData(st + 21)) / Math.Pow(10, tmpGasLists(gidx).Points)
            End If

            If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                tmpGasLists(gidx).Twa = -121
            ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                tmpGasLists(gidx).Twa = -118
            ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                tmpGasLists(gidx).Twa = -101
            Else
                tmpGasLists(gidx).Twa = CInt(CLng(vData(st + 22)) * 256 + vData(st + 23)) / Math.Pow(10, tmpGasLists(gidx).Points)
            End If

            tmpGasLists(gidx).Enabled = True
            st += 24
        Loop
        ' Steps over the code byte that ended the gas list; the next six bytes are the record
        ' date.
        st += 1
        tmpGasBase.Dates = logDate(vData, st)
        ' The first two date bytes, zero-padded, form FolderID; for example, bytes 5 and 3 give
        ' "03/05".
        s1 = Right("0" & CStr(vData(st)), 2)
        sampleTime = Right("0" & CStr(vData(st + 1)), 2)
        st += 6
        tmpGasBase.LunchBreak = vData(st)
        st += 1

        ' The file name uses day, hour, minute and second plus the cleaned serial number, so
        ' headers with the same date and serial number map to the same .Das file.
        If typ = 1 Then
            tmpGasBase.Dcount = 720
            tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        ElseIf typ = 0 Then
            tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        Else
            'date type
        End If
        If typ = 0 Or typ = 1 Then
            tmpGasBase.FolderID = sampleTime & "/" & s1

            ' Creates the same trend folder that IntervalTrendFileRead later builds its .Das path
            ' from, so the binary open there finds its directory.
            If Not Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)) Then
                Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & modTrendFile.ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
            End If
        End If
        ' Returns 1 when the byte two past LunchBreak is 0x70 or above, and 0 otherwise.
        If vData(st + 2) >= &H70 Then
            GetHeader = 1

        Else
            GetHeader = 0

        End If
    End Function




End Class
