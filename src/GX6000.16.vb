Imports DockingPC2.General.ToolsFunc
Imports DockingPC2.General
Imports DockingPC2.BaseCommunication
Imports DockingPC2.MSScriptControl


Partial Public Class GX6000
    Inherits BaseDevice

#Region "DATABASE"
    ''' <summary>
    ''' Turns any value into text with CStr and doubles each single quote, so the result can sit
    ''' inside a '...' SQL literal without closing it early; the value lists below use it for most
    ''' quoted sensor fields.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function

    'Insert Into Log_Head with the range value from gas specific information
    'And Insert SnapShot from begin up to finish
    Private Sub InsertSnapShot(ByVal logOleDB As OleDbCon)
        ' Holds the SeqNo of a Log_Head row that has been inserted but whose SnapShot row is not
        ' written yet. The Catch block uses it to remove that header, so it must be -1 whenever no
        ' such half-written header exists.
        Dim headSeq As Long = -1
        Try
            Dim nTmp As Integer
            Dim hSeq As Long
            Dim nSeq As Long
            Dim vTmp As Object
            Dim smpTime As String

            ' LunchBreak 4 or 5 picks the benzene header type for the duplicate check. Any other
            ' value picks the snapshot type. The same test at the Types column must agree with
            ' this one.
            If GasBase.LunchBreak = 4 Or GasBase.LunchBreak = 5 Then
                hSeq = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadBenzene)
            Else
                hSeq = CheckDuplicate(logOleDB, HeaderTypeEnums.enumHeadSnapShot)
            End If

            ' Rows are inserted only when CheckDuplicate returns a negative number. Any other
            ' result skips both inserts and leaves the database untouched.
            If hSeq < 0 Then
                ' The next header number is the current maximum plus one; for example, a largest
                ' SeqNo of 41 gives 42. On an empty table MAX returns NULL, which comes back as
                ' DBNull, so numbering starts at 1.
                smpTime = "SELECT MAX(SEQNO)+1"
                smpTime &= " FROM Log_Head"
                vTmp = logOleDB.SelectSqlScalar(smpTime)
                If vTmp Is DBNull.Value Then
                    hSeq = 1
                Else
                    hSeq = CLng(vTmp)
                End If

                ' Columns are listed in fixed groups of 23 per gas. The loop below appends each
                ' sensor's values in exactly this order, so reordering either side shifts every
                ' later value into the wrong column.
                smpTime = "Insert Into Log_Head(SeqNo,[Names],Dates,[Last],UserID,StationID,SerialNo,Types,Model,RomNum,[Interval],Sampling,FolderID,Dcount,LunchBreak,LEL_lo,LEL_hi,ppm_lo,ppm_hi,vol_lo,vol_hi,"
                smpTime &= "Gas1Name,Gas1Full,Gas1DESIT,Gas1Enable,Gas1Point,Gas1Unit,"
                smpTime &= "Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
                smpTime &= "Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag,"
                smpTime &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Enable,Gas2Point,Gas2Unit,"
                smpTime &= "Gas2Max,Gas2Avr,Gas2Min,Gas2MaxDate,Gas2MinDate,Gas2Warning,Gas2Alarm,Gas2Stel,Gas2Twa,Gas2Ratio,"
                smpTime &= "Gas2Full_l,Gas2Desit_l,Gas2Point_l,Gas2Unit_l,Gas2Change, Gas2Factor,Gas2LoFlag,"
                smpTime &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Enable,Gas3Point,Gas3Unit,"
                smpTime &= "Gas3Max,Gas3Avr,Gas3Min,Gas3MaxDate,Gas3MinDate,Gas3Warning,Gas3Alarm,Gas3Stel,Gas3Twa,Gas3Ratio,"
                smpTime &= "Gas3Full_l,Gas3Desit_l,Gas3Point_l,Gas3Unit_l,Gas3Change,Gas3Factor,Gas3LoFlag,"
                smpTime &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Enable,Gas4Point,Gas4Unit,"
                smpTime &= "Gas4Max,Gas4Avr,Gas4Min,Gas4MaxDate,Gas4MinDate,Gas4Warning,Gas4Alarm,Gas4Stel,Gas4Twa,Gas4Ratio,"
                smpTime &= "Gas4Full_l,Gas4Desit_l,Gas4Point_l,Gas4Unit_l,Gas4Change,Gas4Factor,Gas4LoFlag,"
                smpTime &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Enable,Gas5Point,Gas5Unit,"
                smpTime &= "Gas5Max,Gas5Avr,Gas5Min,Gas5MaxDate,Gas5MinDate,Gas5Warning,Gas5Alarm,Gas5Stel,Gas5Twa,Gas5Ratio,"
                smpTime &= "Gas5Full_l,Gas5Desit_l,Gas5Point_l,Gas5Unit_l,Gas5Change,Gas5Factor,Gas5LoFlag,"
                smpTime &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Enable,Gas6Point,Gas6Unit,"
                smpTime &= "Gas6Max,Gas6Avr,Gas6Min,Gas6MaxDate,Gas6MinDate,Gas6Warning,Gas6Alarm,Gas6Stel,Gas6Twa,Gas6Ratio,"
                smpTime &= "Gas6Full_l,Gas6Desit_l,Gas6Point_l,Gas6Unit_l,Gas6Change,Gas6Factor,Gas6LoFlag"
                smpTime &= ") Values ("
                smpTime &= hSeq & ","

                ' An empty name is stored as a single space rather than an empty literal, and
                ' embedded quotes are doubled. FolderID and the unit fields follow the same
                ' pattern.
                smpTime &= "'" & IIf(Len(GasBase.Names) > 0, Replace(GasBase.Names, "'", "''"), " ") & "',"
                ' Dates are written as #...# literals formatted with LocaleDateFormat, so the
                ' database must parse them in that format.
                smpTime &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
                smpTime &= "#" & Format(GasBase.Last, LocaleDateFormat) & "#,"
                smpTime &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
                smpTime &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
                smpTime &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 20) & "',"

                ' Types becomes 16 for the benzene case and 11 otherwise, matching the header type
                ' chosen for the duplicate check above.
                If GasBase.LunchBreak = 4 OrElse GasBase.LunchBreak = 5 Then
                    smpTime &= 16 & ","
                Else
                    smpTime &= 11 & ","
                End If
                smpTime &= "'GX-6000',"
                ' A DBNull ROM number read from the device is written as zero.
                smpTime &= g_ClsStringHandler.DBNull2Zero(RomNumber.Read) & ","
                smpTime &= GasBase.Interval & ","
                smpTime &= GasBase.Sampling & ","
                smpTime &= "'" & IIf(Len(GasBase.FolderID) > 0, Replace(GasBase.FolderID, "'", "''"), " ") & "',"
                smpTime &= GasBase.Dcount & ","
                smpTime &= GasBase.LunchBreak & ","
                smpTime &= GasBase.LEL_lo & ","
                smpTime &= GasBase.LEL_hi & ","
                smpTime &= GasBase.ppm_lo & ","
                smpTime &= GasBase.ppm_hi & ","
                smpTime &= GasBase.vol_lo & ","
                smpTime &= GasBase.vol_hi & ","
                ' Each pass emits 23 values for one sensor. Names, scales, dates and alarm levels
                ' go in as quoted text. Points, Ratio, Point_l and AlarmLoFlag go in unquoted.
                ' Enabled is written as the literal True or False.
                For nTmp = 0 To SensorCount - 1
                    smpTime &= "'" & IIf(Len(GasLists(nTmp).Names) > 0, Replace(GasLists(nTmp).Names, "'", "''"), " ") & "','"
                    smpTime &= SqlText(GasLists(nTmp).FullScale) & "','" & SqlText(GasLists(nTmp).Digit) & "',"
                    smpTime &= IIf(GasLists(nTmp).Enabled, "True", "False") & ","
                    smpTime &= GasLists(nTmp).Points & ",'"
                    smpTime &= IIf(Len(GasLists(nTmp).Units) > 0, Replace(GasLists(nTmp).Units, "'", "''"), " ") & "',"
                    'Gas1Max,Gas1Avr,Gas1Min,Gas1MaxDate,Gas1MinDate,Gas1Warning,Gas1Alarm,Gas1Stel,Gas1Twa,Gas1Ratio,"
                    smpTime &= "'" & SqlText(GasLists(nTmp).Max) & "','"
                    smpTime &= SqlText(GasLists(nTmp).Avr) & "','"
                    smpTime &= SqlText(GasLists(nTmp).Min) & "',"
                    smpTime &= "#" & Format(GasLists(nTmp).MaxDate, LocaleDateFormat) & "#,"
                    smpTime &= "#" & Format(GasLists(nTmp).MinDate, LocaleDateFormat) & "#,'"
                    smpTime &= SqlText(GasLists(nTmp).Warning) & "','"
                    smpTime &= SqlText(GasLists(nTmp).Alarm) & "','"
                    smpTime &= SqlText(GasLists(nTmp).Stel) & "','"
                    smpTime &= SqlText(GasLists(nTmp).Twa) & "',"
                    smpTime &= GasLists(nTmp).Ratio & ",'"
                    'Gas1Full_l,Gas1Desit_l,Gas1Point_l,Gas1Unit_l,Gas1Change,Gas1Factor,Gas1LoFlag"
                    smpTime &= SqlText(GasLists(nTmp).FullScale_l) & "','"
                    smpTime &= SqlText(GasLists(nTmp).Degit_l) & "',"
                    smpTime &= GasLists(nTmp).Point_l & ",'"
                    smpTime &= IIf(Len(GasLists(nTmp).Unit_l) > 0, Replace(GasLists(nTmp).Unit_l, "'", "''"), " ") & "','"
                    smpTime &= SqlText(GasLists(nTmp).Change_l) & "','"
                    smpTime &= SqlText(GasLists(nTmp).Factor_l) & "',"
                    smpTime &= GasLists(nTmp).AlarmLoFlag
                    ' Every sensor but the last is followed by a comma, and the last one closes
                    ' the statement with ");". An empty sensor list would therefore leave the
                    ' statement unterminated after the vol_hi comma.
                    smpTime &= IIf(nTmp = SensorCount - 1, ");", ",")
                Next

                'Execute InsertInto Log_Head(...) Value .....
                logOleDB.ExecuteSql(smpTime)
                ' From here until the snapshot insert finishes, a failure leaves this header
                ' without its snapshot, so its number is recorded for the cleanup in Catch.
                headSeq = hSeq

                'select max seq for SnapShot
                smpTime = "SELECT MAX(SEQNO)+1"
                ' SnapShot numbering is independent of Log_Head and uses the same MAX+1 rule,
                ' starting at 1 on an empty table.
                smpTime &= " FROM SnapShot"
                vTmp = logOleDB.SelectSqlScalar(smpTime)
                If vTmp Is DBNull.Value Then
                    nSeq = 1
                Else
                    nSeq = CLng(vTmp)
                End If

                smpTime = "Insert Into SnapShot (SeqNo,"
                smpTime &= "RelNo ,UserID ,StationID, SerialNo ,WriteDates ,Dates ,"
                smpTime &= "Gas1Name,Gas1Full,Gas1Desit,Gas1Point,Gas1Unit,Gas1Enable,Gas1val,Gas1sts,"
                smpTime &= "Gas2Name,Gas2Full,Gas2Desit,Gas2Point,Gas2Unit,Gas2Enable,Gas2val,Gas2sts,"
                smpTime &= "Gas3Name,Gas3Full,Gas3Desit,Gas3Point,Gas3Unit,Gas3Enable,Gas3val,Gas3sts,"
                smpTime &= "Gas4Name,Gas4Full,Gas4Desit,Gas4Point,Gas4Unit,Gas4Enable,Gas4val,Gas4sts,"
                smpTime &= "Gas5Name,Gas5Full,Gas5Desit,Gas5Point,Gas5Unit,Gas5Enable,Gas5val,Gas5sts,"
                smpTime &= "Gas6Name,Gas6Full,Gas6Desit,Gas6Point,Gas6Unit,Gas6Enable,Gas6val,Gas6sts) values ("

                ' RelNo receives the header's SeqNo, which links this snapshot row to the Log_Head
                ' row just written.
                smpTime &= nSeq & "," & hSeq & ","
                smpTime &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.UserID, 16) & "',"
                smpTime &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.StationID, 16) & "',"
                ' SerialNo is passed with length 16 here, but with 20 for Log_Head.
                smpTime &= "'" & g_ClsOther.ChkNullsQuotes(GasBase.SerialNo, 16) & "',"
                ' WriteDates records the moment of writing (Now). Dates copies the instrument's
                ' header date.
                smpTime &= "#" & Format(Now, LocaleDateFormat) & "#,"
                smpTime &= "#" & Format(GasBase.Dates, LocaleDateFormat) & "#,"
                ' Each pass emits eight values per sensor, in the SnapShot column order: name,
                ' full scale, digit, points, unit, enable flag, reading and status. The reading
                ' and status come from GasDatasSnap rather than GasLists.
                For nTmp = 0 To SensorCount - 1
                    smpTime &= "'" & IIf(Len(GasLists(nTmp).Names) > 0, Replace(GasLists(nTmp).Names, "'", "''"), " ") & "',"
                    smpTime &= "'" & SqlText(GasLists(nTmp).FullScale) & "',"
                    smpTime &= "'" & SqlText(GasLists(nTmp).Digit) & "',"
                    smpTime &= GasLists(nTmp).Points & ",'"
                    smpTime &= IIf(Len(GasLists(nTmp).Units) > 0, Replace(GasLists(nTmp).Units, "'", "''"), " ") & "',"
                    'Gas1Enable,Gas1val,Gas1sts,"
                    smpTime &= IIf(GasLists(nTmp).Enabled, "True", "False") & ","
                    smpTime &= "'" & SqlText(GasDatasSnap(nTmp).Values) & "',"
                    smpTime &= GasDatasSnap(nTmp).Events
                    ' As in the header loop, only the last sensor closes the statement with ");".
                    smpTime &= IIf(nTmp = SensorCount - 1, ");", ",")
                Next

                'Execute InsertInto SnapShot (..) Value .....
                logOleDB.ExecuteSql(smpTime)
                ' Both rows now exist, so the cleanup marker is cleared and a later exception will
                ' not delete a complete header.
                headSeq = -1

            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed, so the caller gets no sign that the insert
            ' failed.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            ' Only a header inserted during this call is removed. A failure before the header
            ' insert, or after the snapshot insert, deletes nothing.
            If headSeq >= 0 Then
                ' The header number is passed as the value for the ? placeholder instead of being
                ' concatenated into the statement text.
                logOleDB.ExecuteSql("DELETE FROM Log_Head WHERE SeqNo = ?", headSeq)
            End If
        End Try
    End Sub

#End Region
End Class
