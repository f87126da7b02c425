Imports DockingPC2.General
Imports System.Data.OleDb

Partial Public Class frmLog
  Inherits System.Windows.Forms.Form

#Region "History"
  ''' <summary>
  ''' Deletes either the selected list record or everything under the selected tree folder, all in
  ''' one transaction. Trend files are then removed and the view is refreshed.
  ''' </summary>
  Private Sub deleteHistoryList()
    ' Code for the kind of record chosen in single-record mode. It is set from the folder caption
    ' and picks the branch of the final Select Case. It stays 0 when no caption matches, and no
    ' case handles 0.
    Dim iDelIdx As Integer
    ' Time of the selected record. It is the exact-match key in most single-record deletes and is
    ' also passed to PonPoff. The implicit conversion from the list text follows the current
    ' culture and throws if the text is not a date.
    Dim tLast As Date
    ' Header or record number of the selected row. It is concatenated unquoted into "SEQNO = n"
    ' and "RELNO = n", so it must hold a number. Non-numeric list text makes the implicit
    ' conversion throw before any SQL is built.
    Dim lSeqNo As Integer
    ' Chosen scope for folder mode, from 1 to 7. It stays 0 when the image combination matches no
    ' case, and the If/ElseIf chain below then runs no delete at all.
    Dim iDeleteLevel As Short
    ' Range bounds handed to PonPoff. Cases 8, 15 and 9 each use their own pair, the second value
    ' as the lower bound and the first as the upper. The other pairs are not read on that path.
    Dim sTimeValue2, sTimeValue3, sTimeValue4, sTimeValue5, sTimeValue6, sTimeValue7 As Date
    ' Trend file paths gathered by getTrendFolder. Every delete path calls getTrendFolder at most
    ' once, so the array only holds the files of that one header delete. When no call happens it
    ' stays Nothing and the file-removal loop is skipped.
    Dim tDelFolder() As String
    ' Event text of the selected list row. Only single-record case 3 reads it, to pick the
    ' trouble, power or alarm table.
    Dim sEvent As String
    ' Image of the selected list row. In single-record cases 2, 6 and 11 the values 24 and 27 send
    ' the delete to USB instead of the event table.
    Dim iImgIdx As Integer
    ' sStationID is read from list column 4 and only goes to PonPoff, together with sEventFrom and
    ' tLast, in cases 8, 15 and 9.
    Dim sStationID, sEventID As String
    ' Starts as Nothing so that Finally can tell whether the connection was ever created. Any
    ' exception while the selection is parsed leaves it Nothing, and Disconnect is then skipped.
    Dim oOleDbCon As OleDbCon = Nothing
    ' Text of list column 1, passed to PonPoff as the event source of the selected record.
    Dim sEventFrom As String
    ' True when the list shows individual log rows (first column caption matches String121). That
    ' means one record is deleted. False means the whole tree folder scope is deleted.
    Dim bHistory As Boolean
    Dim sSql As String = ""
    Dim sFromStmt As String
    ' Starts empty so each grouping block can tell whether it adds the first condition ("WHERE")
    ' or a later one (" AND"). It stays empty when no grouping checkbox is ticked, and the USB and
    ' header queries are then unfiltered.
    Dim sWhere As String = ""
    sFromStmt = ""
    sEventFrom = ""
    sEventID = ""
    sStationID = ""
    ' Nothing here is what the file loop after the commit tests, so paths that never call
    ' getTrendFolder remove no files.
    tDelFolder = Nothing
    sEvent = ""
    iImgIdx = 0
    ' Restored to the default cursor in Finally.
    Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

    ' Name of the selected folder. It comes from the list item or from the tree path, depending on
    ' the layout. The month-scoped levels parse a year and month out of it, so at those levels it
    ' must have that shape.
    Dim sDelName As String
    Dim sFolder As String
    Dim i As Integer
    Dim iType As Short 'for tree selectednode , processing level
    Dim sf As String
    Dim bUserID As Boolean
    Dim sUserIDTxt As String
    Dim sSeqFrom As String
    ' Reader over the SEQNO query. It is closed before any delete runs on the same connection.
    Dim dReader As System.Data.Common.DbDataReader
    Dim sValue As String
    ' Event type for levels 5 and 7. It comes from the tree node at level 5 and from the list item
    ' at level 7.
    Dim iNodeType As Short
    Dim iDel As Integer
    ' Index of the path segment in the current node level during re-selection. A negative value
    ' ends the walk.
    Dim iIdx As Integer
    ' Node collection being searched. It starts at the tree roots and moves one level down per
    ' matched segment.
    Dim tNodes As TreeNodeCollection
    Dim sNodeName As String
    ' Everything after the wait cursor is inside Try, so the Finally block restores the cursor and
    ' disconnects even when parsing or SQL throws.
    Try
      'Check whether user is delete from Log File
      If lvwHistory.Columns(0).Text = g_ClsAppMessage.GetMessage("String121") Then
        'Get history values from selected item
        lSeqNo = lvwHistory.Items(m_lastSelectedIndex).SubItems(LVM_HISTORY_ID_COL).Text
        ' Record keys are read from fixed list columns; tLast and lSeqNo are converted implicitly
        ' from the displayed text.
        sEventFrom = lvwHistory.Items(m_lastSelectedIndex).SubItems(1).Text
        ' Station of the selected record, used only as an argument to PonPoff.
        sStationID = lvwHistory.Items(m_lastSelectedIndex).SubItems(4).Text
        sEventID = lvwHistory.Items(m_lastSelectedIndex).SubItems(LVM_HISTORY_LOGNO_COL).Text
        ' Displayed time of the record. Single-record deletes match it to the second against
        ' DATES, CAL_DATE_PC, DATE_PC or CHANGE_DATE, and it is also passed to PonPoff.
        tLast = lvwHistory.Items(m_lastSelectedIndex).SubItems(5).Text
        ' Event description. Case 3 searches it for "Fail" and "POWER" to decide which event table
        ' holds the row.
        sEvent = lvwHistory.Items(m_lastSelectedIndex).SubItems(8).Text
        ' The list image decides whether cases 2, 6 and 11 delete from USB or from the event
        ' table.
        iImgIdx = lvwHistory.Items(m_lastSelectedIndex).ImageIndex
        bHistory = True
      Else
        ' Folder mode: the delete scope is built from the tree path, the grouping checkboxes and
        ' the image indices, not from one record's keys.
        bHistory = False
      End If

      ' FullPath joins node texts with the tree's path separator, and every split below looks for
      ' a backslash. A node text that itself contains a backslash would shift every segment after
      ' it.
      sf = tvwHistory.SelectedNode.FullPath
      ' sf is consumed segment by segment while the WHERE clause is built, so this untouched copy
      ' of the full tree path is what the tree is re-walked with after the refresh.
      sFolder = sf
      ' Kept because the level choice, level 3 and level 5 all read the node's image after sf has
      ' been cut down.
      Dim selNode As System.Windows.Forms.TreeNode = tvwHistory.SelectedNode
      ' A list item must be selected in both modes; m_lastSelectedIndex is used here even when
      ' deleting a tree folder.
      iType = lvwHistory.Items(m_lastSelectedIndex).ImageIndex
      sDelName = ""
      ' Folder mode only: derive the folder name, the delete level and the WHERE clause.
      ' Single-record mode instead maps the parent folder caption to iDelIdx.
      If Not bHistory Then
        ' The two layouts put the folder name in different places. By type, it is the list item or
        ' the last path segment. Otherwise it is the parent path of the selected node.
        If rdbType.Checked = True Then
          If iType = 2 Then
            ' A list item with image 2 is a station entry, so its own text is the name to delete.
            sDelName = lvwHistory.Items(m_lastSelectedIndex).Text
          Else
            ' For "A\B\C" this gives "C". With no backslash, InStrRev returns 0 and the whole path
            ' is kept.
            sDelName = Mid(sf, InStrRev(sf, "\", -1, CompareMethod.Binary) + 1)
          End If
        Else
          ' Without a backslash the node is a root, so the whole path is the name.
          If InStr(sf, "\") > 0 Then
            ' For "A\B\C" this gives "A\B", everything before the last backslash.
            sDelName = Mid(sf, 1, InStrRev(sf, "\", -1, CompareMethod.Binary) - 1)
          Else
            ' Root node: the path is a single segment and is used as is.
            sDelName = sf
          End If
        End If
        ' The delete level comes from the selected list item's image (iType) and the tree node's
        ' image. 1 covers a whole group under sWhere. 2 is one event type under sWhere. 3 is one
        ' event type in one month under sWhere. 4 is one event type with no filter. 5 and 7 are
        ' one event type in one month with no filter. 6 is every type in one month. Any other
        ' combination leaves the level at 0, so no branch below deletes anything, but the commit
        ' and refresh still run.
        Select Case iType
          ' A group node selected in the list: the whole group matching sWhere is deleted, across
          ' every table, at level 1.
          Case 0, 1, 21, 25
            iDeleteLevel = 1
          ' Station item: the level depends on the tree node's image. Only event-type images pick
          ' a level here. A node with a parent gives month level 3, a root gives level 5. Any
          ' other image leaves the level at 0.
          Case 2    'Station ID
            If selNode Is Nothing Then
              ' With no tree node, every type in the month named by sDelName is deleted.
              iDeleteLevel = 6
            Else
              Select Case selNode.ImageIndex
                Case 3, 4, 5, 6, 7, 12, 14, 16, 18, 20, 23, 28
                  Dim tnTmp As TreeNode = selNode.Parent
                  If tnTmp Is Nothing Then
                    iDeleteLevel = 5
                  Else
                    iDeleteLevel = 3
                  End If
              End Select
            End If

          ' An event-type item: under a group node (image 0, 1, 21 or 25) it is level 2. Under a
          ' station node (image 2) it is level 7. For example, list image 4 with tree image 0
          ' gives level 2.
          Case 3, 4, 5, 6, 7, 12, 14, 16, 18, 20, 23, 28
            If selNode Is Nothing Then
              ' No tree node: the type is deleted across all data at level 4, ignoring sWhere.
              iDeleteLevel = 4
            Else
              Select Case selNode.ImageIndex
                Case 0, 1, 21, 25
                  iDeleteLevel = 2
                Case 2
                  iDeleteLevel = 7
              End Select
            End If
        End Select

        ' Starts True. Only the station block clears it, when it had to take the station from the
        ' list item.
        bUserID = True

        'Generate the where clause
        If chkSerialNo.Checked Then
          ' Each ticked grouping checkbox consumes the next path segment in the fixed order
          ' serial, station, user. Ticking a different set changes which segment maps to which
          ' column.
          sWhere = "WHERE"
          ' More segments follow, so only the first one is used for SERIALNO and the rest is
          ' passed on.
          If InStr(sf, "\") > 0 Then
            ' With sf = "A\B\C", this matches SERIALNO = 'A' and leaves sf = "B\C". Single quotes
            ' are doubled so the value stays one SQL literal.
            sWhere = sWhere & " SERIALNO = '" & sf.Substring(0, InStr(sf, "\") - 1).Replace("'", "''") & "'"
            ' Mid is 1-based, so starting one past the backslash drops the first segment and its
            ' separator. For example, "A\B\C" becomes "B\C".
            sf = Mid(sf, InStr(sf, "\") + 1)
          Else
            ' Last remaining segment: it is used whole and sf is emptied, so any later filter
            ' falls back to the list item's text.
            sWhere = sWhere & " SERIALNO = '" & sf.Replace("'", "''") & "'"
            sf = ""
          End If
        End If

        If chkStationID.Checked Then
          ' The station test is the first condition when serial grouping is off.
          If sWhere = "" Then
            sWhere = "WHERE"
          Else
            sWhere = sWhere & " AND"
          End If
          ' Same first-segment rule as the serial block, applied to what the serial block left in
          ' sf.
          If InStr(sf, "\") > 0 Then
            sWhere = sWhere & " STATIONID = '" & sf.Substring(0, InStr(sf, "\") - 1).Replace("'", "''") & "'"
            sf = Mid(sf, InStr(sf, "\") + 1)
          Else
            If sf = "" Then
              ' When the path is used up, the station ID is the text of the selected list item.
              sWhere = sWhere & " STATIONID = '" & lvwHistory.Items(m_lastSelectedIndex).Text.Replace("'", "''") & "'"
              ' The station came from the list item because the path was used up, so there is no
              ' path segment left to give a user ID, and the user filter is skipped.
              bUserID = False
            Else
              ' A single segment remains, so it is the station and the path is now used up.
              sWhere = sWhere & " STATIONID = '" & sf.Replace("'", "''") & "'"
              sf = ""
            End If
          End If
        End If

        ' Runs only when the station block did not already fall back to the list item. Otherwise
        ' one list text would fill both the station and user filters.
        If chkUserID.Checked And bUserID Then
          ' With serial and station grouping both off, the user test starts the clause.
          If sWhere = "" Then
            sWhere = "WHERE"
          Else
            sWhere = sWhere & " AND"
          End If
          ' Same consumption rule: the first remaining segment is the user, and the rest stays in
          ' sf.
          If InStr(sf, "\") > 0 Then
            sWhere = sWhere & " USERID = '" & sf.Substring(0, InStr(sf, "\") - 1).Replace("'", "''") & "'"
            sf = Mid(sf, InStr(sf, "\") + 1)
          Else
            If sf = "" Then
              ' As with the station, a used-up path takes the user ID from the selected list
              ' item's text.
              sWhere = sWhere & " USERID = '" & lvwHistory.Items(m_lastSelectedIndex).Text.Replace("'", "''") & "'"
            Else
              ' The last segment is the user; emptying sf marks the path as fully used.
              sWhere = sWhere & " USERID = '" & sf.Replace("'", "''") & "'"
              sf = ""
            End If
          End If
        End If

      Else
        'Check Event From type
        If rdbType.Checked = True Then
          ' For "A\B\C" these two steps give "B", the second-to-last segment. At least one
          ' backslash is required, because with none the Substring length is -1 and it throws.
          sUserIDTxt = sf.Substring(0, InStrRev(sf, "\", -1, CompareMethod.Binary) - 1) 'Get Folder name
          sUserIDTxt = Mid(sUserIDTxt, InStrRev(sUserIDTxt, "\", -1, CompareMethod.Binary) + 1) 'Get the event from
        Else
          ' For "A\B\C", InStrRev gives the 1-based position 4, which as a 0-based start yields
          ' "C". With no backslash, the whole path is used.
          sUserIDTxt = sf.Substring(InStrRev(sf, "\", -1, CompareMethod.Binary)) 'Get the event from
        End If

        ' The folder name is compared with localized captions, so the match depends on the current
        ' message set. If no caption matches, iDelIdx stays 0 and the single-record branch deletes
        ' nothing.
        Select Case sUserIDTxt
          ' Each caption maps to a fixed iDelIdx code, and that code picks the single-record
          ' branch. Two captions that resolve to the same text would always take the earlier case.
          Case g_ClsAppMessage.GetMessage("String061")
            iDelIdx = 4
          Case g_ClsAppMessage.GetMessage("String062")
            iDelIdx = 1
          Case g_ClsAppMessage.GetMessage("String063")
            iDelIdx = 2
          Case g_ClsAppMessage.GetMessage("String064")
            iDelIdx = 6
          Case g_ClsAppMessage.GetMessage("String065")
            iDelIdx = 3
          Case g_ClsAppMessage.GetMessage("String066")
            iDelIdx = 5
          Case g_ClsAppMessage.GetMessage("String069")
            iDelIdx = 7
          Case g_ClsAppMessage.GetMessage("String070")
            iDelIdx = 8
          Case g_ClsAppMessage.GetMessage("String080")
            iDelIdx = 9
          Case g_ClsAppMessage.GetMessage("String233")
            iDelIdx = 10
          Case g_ClsAppMessage.GetMessage("String234")
            iDelIdx = 11
          Case g_ClsAppMessage.GetMessage("String238")
            iDelIdx = 15
        End Select
      End If
      ' The connection is opened only after all parsing of the selection, so a parse failure never
      ' reaches the database.
      oOleDbCon = New OleDbCon(g_Setting.DataLocation, "<DB_PASSWORD>", 1000, 10)
      ' Every delete below runs inside this one transaction. Nothing is committed until
      ' CommitTrans, so an exception part way leaves the commit unreached.
      oOleDbCon.BeginTrans()

      If Not bHistory Then
        sSeqFrom = ""
        ' With no grouping checkbox ticked there is no header filter, so sSeqFrom stays empty and
        ' every branch guarded by it skips its RELNO deletes.
        If sWhere <> "" Then
          sFromStmt = "SELECT DISTINCT SERIALNO FROM LOG_HEAD " & sWhere
          ' Collects every matching header SEQNO into a comma list such as "12,15,40"; child
          ' tables below are matched on RELNO against this list, so it must be read before
          ' LOG_HEAD rows are deleted.
          sSql = "SELECT DISTINCT SEQNO FROM LOG_HEAD " & sWhere
          ' SEQNO values of every header that passes the serial, station and user filter. Every
          ' child table in the branches below is joined to them through RELNO.
          dReader = oOleDbCon.SelectSql(sSql)
          sValue = ""
          Do While dReader.Read()
            ' sValue is empty on the first row and a comma after it, so the list never starts with
            ' a separator. The values are joined raw, so they must be numeric to form a valid IN
            ' list.
            sSeqFrom &= sValue & dReader.GetValue(0)
            sValue = ","
          Loop
          ' Closed before the deletes run, so the connection is free for the ExecuteSql calls that
          ' follow.
          dReader.Close()
        End If

        ' Level 1 removes the whole group: matching headers, every child table keyed by RELNO, and
        ' the matching USB rows.
        If iDeleteLevel = 1 Then
          ' An empty list would produce "IN ()", so the child-table deletes are skipped when no
          ' header matched.
          If sSeqFrom <> "" Then
            ' Headers go first. The child deletes after it use the saved SEQNO list and never read
            ' LOG_HEAD, so they still find their rows.
            sSql = "DELETE"
            sSql = sSql & " FROM LOG_HEAD"
            sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ")"
            ' getTrendFolder gets the same DELETE statement before it runs, while the matching
            ' LOG_HEAD rows still exist; keep every such call ahead of its ExecuteSql.
            getTrendFolder(oOleDbCon, sSql, tDelFolder)
            oOleDbCon.ExecuteSql(sSql)
            ' Each child table below is cleared with the same RELNO list. Together they cover
            ' every record type attached to the deleted headers.
            sSql = "DELETE"
            sSql = sSql & " FROM INTERVAL_EVENT"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM INTERVAL_DATA"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM ALARM_DATA"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM CHISTORY"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM BUMP"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM ALARM_EVENT"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM TROUBLE_EVENT"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM POWER_EVENT"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM SNAPSHOT"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM LEAK"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM SETTING_EVENT"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM ALARM_CHECK"
            sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
            oOleDbCon.ExecuteSql(sSql)
          End If
          ' This USB delete is outside the sSeqFrom guard, so it runs even when no header matched.
          sSql = "DELETE"
          sSql = sSql & " FROM USB "
          ' The USB table is filtered with the same sWhere text, so it needs the SERIALNO,
          ' STATIONID and USERID columns. With no grouping checkbox ticked, sWhere is empty and
          ' every USB row is deleted.
          sSql = sSql & sWhere
          oOleDbCon.ExecuteSql(sSql)

        ElseIf iDeleteLevel = 2 Then
          ' Level 2 takes the event type from the list item's image, and within each case it
          ' limits deletes to the group's SEQNO list.
          Select Case iType
            Case 4 'Alarm Event
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM LOG_HEAD"
                ' The NAMES prefix narrows the group's headers to alarm records. Alarm headers
                ' take no child-table delete at this level.
                sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'AL%'"
                getTrendFolder(oOleDbCon, sSql, tDelFolder)
                oOleDbCon.ExecuteSql(sSql)
              End If

            Case 3 'Interval Event
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM LOG_HEAD"
                ' Interval headers are removed by prefix, then every INTERVAL_EVENT row tied to
                ' any header of the group, whatever its type.
                sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'IV%'"
                getTrendFolder(oOleDbCon, sSql, tDelFolder)
                oOleDbCon.ExecuteSql(sSql)
                sSql = "DELETE"
                sSql = sSql & " FROM INTERVAL_EVENT"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
              End If

            ' Calibration has no header delete here. CHISTORY rows of the group go through RELNO,
            ' and the group's USB calibration rows go through the sWhere text.
            Case 5 'Calibration
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM CHISTORY"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
              End If
              sSql = "DELETE"
              sSql = sSql & " FROM USB "
              sSql = sSql & sWhere
              ' Appending " AND ..." relies on sWhere already starting with WHERE, that is, on at
              ' least one grouping checkbox being ticked.
              sSql = sSql & " AND ITEM = 'CALIBRATION'"
              oOleDbCon.ExecuteSql(sSql)

            Case 6 'Bump Test
              ' Bump rows of the group go via RELNO, and USB bump rows via sWhere with the ITEM
              ' tag, as for calibration.
              If sSeqFrom <> "" Then
                'Delete Value from Bump Table
                sSql = "DELETE"
                sSql = sSql & " FROM BUMP"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
              End If
              'Delete value from USB table
              sSql = "DELETE"
              sSql = sSql & " FROM USB "
              sSql = sSql & sWhere
              sSql = sSql & " AND ITEM = 'BUMP TEST'"
              oOleDbCon.ExecuteSql(sSql)

            Case 7 'Trouble Event
              ' Trouble covers three tables: alarm, trouble and power events, all keyed by the
              ' group's RELNO list.
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM ALARM_EVENT"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
                sSql = "DELETE"
                sSql = sSql & " FROM TROUBLE_EVENT"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
                sSql = "DELETE"
                sSql = sSql & " FROM POWER_EVENT"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
              End If

            Case 16 'SnapShot
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM LOG_HEAD"
                sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'SS%'"
                getTrendFolder(oOleDbCon, sSql, tDelFolder)
                oOleDbCon.ExecuteSql(sSql)
                ' This table is keyed by the SEQNO list gathered before any delete, so unlike the
                ' all-records branch it can safely follow the LOG_HEAD delete.
                sSql = "DELETE"
                sSql = sSql & " FROM SNAPSHOT"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                ' Rows whose RELNO belongs to a benzene header are kept, because that header is
                ' not being deleted.
                sSql = sSql & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'BNZ%')"
                oOleDbCon.ExecuteSql(sSql)
              End If

            Case 28 'BenZene
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM LOG_HEAD"
                ' Benzene headers are found by their "BNZ" prefix, and the snapshot rows of
                ' snapshot headers are spared the same way.
                sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'BNZ%'"
                getTrendFolder(oOleDbCon, sSql, tDelFolder)
                oOleDbCon.ExecuteSql(sSql)
                sSql = "DELETE"
                sSql = sSql & " FROM SNAPSHOT"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                sSql = sSql & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'SS%')"
                oOleDbCon.ExecuteSql(sSql)
              End If

            Case 18 'Leak Test
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM LOG_HEAD"
                ' Leak headers are removed by prefix, then every LEAK row tied to the group.
                sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'LK%'"
                getTrendFolder(oOleDbCon, sSql, tDelFolder)
                oOleDbCon.ExecuteSql(sSql)
                sSql = "DELETE"
                sSql = sSql & " FROM LEAK"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
              End If

            Case 20 'User Setting
              ' User settings have no header delete, only SETTING_EVENT rows through RELNO.
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM SETTING_EVENT"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
              End If

            Case 23 'Alarm Check
              ' Alarm-check rows are removed through RELNO, and USB rows tagged ALARM CHECK
              ' through sWhere.
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM ALARM_CHECK"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                oOleDbCon.ExecuteSql(sSql)
              End If
              sSql = "DELETE"
              sSql = sSql & " FROM USB "
              sSql = sSql & sWhere
              sSql = sSql & " AND ITEM = 'ALARM CHECK'"
              oOleDbCon.ExecuteSql(sSql)
          End Select

        ElseIf iDeleteLevel = 3 Then   'Month
          ' This level takes the event type from the tree node's image, not from the list item.
          Select Case selNode.ImageIndex
            Case 4 'Alarm Event
              ' Level 3 combines three limits: the group's SEQNO list, the type prefix and the
              ' calendar month parsed from sDelName.
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'AL%'"
              ' The month comes from sDelName: characters 0–3 are the year and 5–6 the month. Any
              ' other shape makes CInt throw. The range runs from the first of that month
              ' (inclusive) to the first of the next (exclusive). AddMonths rolls December into
              ' January of the next year. Format "s" with Substring(0, 10) keeps only the
              ' yyyy-MM-dd part inside the # delimiters.
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

            Case 3 'Interval Event
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'IV%'"
              ' Interval headers are limited by DATES on LOG_HEAD, while INTERVAL_EVENT below is
              ' limited by its BASEDATE column.
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

              sSql = "DELETE"
              sSql = sSql & " FROM INTERVAL_EVENT"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ") "
              ' BASEDATE is the month column for interval rows at this level. The level-5 and
              ' level-6 interval deletes use DATES instead.
              sSql = sSql & " AND BASEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND BASEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 5 'Calibration
              ' CHISTORY is cleared in two passes with the same month bounds. Each pass compares a
              ' different date column, depending on CAL_DATE_PC.
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM CHISTORY"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                ' The pair of CHISTORY deletes splits rows on CAL_DATE_PC: rows holding the fixed
                ' literal are matched by DATES, all others by CAL_DATE_PC. The = and <> make the
                ' two sets disjoint, so each row is judged by exactly one date column.
                sSql = sSql & " AND CAL_DATE_PC = #12/31/1899#"
                oOleDbCon.ExecuteSql(sSql)
                sSql = "DELETE"
                sSql = sSql & " FROM CHISTORY"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                sSql = sSql & " AND CAL_DATE_PC >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sSql = sSql & " AND CAL_DATE_PC <> #12/31/1899#"
                oOleDbCon.ExecuteSql(sSql)
              End If
              ' USB calibration rows of the group are limited to the month by TIMEDATE.
              sSql = "DELETE"
              sSql = sSql & " FROM USB "
              sSql = sSql & sWhere
              sSql = sSql & " AND ITEM ='CALIBRATION'"
              sSql = sSql & " AND TIMEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 6 'Bump Test
              ' Bump rows take the same two-pass date split as calibration, with DATE_PC in place
              ' of CAL_DATE_PC.
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM BUMP"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                ' Same split as for CHISTORY, using DATE_PC: the fixed literal selects DATES, any
                ' other value is matched on DATE_PC itself.
                sSql = sSql & " AND DATE_PC = #12/31/1899#"
                oOleDbCon.ExecuteSql(sSql)
                sSql = "DELETE"
                sSql = sSql & " FROM BUMP"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                sSql = sSql & " AND DATE_PC >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                sSql = sSql & " AND DATE_PC <> #12/31/1899#"
                oOleDbCon.ExecuteSql(sSql)
              End If
              ' USB bump-test rows of the group are limited by TIMEDATE to the month.
              sSql = "DELETE"
              sSql = sSql & " FROM USB "
              sSql = sSql & sWhere
              sSql = sSql & " AND ITEM ='BUMP TEST'"
              sSql = sSql & " AND TIMEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 7 'Trouble Event
              ' The three trouble-related tables are each limited by their own DATES column to the
              ' month, within the group's RELNO list.
              sSql = "DELETE"
              sSql = sSql & " FROM ALARM_EVENT"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM TROUBLE_EVENT"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM POWER_EVENT"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 16  'SnapShot
              ' Snapshot headers in the month go first, then snapshot rows in the month. Rows tied
              ' to benzene headers are kept.
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'SS%'"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM SNAPSHOT"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ") "
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'BNZ%')"
              oOleDbCon.ExecuteSql(sSql)

            Case 28  'BenZene
              ' Benzene mirror of the snapshot case: prefix BNZ, with rows tied to snapshot
              ' headers kept.
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'BNZ%'"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM SNAPSHOT"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ") "
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'SS%')"
              oOleDbCon.ExecuteSql(sSql)

            Case 18 'Leak Test
              ' Leak headers and LEAK rows of the group are each limited by DATES to the month.
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE SEQNO IN (" & sSeqFrom & ") AND [NAMES] LIKE 'LK%'"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM LEAK"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ") "
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 20 'User Setting
              ' Setting rows use CHANGE_DATE as their month column.
              sSql = "DELETE"
              sSql = sSql & " FROM SETTING_EVENT"
              sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
              sSql = sSql & " AND CHANGE_DATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CHANGE_DATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 23 'Alarm Check
              ' Alarm-check rows in the month via RELNO and DATES, then USB rows tagged ALARM
              ' CHECK in the month via sWhere and TIMEDATE.
              If sSeqFrom <> "" Then
                sSql = "DELETE"
                sSql = sSql & " FROM ALARM_CHECK"
                sSql = sSql & " WHERE RELNO IN (" & sSeqFrom & ")"
                sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                oOleDbCon.ExecuteSql(sSql)
              End If
              sSql = "DELETE"
              sSql = sSql & " FROM USB "
              sSql = sSql & sWhere
              sSql = sSql & " AND ITEM ='ALARM CHECK'"
              sSql = sSql & " AND TIMEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

          End Select

        ElseIf iDeleteLevel = 4 Then
          ' Level 4 ignores sWhere and sSeqFrom. Header deletes filter only by NAMES prefix, and
          ' child tables without a WHERE lose every row.
          Select Case iType
            Case 4 'Alarm Event
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              ' Every alarm header in the database is removed, with no grouping or month limit.
              sSql = sSql & " WHERE [NAMES] LIKE 'AL%'"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

            Case 3 'Interval Event
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'IV%'"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)
              ' No WHERE clause: every INTERVAL_EVENT row is deleted, including rows under headers
              ' of other types.
              sSql = "DELETE"
              sSql = sSql & " FROM INTERVAL_EVENT"
              oOleDbCon.ExecuteSql(sSql)

            Case 5 'Calibration
              ' Every CHISTORY row goes, then every USB row tagged CALIBRATION.
              sSql = "DELETE"
              sSql = sSql & " FROM CHISTORY"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM USB WHERE ITEM = 'CALIBRATION'"
              oOleDbCon.ExecuteSql(sSql)

            Case 6 'Bump Test
              ' Every BUMP row goes, then every USB row tagged BUMP TEST.
              sSql = "DELETE"
              sSql = sSql & " FROM BUMP"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM USB WHERE ITEM = 'BUMP TEST'"
              oOleDbCon.ExecuteSql(sSql)

            Case 7 'Trouble Event
              ' All three event tables are emptied in full.
              sSql = "DELETE"
              sSql = sSql & " FROM ALARM_EVENT"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM TROUBLE_EVENT"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM POWER_EVENT"
              oOleDbCon.ExecuteSql(sSql)

            Case 16 'SnapShot
              ' SNAPSHOT rows are found through a subquery on LOG_HEAD, so they must be deleted
              ' before the matching LOG_HEAD rows; reversed, the subquery would find no headers
              ' and the snapshots would stay.
              sSql = "DELETE"
              sSql = sSql & " FROM SNAPSHOT"
              sSql = sSql & " WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'SS%')"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'SS%'"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

            Case 28 'BenZene
              ' Same order as snapshots, for the same reason: the SNAPSHOT subquery needs the
              ' benzene headers to still exist.
              sSql = "DELETE"
              sSql = sSql & " FROM SNAPSHOT"
              sSql = sSql & " WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'BNZ%')"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'BNZ%'"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

            Case 18 'Leak Test
              ' Every leak header is removed, then the whole LEAK table.
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'LK%'"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM LEAK"
              oOleDbCon.ExecuteSql(sSql)

            Case 20 'User Setting
              ' The whole SETTING_EVENT table is emptied.
              sSql = "DELETE"
              sSql = sSql & " FROM SETTING_EVENT"
              oOleDbCon.ExecuteSql(sSql)

            Case 23 'Alarm Check
              ' The whole ALARM_CHECK table is emptied, then USB rows tagged ALARM CHECK.
              sSql = "DELETE"
              sSql = sSql & " FROM ALARM_CHECK"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM USB WHERE ITEM = 'ALARM CHECK'"
              oOleDbCon.ExecuteSql(sSql)
          End Select

        ElseIf iDeleteLevel = 5 Or iDeleteLevel = 7 Then
          ' Level 5 takes the event type from the selected tree node, and level 7 from the
          ' selected list item. Either way, no serial, station or user filter applies.
          If iDeleteLevel = 5 Then
            ' The tree node's image names the type, because at level 5 the list item is a station.
            iNodeType = selNode.ImageIndex
          Else
            iNodeType = iType
          End If
          ' Every case below limits by month only. For month 12, AddMonths(1) gives an upper bound
          ' of the first of January of the following year.
          Select Case iNodeType
            Case 4 'Alarm Event
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'AL%'"
              ' Alarm headers of every serial, station and user in the month are removed.
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

            Case 3 'Interval Event
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'IV%'"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)
              ' INTERVAL_EVENT is limited here by DATES, not by the BASEDATE used at level 3.
              sSql = "DELETE"
              sSql = sSql & " FROM INTERVAL_EVENT"
              sSql = sSql & " WHERE "
              sSql = sSql & " DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 5 'Calibration
              ' Same two-pass CHISTORY split as level 3, without the RELNO limit.
              sSql = "DELETE"
              sSql = sSql & " FROM CHISTORY"
              sSql = sSql & " WHERE "
              sSql = sSql & " DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND CAL_DATE_PC = #12/31/1899#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM CHISTORY"
              sSql = sSql & " WHERE "
              sSql = sSql & " CAL_DATE_PC >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND CAL_DATE_PC <> #12/31/1899#"
              oOleDbCon.ExecuteSql(sSql)
              ' USB calibration rows of the month, with no grouping filter.
              sSql = "DELETE"
              sSql = sSql & " FROM USB"
              sSql = sSql & " WHERE "
              sSql = sSql & " TIMEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND ITEM ='CALIBRATION'"
              oOleDbCon.ExecuteSql(sSql)

            Case 6 'Bump Test
              ' BUMP rows of the month in two passes, split on DATE_PC being the fixed literal.
              sSql = "DELETE"
              sSql = sSql & " FROM BUMP"
              sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND DATE_PC = #12/31/1899#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM BUMP"
              sSql = sSql & " WHERE DATE_PC >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND DATE_PC <> #12/31/1899#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM USB"
              sSql = sSql & " WHERE "
              sSql = sSql & " TIMEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND ITEM ='BUMP TEST'"
              oOleDbCon.ExecuteSql(sSql)

            Case 7 'Trouble Event
              ' All three trouble-related tables are limited to the month only.
              sSql = "DELETE"
              sSql = sSql & " FROM ALARM_EVENT"
              sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM TROUBLE_EVENT"
              sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM POWER_EVENT"
              sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 16 'SnapShot
              ' The snapshot rows come first, because the subquery picks them through snapshot
              ' headers that the next statement deletes.
              sSql = "DELETE"
              sSql = sSql & " FROM SNAPSHOT"
              sSql = sSql & " WHERE "
              sSql = sSql & " DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'SS%')"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'SS%'"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

            Case 28 'BenZene
              ' The benzene snapshot rows come first for the same subquery reason.
              sSql = "DELETE"
              sSql = sSql & " FROM SNAPSHOT"
              sSql = sSql & " WHERE "
              sSql = sSql & " DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'BNZ%')"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'BNZ%'"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)

            Case 18 'Leak Test
              ' Leak headers of the month, then LEAK rows of the month by DATES.
              sSql = "DELETE"
              sSql = sSql & " FROM LOG_HEAD"
              sSql = sSql & " WHERE [NAMES] LIKE 'LK%'"
              sSql = sSql & " AND DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              getTrendFolder(oOleDbCon, sSql, tDelFolder)
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM LEAK"
              sSql = sSql & " WHERE "
              sSql = sSql & " DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 20 'User Setting
              ' Settings changed in the month, selected by CHANGE_DATE.
              sSql = "DELETE"
              sSql = sSql & " FROM SETTING_EVENT"
              sSql = sSql & " WHERE CHANGE_DATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CHANGE_DATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)

            Case 23 'Alarm Check
              ' Alarm-check rows of the month, then USB rows tagged ALARM CHECK in the month.
              sSql = "DELETE"
              sSql = sSql & " FROM ALARM_CHECK"
              sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              oOleDbCon.ExecuteSql(sSql)
              sSql = "DELETE"
              sSql = sSql & " FROM USB"
              sSql = sSql & " WHERE "
              sSql = sSql & " TIMEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
              sSql = sSql & " AND ITEM ='ALARM CHECK'"
              oOleDbCon.ExecuteSql(sSql)
          End Select

        ElseIf iDeleteLevel = 6 Then
          ' Every table is purged for the month with no serial, station or user filter, and no
          ' ITEM filter on USB.
          sSql = "DELETE"
          ' Every header in the month is removed, of every type, and getTrendFolder collects the
          ' trend files of all of them.
          sSql = sSql & " FROM LOG_HEAD"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          getTrendFolder(oOleDbCon, sSql, tDelFolder)
          oOleDbCon.ExecuteSql(sSql)

          'Interval
          sSql = "DELETE"
          sSql = sSql & " FROM INTERVAL_EVENT"
          ' Interval rows are limited here by DATES.
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)

          'Cal
          sSql = "DELETE"
          ' Same two-pass CHISTORY split on CAL_DATE_PC, over the whole database for the month.
          sSql = sSql & " FROM CHISTORY"
          sSql = sSql & " WHERE "
          sSql = sSql & " DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          sSql = sSql & " AND CAL_DATE_PC = #12/31/1899#"
          oOleDbCon.ExecuteSql(sSql)
          sSql = "DELETE"
          sSql = sSql & " FROM CHISTORY"
          sSql = sSql & " WHERE "
          sSql = sSql & " CAL_DATE_PC >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          sSql = sSql & " AND CAL_DATE_PC <> #12/31/1899#"
          oOleDbCon.ExecuteSql(sSql)

          'Bump
          sSql = "DELETE"
          ' BUMP uses the same split on DATE_PC.
          sSql = sSql & " FROM BUMP"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          sSql = sSql & " AND DATE_PC = #12/31/1899#"
          oOleDbCon.ExecuteSql(sSql)
          sSql = "DELETE"
          sSql = sSql & " FROM BUMP"
          sSql = sSql & " WHERE DATE_PC >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          sSql = sSql & " AND DATE_PC <> #12/31/1899#"
          oOleDbCon.ExecuteSql(sSql)

          'Alarm
          sSql = "DELETE"
          sSql = sSql & " FROM ALARM_EVENT"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)
          sSql = "DELETE"
          sSql = sSql & " FROM TROUBLE_EVENT"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)
          sSql = "DELETE"
          sSql = sSql & " FROM POWER_EVENT"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)

          'SnapShot
          sSql = "DELETE"
          ' No NAMES subquery here: every snapshot row in the month goes, whether it belongs to a
          ' snapshot or a benzene header.
          sSql = sSql & " FROM SNAPSHOT"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)

          'Leak
          sSql = "DELETE"
          ' LEAK rows of the month, with no link to headers.
          sSql = sSql & " FROM LEAK"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)

          'User Setting
          sSql = "DELETE"
          ' Settings changed in the month.
          sSql = sSql & " FROM SETTING_EVENT"
          sSql = sSql & " WHERE CHANGE_DATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND CHANGE_DATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)

          'Alarm Check
          sSql = "DELETE"
          ' Alarm-check rows of the month, then the USB rows of the month below.
          sSql = sSql & " FROM ALARM_CHECK"
          sSql = sSql & " WHERE DATES >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          oOleDbCon.ExecuteSql(sSql)
          sSql = "DELETE"
          sSql = sSql & " FROM USB"
          sSql = sSql & " WHERE "
          sSql = sSql & " TIMEDATE >= #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(CInt(sDelName.Substring(0, 4)), CInt(sDelName.Substring(5, 2)), 1).AddMonths(1), "s").Substring(0, 10) & "#"
          ' Unlike the per-type branches, this USB delete has no ITEM condition and removes every
          ' item type in the month.
          oOleDbCon.ExecuteSql(sSql)
        End If

      Else

        ' Single-record mode. The header number and listed time identify one row, and iDelIdx, set
        ' from the folder caption, picks its table.
        Select Case iDelIdx
          Case 1, 4
            ' Codes 1 and 4 are header records. The header row is removed, and its trend files are
            ' collected first.
            sSql = "DELETE "
            sSql = sSql & " FROM LOG_HEAD "
            sSql = sSql & " WHERE SEQNO = " & lSeqNo
            getTrendFolder(oOleDbCon, sSql, tDelFolder)
            oOleDbCon.ExecuteSql(sSql)
            ' For code 4, the INTERVAL_EVENT rows tied to this header by RELNO are removed as
            ' well.
            If iDelIdx = 4 Then
              sSql = "DELETE "
              sSql = sSql & " FROM INTERVAL_EVENT "
              sSql = sSql & " WHERE RELNO = " & lSeqNo
              oOleDbCon.ExecuteSql(sSql)
            End If

          Case 2
            ' For these list images the record lives in USB and is removed by SEQNO alone.
            If iImgIdx = 24 Or iImgIdx = 27 Then
              sSql = "DELETE"
              sSql = sSql & " FROM USB"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              oOleDbCon.ExecuteSql(sSql)
            Else
              ' Only a row whose SEQNO and DATES both match is removed. A row listed by its
              ' CAL_DATE_PC time is left to the second pass below.
              sSql = "DELETE"
              sSql = sSql & " FROM CHISTORY"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              ' The date must equal the listed time to the second; "s" with T replaced gives
              ' "yyyy-MM-dd HH:mm:ss".
              sSql = sSql & " AND DATES = #" & Format(tLast, "s").Replace("T", " ") & "#"
              oOleDbCon.ExecuteSql(sSql)

              ' A second pass removes the row when the listed time matches CAL_DATE_PC instead of
              ' DATES.
              sSql = "DELETE"
              sSql = sSql & " FROM CHISTORY"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              sSql = sSql & " AND CAL_DATE_PC = #" & Format(tLast, "s").Replace("T", " ") & "#"
              oOleDbCon.ExecuteSql(sSql)
            End If

          Case 6
            ' Same USB route as code 2 for list images 24 and 27.
            If iImgIdx = 24 Or iImgIdx = 27 Then
              sSql = "DELETE"
              sSql = sSql & " FROM USB"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              oOleDbCon.ExecuteSql(sSql)
            Else
              ' Bump rows are matched on SEQNO and the listed time, first against DATES, then
              ' against DATE_PC.
              sSql = "DELETE"
              sSql = sSql & " FROM BUMP"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              sSql = sSql & " AND DATES = #" & Format(tLast, "s").Replace("T", " ") & "#"
              oOleDbCon.ExecuteSql(sSql)

              sSql = "DELETE"
              sSql = sSql & " FROM BUMP"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              sSql = sSql & " AND DATE_PC = #" & Format(tLast, "s").Replace("T", " ") & "#"
              oOleDbCon.ExecuteSql(sSql)
            End If

          Case 3
            ' The event text is tested in this order, so text containing both "Fail" and "POWER"
            ' deletes from TROUBLE_EVENT.
            If InStr(sEvent, "Fail") <> 0 Then
              ' Trouble rows are matched by SEQNO and DATES equal to the listed time.
              sSql = "DELETE"
              sSql = sSql & " FROM TROUBLE_EVENT"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              sSql = sSql & " AND DATES = #" & Format(tLast, "s").Replace("T", " ") & "#"
              iDel = oOleDbCon.ExecuteSql(sSql)
            ElseIf InStr(sEvent, "POWER") <> 0 Then
              ' Power rows are matched the same way.
              sSql = "DELETE"
              sSql = sSql & " FROM POWER_EVENT"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              sSql = sSql & " AND DATES = #" & Format(tLast, "s").Replace("T", " ") & "#"
              oOleDbCon.ExecuteSql(sSql)
            Else
              ' Anything that is neither a failure nor a power event is treated as an alarm row.
              sSql = "DELETE"
              sSql = sSql & " FROM ALARM_EVENT"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              sSql = sSql & " AND DATES = #" & Format(tLast, "s").Replace("T", " ") & "#"
              iDel = oOleDbCon.ExecuteSql(sSql)
            End If

          Case 7
            ' Code 7 removes only the header row. No trend files are collected, and no child table
            ' is touched.
            sSql = "DELETE "
            sSql = sSql & " FROM LOG_HEAD "
            sSql = sSql & " WHERE SEQNO = " & lSeqNo
            oOleDbCon.ExecuteSql(sSql)

          Case 8
            ' The range uses the two values as they stand after PonPoff, and both bounds are
            ' inclusive. Format "G" follows the current culture, unlike the "s" literals used
            ' elsewhere.
            PonPoff(sStationID, sEventFrom, tLast, sTimeValue3, sTimeValue2)
            ' SNAPSHOT goes first because its subquery needs the snapshot headers that the next
            ' statement deletes.
            sSql = "DELETE"
            sSql = sSql & " FROM SNAPSHOT"
            sSql = sSql & " WHERE "
            sSql = sSql & " DATES >= #" & Format(sTimeValue3, "s").Replace("T", " ") & "# AND DATES <= #" & Format(sTimeValue2, "s").Replace("T", " ") & "#"
            sSql = sSql & " AND RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'SS%')"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM LOG_HEAD"
            sSql = sSql & " WHERE [NAMES] LIKE 'SS%'"
            sSql = sSql & " AND DATES >= #" & Format(sTimeValue3, "s").Replace("T", " ") & "# AND DATES <= #" & Format(sTimeValue2, "s").Replace("T", " ") & "#"
            getTrendFolder(oOleDbCon, sSql, tDelFolder)
            oOleDbCon.ExecuteSql(sSql)

          Case 15
            ' The benzene record uses the same range method, with the BNZ prefix.
            PonPoff(sStationID, sEventFrom, tLast, sTimeValue5, sTimeValue4)
            ' The benzene snapshot rows come first, before their headers disappear.
            sSql = "DELETE"
            sSql = sSql & " FROM SNAPSHOT"
            sSql = sSql & " WHERE "
            sSql = sSql & " DATES >= #" & Format(sTimeValue5, "s").Replace("T", " ") & "# AND DATES <= #" & Format(sTimeValue4, "s").Replace("T", " ") & "#"
            sSql = sSql & " AND RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE [NAMES] LIKE 'BNZ%')"
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM LOG_HEAD"
            sSql = sSql & " WHERE [NAMES] LIKE 'BNZ%'"
            sSql = sSql & " AND DATES >= #" & Format(sTimeValue5, "s").Replace("T", " ") & "# AND DATES <= #" & Format(sTimeValue4, "s").Replace("T", " ") & "#"
            getTrendFolder(oOleDbCon, sSql, tDelFolder)
            oOleDbCon.ExecuteSql(sSql)

          Case 9
            ' Leak range: headers with the LK prefix and LEAK rows whose DATES fall inside the
            ' inclusive bounds from PonPoff.
            PonPoff(sStationID, sEventFrom, tLast, sTimeValue7, sTimeValue6)
            sSql = "DELETE"
            sSql = sSql & " FROM LOG_HEAD"
            sSql = sSql & " WHERE [NAMES] LIKE 'LK%'"
            sSql = sSql & " AND DATES >= #" & Format(sTimeValue7, "s").Replace("T", " ") & "# AND DATES <= #" & Format(sTimeValue6, "s").Replace("T", " ") & "#"
            getTrendFolder(oOleDbCon, sSql, tDelFolder)
            oOleDbCon.ExecuteSql(sSql)
            sSql = "DELETE"
            sSql = sSql & " FROM LEAK"
            sSql = sSql & " WHERE "
            sSql = sSql & " DATES >= #" & Format(sTimeValue7, "s").Replace("T", " ") & "# AND DATES <= #" & Format(sTimeValue6, "s").Replace("T", " ") & "#"
            oOleDbCon.ExecuteSql(sSql)

          Case 10
            ' Setting rows are matched on SEQNO and CHANGE_DATE equal to the listed time.
            sSql = "DELETE"
            sSql = sSql & " FROM SETTING_EVENT"
            sSql = sSql & " WHERE SEQNO = " & lSeqNo
            sSql = sSql & " AND CHANGE_DATE = #" & Format(tLast, "s").Replace("T", " ") & "#"
            oOleDbCon.ExecuteSql(sSql)

          Case 11
            ' USB route for list images 24 and 27. Otherwise the ALARM_CHECK row matching SEQNO
            ' and DATES is removed.
            If iImgIdx = 24 Or iImgIdx = 27 Then
              sSql = "DELETE"
              sSql = sSql & " FROM USB"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              oOleDbCon.ExecuteSql(sSql)
            Else
              sSql = "DELETE"
              sSql = sSql & " FROM ALARM_CHECK"
              sSql = sSql & " WHERE SEQNO = " & lSeqNo
              sSql = sSql & " AND DATES = #" & Format(tLast, "s").Replace("T", " ") & "#"
              oOleDbCon.ExecuteSql(sSql)
            End If
        End Select
      End If
      ' Files are removed only after the commit succeeds. An exception before this point skips
      ' both the commit and the file deletion, and Finally still disconnects.
      oOleDbCon.CommitTrans()

      'Delete Trend Folder
      If tDelFolder IsNot Nothing Then
        ' GetUpperBound(0) is the last index, so the loop visits every collected path once.
        For i = 0 To tDelFolder.GetUpperBound(0)
          ' Dir returns "" for a missing file, so Kill is only called on paths that exist.
          If Dir(tDelFolder(i), FileAttribute.Normal) <> "" Then
            ' Kill runs after the commit, so a failed transaction never removes files. A Kill
            ' error after the commit still goes to Finally, with the rows already deleted.
            Kill(tDelFolder(i))
          End If
        Next
      End If

      If Not bHistory Then

        ' m_DoNotExec is held True only across the tree rebuild.
        m_DoNotExec = True
        ' The tree is rebuilt from the database after the delete, so removed folders disappear
        ' before the old path is re-walked.
        RefreshHistoryTree()
        m_DoNotExec = False
        ' The walk starts at the root nodes with the untouched copy of the old path.
        tNodes = tvwHistory.Nodes
        ' Re-selects the deleted folder's path one segment at a time. When a segment no longer
        ' exists, the list is cleared and the deepest surviving ancestor stays selected.
        Do While sFolder <> ""
          If InStr(sFolder, "\") > 0 Then
            ' InStr is 1-based, so taking InStr - 1 characters gives the first segment without its
            ' separator.
            sNodeName = sFolder.Substring(0, InStr(sFolder, "\") - 1)
            ' The same 1-based position used as a 0-based Substring start skips the backslash. For
            ' example, "A\B" leaves "B".
            sFolder = sFolder.Substring(InStr(sFolder, "\"))
          Else
            sNodeName = sFolder
            sFolder = ""
          End If
          ' A negative index means the segment has no node at this level any more.
          iIdx = g_ClsOther.GetTreeViewNodeIndex(tNodes, sNodeName)
          If iIdx < 0 Then Me.lvwHistory.Clear() : Exit Do
          ' Each match is selected and expanded in turn, so the deepest node that still exists
          ' ends up selected.
          Me.tvwHistory.SelectedNode = tNodes(iIdx)
          Me.tvwHistory.SelectedNode.Expand()
          ' The next segment is looked up among the children of the node just matched.
          tNodes = tvwHistory.SelectedNode.Nodes
        Loop
      Else
        ' Single-record mode keeps the tree as it is and reloads only the list, then clears the
        ' detail pane.
        RefreshHistoryList()
        ' The detail pane is emptied because the record it showed may have just been deleted.
        ClearHistoryDetail()
      End If
    Finally
      ' Disconnect and cursor reset run on both success and failure.
      If oOleDbCon IsNot Nothing Then oOleDbCon.Disconnect()
      Cursor.Current = System.Windows.Forms.Cursors.Default
    End Try
  End Sub

#End Region

End Class
