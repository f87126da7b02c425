' Builds the trend graph data in m_Graph by merging two time-ordered sources: gas event rows read
' through an OLE DB query into a scratch Graph, and fixed-size binary records read from a .Das log
' file. GetLogDataFile runs this merge, and both radio-button handlers call it after they change a
' unit selection and reload through getData. The handlers must set m_CurrentGraphUnitIR before the
' file is read, because the per-record unit conversion reads that field. The merged rows replace
' m_Graph's date, type, sequence, X-position and label arrays and each point's DataY, DataY_org
' and DataLo arrays, so all these arrays share one length and one index.
Option Strict Off
Option Explicit On


Imports DockingPC2.General
Imports System.IO
Imports System.Data.OleDb

Partial Public Class frmTrend
  Inherits System.Windows.Forms.Form

#Region "Declare"
#End Region

#Region "NewGetLogDataFile"
  ''' <summary>
  ''' Returns False when the .Das file is missing or nothing was merged, and True otherwise,
  ''' including after an exception that the outer Catch has logged. By the time it returns False for
  ''' a missing file, m_Graph's arrays have already been resized to the event count.
  ''' </summary>
  Private Function GetLogDataFile(ByVal fpath As String) As Boolean
    Dim fno As Integer
    Dim x As DateTime
    Dim pvalup As Short
    Dim i As Integer
    Dim old As Integer, mmm As Integer

    Dim q As Graph = New Graph   'reset all data
    Dim firstTime As Long
    Dim temp As Integer
    Dim constGax As Integer = m_Graph.PointDatas.Count
    Cursor.Current = Cursors.WaitCursor
    firstTime = 0
    mmm = 0
    Dim t As Integer
    Dim msg As String, sqlStr As String = ""
    Dim itemp As Integer = 0
    old = 0
    Dim msgOle As General.OleDbCon = Nothing
    Dim reader As System.Data.Common.DbDataReader
    Dim icounter As Integer
    Dim iNum As Integer
    Dim bIsSameTime As Boolean = False

    Try
      ' The connection is opened before any branch and released in the outer Finally, so every
      ' path, including an exception, disconnects.
      msgOle = New General.OleDbCon(g_Setting.Datalocation, "<DB_PASSWORD>", 1000, 10)
      If m_LogType = 1 Then
      ElseIf m_LogType = 0 Then

        sqlStr = ""
        ' Builds one SELECT per graph point, joined by UNION ALL, so that every row has the same
        ' shape: date, TYPE -1, SEQNO, then one column per point. Only the point's own column
        ' carries its GASnEVENT value and the rest are -1. With two points, the rows are (date,
        ' -1, seq, ev1, -1) and (date, -1, seq, -1, ev2), so column index i+3 always belongs to
        ' point i.
        For icounter = 1 To m_Graph.PointDatas.Count
          If icounter > 1 Then
            sqlStr += " UNION ALL ("
          End If
          sqlStr += "SELECT "
          sqlStr += " DATETIMES,"
          sqlStr += msgOle.Val2SqlStr(-1) & " AS TYPE ,"
          sqlStr += " SEQNO "
          For iNum = 1 To icounter - 1
            sqlStr += " ,-1"
          Next iNum
          'Get Gas Event
          sqlStr += ", GAS" & m_Graph.PointDatas(icounter - 1).SensorNo & "EVENT AS EVENT_ID"
          For iNum = icounter + 1 To m_Graph.PointDatas.Count
            sqlStr += " ,-1"
          Next iNum

          sqlStr += " FROM INTERVAL_EVENT"
          sqlStr += " WHERE RELNO = " & m_LogID
          sqlStr += " AND GAS" & m_Graph.PointDatas(icounter - 1).SensorNo & "EVENT <> " & -101
          If icounter > 1 Then
            sqlStr += ")"
          End If
        Next
        ' A single SELECT gets no ORDER BY, so its rows come back in whatever order the database
        ' returns them.
        If m_Graph.PointDatas.Count > 1 Then
          sqlStr += " ORDER BY SEQNO, TYPE"
        End If
      End If

      itemp = 0
      If sqlStr <> "" Then

        ' The scratch Graph needs one PointData per graph point before any DataY array can be
        ' grown in the read loop.
        For i = 1 To constGax
          q.PointDatas.Add(New General.Graph.PointData)
        Next i
        Dim old_X As DateTime = Now
        Dim old_Type As Short = -1
        Dim first_duplicate As Boolean = False
        reader = msgOle.SelectSql(sqlStr)
        Do While reader.Read()
          ' Arrays grow in blocks: when itemp reaches 0, DATABUFF, 2×DATABUFF and so on, each
          ' array is extended to itemp+DATABUFF+1 elements, so writes at itemp stay in range until
          ' the next block.
          If (itemp Mod DATABUFF) = 0 Then
            ReDim Preserve q.DataDate(itemp + DATABUFF)
            ReDim Preserve q.DataType(itemp + DATABUFF)
            ReDim Preserve q.DataSEQNO(itemp + DATABUFF)
            ReDim Preserve q.DataX(itemp + DATABUFF)
            ReDim Preserve q.DataXLabel(itemp + DATABUFF)
            For i = 1 To q.PointDatas.Count
                ReDim Preserve q.PointDatas(i - 1).DataY(itemp + DATABUFF)
                ReDim Preserve q.PointDatas(i - 1).DataY_org(itemp + DATABUFF)
                ReDim Preserve q.PointDatas(i - 1).DataLo(itemp + DATABUFF)
            Next i
          End If
          ' A row starts a new slot when its date or type differs from the previous row, or when
          ' its type is 0. Otherwise it is folded into slot iNum, which is the last slot written.
          If reader.GetValue(0) <> old_X Or reader.GetValue(1) <> old_Type Or reader.GetValue(1) = 0 Then
            q.DataDate(itemp) = reader.GetValue(0)
            q.DataType(itemp) = reader.GetValue(1)
            q.DataSEQNO(itemp) = reader.GetValue(2)
            q.DataXLabel(itemp) = Format(reader.GetValue(0), "HH:mm:ss")
            For i = 1 To q.PointDatas.Count
                 q.PointDatas(i - 1).DataY(itemp) = (reader.GetValue(i + 2) * m_Graph.DataMagnification)
             Next i
            iNum = itemp
            itemp += 1
          Else '兩秒相同 add 2 gas event
            bIsSameTime = False
            For i = 0 To q.PointDatas.Count - 1
              If (reader.GetValue(i + 3) <> -1) Then
                If (q.PointDatas(i).DataY(iNum) = -100) Then
                  q.PointDatas(i).DataY(iNum) = (reader.GetValue(i + 3) * m_Graph.DataMagnification)
                Else
                  bIsSameTime = True
                End If
              End If
            Next i
            If bIsSameTime Then
              q.DataDate(itemp) = reader.GetValue(0)
              q.DataType(itemp) = reader.GetValue(1)
              q.DataSEQNO(itemp) = reader.GetValue(2)
              q.DataXLabel(itemp) = Format(reader.GetValue(0), "HH:mm:ss")
              For i = 1 To q.PointDatas.Count
                q.PointDatas(i - 1).DataY(itemp) = (reader.GetValue(i + 2) * m_Graph.DataMagnification)
              Next i
              iNum = itemp
              itemp += 1
            End If
          End If
          ' Tracking uses the raw row values, so a row that was folded into an earlier slot still
          ' becomes the reference for the next comparison.
          old_X = CDate(reader.GetValue(0))
          old_Type = CShort(reader.GetValue(1))
        Loop
        reader.Close()
      End If
      temp = itemp
      mmm = 0
      old = 0
      ' On the first call both unit fields go to -173, and m_CurrentGraphUnit then ends at -174
      ' once m_first is cleared below.
      If m_first Then
        m_CurrentGraphUnit = -173
        m_CurrentGraphUnit1st = -173
        t = -173
      End If

      ' These arrays are sized to the event count here, but they are resized again without
      ' Preserve once the file's record count is known.
      If temp > 0 Then
        ReDim m_Graph.DataDate(temp - 1)
        ReDim m_Graph.DataType(temp - 1)
        ReDim m_Graph.DataSEQNO(temp - 1)
        ReDim m_Graph.DataX(temp - 1)
        ReDim m_Graph.DataXLabel(temp - 1)
        For i = 1 To m_Graph.PointDatas.Count
            ReDim Preserve m_Graph.PointDatas(i - 1).DataY(temp - 1)
            ReDim Preserve m_Graph.PointDatas(i - 1).DataY_org(temp - 1)
            ReDim Preserve m_Graph.PointDatas(i - 1).DataLo(temp - 1)
        Next i
      End If

      If m_first Then
        m_first = False
        m_CurrentGraphUnit = -174
      End If
      'end for sql mode

      If Dir(fpath) = "" Then
        msg = g_ClsAppMessage.GetMessage("Message619")
        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
      End If
      'open file
      Try
        fno = FreeFile()
        FileOpen(fno, fpath, OpenMode.Binary, OpenAccess.Read)
        ' Each record is read as a Date, six Singles and a Short, which is 8 + 6×4 + 2 = 34 bytes,
        ' so integer division by 34 gives the whole-record count. A trailing partial record is
        ' ignored.
        icounter = LOF(fno) \ 34
        i = 0

        If icounter Then
          ' Every array gets room for all events plus all file records, which is the most rows the
          ' merge can emit.
          ReDim m_Graph.DataDate(temp + icounter - 1)
          ReDim m_Graph.DataType(temp + icounter - 1)
          ReDim m_Graph.DataSEQNO(temp + icounter - 1)
          ReDim m_Graph.DataX(temp + icounter - 1)
          ReDim m_Graph.DataXLabel(temp + icounter - 1)
          For i = 1 To constGax
              ReDim m_Graph.PointDatas(i - 1).DataY(temp + icounter - 1)
              ReDim m_Graph.PointDatas(i - 1).DataY_org(temp + icounter - 1)
              ReDim m_Graph.PointDatas(i - 1).DataLo(temp + icounter - 1)
          Next i
        End If
        Dim temp3(5) As Single
        Dim temp5(5) As Single
        Dim logdata As String = ""
        Dim eventCount As Integer = 0

        Dim tempX As Integer
        Dim getFile As Boolean = True
        ' Merges the sorted events in q (index old, count temp) with the file records (one pending
        ' record held in x/temp3 while getFile is False). A record is read only after the previous
        ' one has been emitted. Each pass emits at most one event and then the pending record if
        ' it is not later than the next event.
        Do While eventCount < icounter
          If getFile Then
            FileGet(fno, x)
            For i = 0 To 5
              FileGet(fno, temp3(i))
              ' temp5 keeps the value after the 0 and -100 substitutions but before unit
              ' conversion, and ends up in DataY_org.
              temp5(i) = temp3(i)
            Next i
            FileGet(fno, pvalup)
            For i = 0 To constGax - 1
              If temp3(i) = 0 Then
                temp3(i) = -101
                temp5(i) = -101
              ElseIf temp3(i) = -100 Then
                  temp3(i) = 0
                  temp5(i) = 0
              End If
              ' Bit i of pvalup selects the conversion. With the bit set and IR unit -175, the
              ' value is divided by FACTOR and rounded to a multiple of DIGIT_H. With the bit
              ' clear and IR unit -173, it is multiplied by FACTOR and rounded to a multiple of
              ' DIGIT_L. For example, 7.3 with FACTOR 2 and DIGIT_H 0.5 gives 3.65, then 7.3
              ' steps, which CLng rounds to 7, giving 3.5.
              If m_LogModel = "GX-6000" Then
                If (pvalup And 2 ^ i) Then
                  If (m_Graph.PointDatas(i).FACTOR <> -101) Then
                    If m_Graph.PointDatas(i).UNIT_H <> m_Graph.PointDatas(i).UNIT_L Then
                      If temp3(i) <> -121 AndAlso temp3(i) <> -118 AndAlso temp3(i) <> -101 Then
                        If m_CurrentGraphUnitIR = -175 Then
                          temp3(i) = temp3(i) / m_Graph.PointDatas(i).FACTOR
                          temp3(i) = CLng(temp3(i) / m_Graph.PointDatas(i).DIGIT_H) * m_Graph.PointDatas(i).DIGIT_H
                        End If
                      End If
                    End If
                  End If
                Else
                  If (m_Graph.PointDatas(i).FACTOR <> -101) Then
                    If m_Graph.PointDatas(i).UNIT_H <> m_Graph.PointDatas(i).UNIT_L Then
                      If temp3(i) <> -121 AndAlso temp3(i) <> -118 AndAlso temp3(i) <> -101 Then
                        If m_CurrentGraphUnitIR = -173 Then
                          temp3(i) = temp3(i) * m_Graph.PointDatas(i).FACTOR
                          temp3(i) = CLng(temp3(i) / m_Graph.PointDatas(i).DIGIT_L) * m_Graph.PointDatas(i).DIGIT_L
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next i
            getFile = False
          End If

          'Compare old 2 new
          If old < temp Then
            ' An event is emitted first only when it is strictly earlier than the pending record.
            ' On equal times, the file record goes first.
            If x.CompareTo(q.DataDate(old)) > 0 Then
              'data value
              If mmm = 0 Then
                    ' X positions are OLE Automation dates (days) scaled by 10^8 and taken
                    ' relative to the first emitted row. One second is 1/86400 day, so it is about
                    ' 1157 units. CInt overflows after about 2^31/1157 ≈ 1.86 million seconds from
                    ' the first row.
                    firstTime = CLng(q.DataDate(old).ToOADate * 10 ^ 8)
                    m_Graph.DataX(mmm) = 0
              Else
                    m_Graph.DataX(mmm) = CInt(q.DataDate(old).ToOADate * 10 ^ 8 - firstTime)
              End If
              m_Graph.DataXLabel(mmm) = Format(q.DataDate(old), "HH:mm:ss")
              Me.m_Graph.DataDate(mmm) = q.DataDate(old)    '時間
              m_Graph.DataType(mmm) = q.DataType(old)
              m_Graph.DataSEQNO(mmm) = q.DataSEQNO(old)
              For i = 0 To constGax - 1
                      Select Case q.PointDatas(i).DataY(old) / m_Graph.DataMagnification
                          Case -173
                              t = -173
                          Case -174
                              t = -174
                          Case -175
                              t = -175
                      End Select
                m_Graph.PointDatas(i).DataY(mmm) = q.PointDatas(i).DataY(old)
              Next i
              old = old + 1
              mmm = mmm + 1
            End If
          End If
          ' The pending record is emitted when no events remain or when the next event is not
          ' earlier than it. It then clears getFile so that the next pass reads a new record.
          If old >= temp OrElse Not x.CompareTo(q.DataDate(old)) > 0 Then
            'data point
            If mmm = 0 Then
                 firstTime = CLng(x.ToOADate * 10 ^ 8)
                 m_Graph.DataX(mmm) = 0
            Else
                 m_Graph.DataX(mmm) = CInt(x.ToOADate * 10 ^ 8 - firstTime)
            End If
            m_Graph.DataXLabel(mmm) = Format(x, "HH:mm:ss")
            m_Graph.DataDate(mmm) = x
            m_Graph.DataType(mmm) = 0
            Dim faultcounter As Integer = 0

             For i = 0 To constGax - 1

                 ' The value is looked up by the point's SensorNo−1, while DataLo and the
                 ' conversion above use the point's list position i.
                 m_Graph.PointDatas(i).DataY(mmm) = (temp3(m_Graph.PointDatas(i).SensorNo - 1) * m_Graph.DataMagnification)
                 If temp3(m_Graph.PointDatas(i).SensorNo - 1) = -101 Then
                     faultcounter += 1
                 End If
                m_Graph.PointDatas(i).DataY_org(mmm) = temp5(m_Graph.PointDatas(i).SensorNo - 1)
              m_Graph.PointDatas(i).DataLo(mmm) = IIf((pvalup And 2 ^ i), True, False)
            Next i
            ' The row type becomes -2 only when every point's converted value is -101.
            If faultcounter = constGax Then
                 m_Graph.DataType(mmm) = -2
            End If
            getFile = True
            eventCount += 1
            mmm = mmm + 1
          End If
        Loop
        'show other data
        For tempX = old To temp - 1
          ' Events later than the last file record are appended in order after the loop.
          If mmm = 0 Then
                firstTime = CLng(q.DataDate(tempX).ToOADate * 10 ^ 8)
                m_Graph.DataX(mmm) = 0
          Else
                m_Graph.DataX(mmm) = CInt(q.DataDate(tempX).ToOADate * 10 ^ 8 - firstTime)
          End If
          m_Graph.DataXLabel(mmm) = Format(q.DataDate(tempX), "HH:mm:ss")
          m_Graph.DataDate(mmm) = q.DataDate(tempX)
          m_Graph.DataType(mmm) = q.DataType(tempX)
          m_Graph.DataSEQNO(mmm) = q.DataSEQNO(tempX)
          For i = 0 To constGax - 1
            m_Graph.PointDatas(i).DataY(mmm) = q.PointDatas(i).DataY(tempX)
          Next i
          mmm = mmm + 1
        Next tempX
      Catch ex As Exception
        g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
      Finally
        ' The file is closed even when a read fails. The inner Catch only logs the error, so the
        ' rows merged so far are kept and checked below.
        FileClose(fno)
      End Try
      ' An empty merge counts as failure, whether it comes from no events and no records or from
      ' an error on the first row.
      If mmm = 0 Then
        msg = g_ClsAppMessage.GetMessage("Message035")
        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
      End If

    Catch ex As Exception
      g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
    Finally
      If Not msgOle Is Nothing Then
        msgOle.Disconnect()
      End If
    End Try
    Return True
  End Function
#End Region
#Region "rdoCATGraph_CheckedChanged/rdoIRGraph_CheckedChanged"
  ''' <summary>
  ''' The three CAT buttons share this handler, and CheckedChanged fires for the button losing its
  ''' check as well as the one gaining it. Acting only when sender is checked means the reload runs
  ''' once per change.
  ''' </summary>
  Private Sub rdoCATGraph_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCATGraph0.CheckedChanged, rdoCATGraph1.CheckedChanged, rdoCATGraph2.CheckedChanged
    Dim path, sn As String
    sn = Me.lhdHeader.txtSerialNo.Text
    If m_DoNotExec Then Exit Sub
    If sender.Checked = True Then
      If Me.rdoCATGraph0.Checked Then
        m_CurrentGraphUnit = -173
      ElseIf Me.rdoCATGraph1.Checked Then
        m_CurrentGraphUnit = -174
      ElseIf Me.rdoCATGraph2.Checked Then
        m_CurrentGraphUnit = -175
      End If
      ' getData runs before the file merge, and GetLogDataFile then overwrites m_Graph's arrays
      ' with the merged result.
      Call Me.getData(False)

      If m_folder <> "" Then
        ' The path is built from the data location's main file name plus "_Trend", then the
        ' sanitized serial number, the folder name passed through SwitchRL, and the sanitized
        ' sample id with a .Das extension.
        path = mdlCalibrationStation.g_ClsStringHandler.GetMainFileName(mdlCalibrationStation.g_Setting.DataLocation) _
               & "_Trend\" & modTrendFile.ValideName(Trim(sn)) & "\" _
               & mdlCalibrationStation.g_ClsOther.SwitchRL(m_folder) & "\" _
                & modTrendFile.ValideName(m_LogSamID) & ".Das"
        ' The Boolean result is ignored. A missing file or an empty merge has already been shown
        ' to the user inside GetLogDataFile.
        GetLogDataFile(path)
      End If
      If m_LogType = 1 Then
        CopyLogDataFromGraphClsToListView()
        lvwLogList.EnsureVisible(361)
      End If
      picLogGraph.Refresh()
    End If
  End Sub
  ''' <summary>
  ''' This handler sets the IR unit field that GetLogDataFile's GX-6000 conversion reads, so a
  ''' change here changes how file values are scaled on the reload.
  ''' </summary>
  Private Sub rdoIRGraph_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoIRGraph0.CheckedChanged, rdoIRGraph1.CheckedChanged
    Dim path, sn As String
    sn = Me.lhdHeader.txtSerialNo.Text
    If m_DoNotExec Then Exit Sub
    If sender.Checked = True Then
      If Me.rdoIRGraph0.Checked Then
        m_CurrentGraphUnitIR = -173
      ElseIf Me.rdoIRGraph1.Checked Then
        m_CurrentGraphUnitIR = -175
      End If
      Call Me.getData(False)

      If m_folder <> "" Then
        path = mdlCalibrationStation.g_ClsStringHandler.GetMainFileName(mdlCalibrationStation.g_Setting.DataLocation) _
               & "_Trend\" & modTrendFile.ValideName(Trim(sn)) & "\" _
               & mdlCalibrationStation.g_ClsOther.SwitchRL(m_folder) & "\" _
                & modTrendFile.ValideName(m_LogSamID) & ".Das"
        GetLogDataFile(path)
      End If
      ' Unlike the CAT handler, this one refreshes the list view for every log type, and only the
      ' scrolling depends on m_LogType.
      CopyLogDataFromGraphClsToListView()
      If m_LogType = 1 Then
        lvwLogList.EnsureVisible(361)
      End If
      picLogGraph.Refresh()
    End If
  End Sub
#End Region

#Region "%%%%%%%%%%%%%%%%%%UI%%%%%%%%%%%%%%%%%%%%"
#End Region

End Class
