' Builds the printable calibration history for the node selected in tvwHistory by filling lvwPrint
' with rows read from the database, and sets up the per-column print attributes for that list.
' prtCalLog turns the selected tree path into filters, runs one UNION query over CHISTORY/LOG_HEAD
' and the USB table, and writes each record as a block of list rows. A numeric column 5 selects
' the CHISTORY layout. That layout needs SimpleJudge and LoData for the same record, and both take
' the SEQNO column. All other records are laid out from the USB columns. m_PrintAttr and
' m_fntCalTest are form-level state that this code shares with the printing code.
Imports System.Data.OleDb
Imports DockingPC2.General
Imports DockingPC2.DataHandlers
Imports DockingPC2.DataBase
Imports System.Management
Imports Microsoft.Win32

Partial Public Class frmLog
  Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region "Declares and structs"
  '------ Used to format historical print out -------
#End Region

#Region "Module Variables"
  '= 11 for lvwPrint.ListItems(index).SubItem(11)
  '= 11 for rsTest.GetValue(Count + COL_TEST_HistoryID_TestHistory))

  'lvwPrint.ListItems(index).SubItem(12) for Log No.
  '= 12 for lvwPrint.ListItems.Item(index).SubItems(COL_LOGNO_History)

#End Region

#Region " Code Added to Support Printing "

#Region " Class History Tree "

  ''' <summary>
  ''' Fills lvwPrint with the calibration records that match the selected tree node, limited to one
  ''' calendar month when dateGroup is not empty. dateGroup is read as a year in characters 0-3 and
  ''' a month in characters 5-6, and character 4 is skipped.
  ''' </summary>
  Private Sub prtCalLog(ByVal dateGroup As String)
    Dim ocn As OleDbCon = Nothing
    ' The path segments are separated by the TreeView path separator ("\"). They are used in order
    ' by the serial, station and user filters below, once for each check box that is ticked.
    Dim sKeyPath As String = tvwHistory.SelectedNode.FullPath
    Dim rsCalBackup As System.Data.Common.DbDataReader
    Dim nj As Short
    Dim lviCalTest As ListViewItem
    Dim k As Short
    Dim sSql, sSql1, sSql2 As String
    Dim objSubItem As ListViewItem.ListViewSubItem
    Dim sTitleCh As String
    Dim StrFormat, sfmtLeft, sfmtRight As StringFormat
    Dim sTmp, sTmp1 As String
    Dim rsLoData As System.Data.Common.DbDataReader
    Dim vTmp1 As Single
    Dim chk As Short

    Try

      ' The connection is released in the Finally block, so it is closed even if the query or the
      ' list filling throws.
      ocn = New OleDbCon(g_Setting.DataLocation, "<database-password>", 1000, 10)

      '================================================================
      'A random calibration
      sSql = ""
      sSql1 = ""
      sSql2 = ""

      ' Each ticked level takes the leading segment and cuts it off the path. For example, with
      ' "S1\ST2\U3" and the serial and station boxes ticked, the filters become SERIALNO='S1' and
      ' STATIONID='ST2', and "U3" is left over. When no "\" remains, the whole remainder is used
      ' and the path becomes empty, so a later ticked level compares against ''.
      If chkSerialNo.Checked Then
        k = InStr(sKeyPath, "\")
        If k = 0 Then
          ' Each single quote in the value is doubled so the value stays inside the SQL string
          ' literal.
          sSql2 &= " AND CH.SERIALNO = '" & Replace(sKeyPath.Substring(0), "'", "''") & "'"
          sKeyPath = ""
        Else
          sSql2 &= " AND CH.SERIALNO = '" & Replace(sKeyPath.Substring(0, InStr(sKeyPath, "\") - 1), "'", "''") & "'"
          sKeyPath = Mid$(sKeyPath, InStr(sKeyPath, "\") + 1)
        End If
      End If

      ' This uses the same segment consumption as the serial filter, and it takes the next segment
      ' for STATIONID.
      If chkStationID.Checked Then
        k = InStr(sKeyPath, "\")
        If k = 0 Then
          sSql2 &= " AND CH.STATIONID = '" & Replace(sKeyPath.Substring(0), "'", "''") & "'"
          sKeyPath = ""
        Else
          sSql2 &= " AND CH.STATIONID = '" & Replace(sKeyPath.Substring(0, InStr(sKeyPath, "\") - 1), "'", "''") & "'"
          sKeyPath = Mid$(sKeyPath, InStr(sKeyPath, "\") + 1)
        End If
      End If

      ' This is the third level of the path, and it is applied to USERID.
      If chkUserID.Checked Then
        k = InStr(sKeyPath, "\")
        If k = 0 Then
          sSql2 &= " AND CH.USERID = '" & Replace(sKeyPath.Substring(0), "'", "''") & "'"
          sKeyPath = ""
        Else
          sSql2 &= " AND CH.USERID = '" & Replace(sKeyPath.Substring(0, InStr(sKeyPath, "\") - 1), "'", "''") & "'"
          sKeyPath = Mid$(sKeyPath, InStr(sKeyPath, "\") + 1)
        End If
      End If

      sTitleCh = ""
      ' The order of these columns fixes the reader indices used below: 0-4 serial, station, user,
      ' model and log date; 5 LUNCHBREAK; then blocks of six for gas name (6), full (12), DESIT
      ' (18), point (24), unit (30), ratio (36), before (42), after (48) and enable (54); 60
      ' SEQNO; 61-66 life warning. That makes 67 columns.
      sSql1 = "SELECT"
      sSql1 &= " CH.SERIALNO, CH.STATIONID , CH.USERID, LH.MODEL, CH.DATES AS LOGDATE, "
      sSql1 &= " CH.LUNCHBREAK,"
      sSql1 &= " CH.GAS1NAME, CH.GAS2NAME, CH.GAS3NAME, CH.GAS4NAME, CH.GAS5NAME, CH.GAS6NAME, "
      sSql1 &= " CH.GAS1FULL, CH.GAS2FULL, CH.GAS3FULL, CH.GAS4FULL, CH.GAS5FULL, CH.GAS6FULL, "
      sSql1 &= " CH.GAS1DESIT, CH.GAS2DESIT, CH.GAS3DESIT, CH.GAS4DESIT, CH.GAS5DESIT, CH.GAS6DESIT, "
      sSql1 &= " CH.GAS1POINT, CH.GAS2POINT, CH.GAS3POINT, CH.GAS4POINT, CH.GAS5POINT, CH.GAS6POINT, "
      sSql1 &= " CH.GAS1UNIT, CH.GAS2UNIT, CH.GAS3UNIT, CH.GAS4UNIT, CH.GAS5UNIT, CH.GAS6UNIT, "
      'Added getting lifetime gas filled column RATIO
      sSql1 &= " CH.GAS1RATIO, CH.GAS2RATIO, CH.GAS3RATIO, CH.GAS4RATIO, CH.GAS5RATIO, CH.GAS6RATIO, "
      sSql1 &= " CH.GAS1BEFORE, CH.GAS2BEFORE, CH.GAS3BEFORE, CH.GAS4BEFORE, CH.GAS5BEFORE, CH.GAS6BEFORE, "
      sSql1 &= " CH.GAS1AFTER, CH.GAS2AFTER, CH.GAS3AFTER, CH.GAS4AFTER, CH.GAS5AFTER, CH.GAS6AFTER, "
      sSql1 &= " CH.GAS1ENABLE, CH.GAS2ENABLE, CH.GAS3ENABLE, CH.GAS4ENABLE, CH.GAS5ENABLE, CH.GAS6ENABLE,"
      sSql1 &= " CH.SEQNO, "

      sSql1 &= " CH.GAS1LIFEWARNING, CH.GAS2LIFEWARNING, CH.GAS3LIFEWARNING, CH.GAS4LIFEWARNING, CH.GAS5LIFEWARNING, CH.GAS6LIFEWARNING "
      sSql1 &= " FROM CHISTORY AS CH, LOG_HEAD AS LH"
      sSql1 &= " WHERE "
      ' This joins each history row to its log head and keeps only rows with PROCESS_ERR = 0.
      ' sSql1 is reused as the head of the first two UNION branches.
      sSql1 &= " CH.RELNO = LH.SEQNO AND PROCESS_ERR = 0 "

      ' In the first branch, rows whose CAL_DATE_PC equals the #12/31/1899# literal are matched on
      ' the month by CH.DATES.
      sSql = sSql1
      sSql &= " AND CH.CAL_DATE_PC = #12/31/1899#"

      ' The month range is half-open, from the first day of the month up to the first day of the
      ' next month. The "s" format gives yyyy-MM-ddTHH:mm:ss, and its first 10 characters are the
      ' date part placed between # delimiters.
      If dateGroup <> "" Then
        ' Modify dateGroup 0332
        sSql &= "AND CH.DATES >= #" & Format(New Date(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CH.DATES < #" & Format(New Date(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
      End If

      ' Each UNION branch has its own WHERE clause, so the tree filters are appended again to
      ' every branch.
      If sSql2 <> "" Then sSql += sSql2
      sSql &= " UNION "
      sSql &= sSql1
      ' In the second branch, rows with any other CAL_DATE_PC are matched on the month by that
      ' column instead of DATES.
      sSql &= " AND CH.CAL_DATE_PC <> #12/31/1899#"

      If dateGroup <> "" Then
        ' Modify dateGroup 0332
        sSql &= "AND CH.CAL_DATE_PC >= #" & Format(New Date(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CH.CAL_DATE_PC < #" & Format(New Date(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
      End If

      If sSql2 <> "" Then sSql += sSql2
      sSql &= " UNION "

      ' The USB branch has to return 67 columns so that it lines up with the CHISTORY branches.
      ' Its indices are 5 JUDGE; 6-29 in groups of four per gas (name, concentration, bump before,
      ' result); 30-35 CAL_BEFORE1-6; the rest are '' padding.
      sSql &= "SELECT"
      sSql &= " CH.SERIALNO, STATIONID, USERID, MODEL, TIMEDATE AS LOGDATE, "
      sSql &= " JUDGE,"
      sSql &= " GASNAME1, CONCENTRATION1, BUMP_BEFORE1, RESULT1,"
      sSql &= " GASNAME2, CONCENTRATION2, BUMP_BEFORE2, RESULT2,"
      sSql &= " GASNAME3, CONCENTRATION3, BUMP_BEFORE3, RESULT3,"
      sSql &= " GASNAME4, CONCENTRATION4, BUMP_BEFORE4, RESULT4,"
      sSql &= " GASNAME5, CONCENTRATION5, BUMP_BEFORE5, RESULT5,"
      sSql &= " GASNAME6, CONCENTRATION6, BUMP_BEFORE6, RESULT6,"
      sSql &= " CAL_BEFORE1, CAL_BEFORE2, CAL_BEFORE3, CAL_BEFORE4, CAL_BEFORE5, CAL_BEFORE6,"
      sSql &= " '','','','','',"
      sSql &= " '','','','','','','','','','',"
      sSql &= " '','','','','','','','','','',"
      sSql &= " '','','','','',''"
      sSql &= " FROM USB CH"
      sSql &= " WHERE ITEM = 'CALIBRATION' "

      If dateGroup <> "" Then
        ' Modify dateGroup 0332
        sSql &= " AND TIMEDATE >= #" & Format(New Date(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(dateGroup.Substring(0, 4), dateGroup.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
      End If

      If sSql2 <> "" Then sSql &= sSql2
      ' The ORDER BY applies to the whole UNION, so all the records of one serial number come out
      ' together in log-date order.
      sSql &= " ORDER BY CH.SERIALNO, LOGDATE"

      rsCalBackup = ocn.SelectSql(sSql)
      lviCalTest = Nothing
      objSubItem = New ListViewItem.ListViewSubItem
      ' m_PrintAttr gets one entry for each list column, and existing entries are kept. The loop
      ' at the end fills the widths and alignments.
      With lvwPrint
        '============================================
        '       set up column attributes
        '============================================
        ReDim Preserve m_PrintAttr(.Columns.Count - 1)
        '============================================

        .BeginUpdate()
        .Items.Clear() ' Clear the controls.

        '================================================================
        'Go through all the items and display them into the list
        'view control.
        Do While rsCalBackup.Read
          ' Cells 0-4 of the first row of every record are serial, station, user, model and the
          ' log date in the "G" format.
          lviCalTest = .Items.Add(rsCalBackup.GetValue(0))
          lviCalTest.SubItems.Add(rsCalBackup.GetValue(1))
          lviCalTest.SubItems.Add(rsCalBackup.GetValue(2))
          lviCalTest.SubItems.Add(rsCalBackup.GetValue(3))
          lviCalTest.SubItems.Add(Format(rsCalBackup.GetValue(4), "G"))
          'Determine whether the calibration is a
          'failure, success or a combination of a failed span gas
          'and a successful zero gas (Accu-Cal Calibration).

          '-------------------------------------------
          'A Calibration is made up of two types
          'of gases... the zero gas and any combination
          'of other gases that are needed for calibration.
          'Therefore a zero gas will be a fail(P) or a pass(p)
          'and any other gases will either be a (f)fail or a pass(p).
          '-------------------------------------------
          If IsNumeric(rsCalBackup.GetValue(5)) Then
            ' A numeric column 5 means the record comes from a CHISTORY branch. Each such record
            ' is laid out as three rows: gas header, before values and after values.
            sTmp = ""

            'There are only two choices that a successful
            'calibration can be; pass or pass&fail (successful calibration).
            Select Case SimpleJudge(rsCalBackup.GetValue(60), 2)
              ' Only results 0, 1 and 2 of SimpleJudge are mapped to text. Any other result leaves
              ' the judge cell empty.
              Case 0
                sTmp = "FAIL"
              Case 1
                sTmp = "PASS"
              Case 2
                sTmp = "PASS & FAIL"
            End Select

            lviCalTest.SubItems.Add(sTmp)
            ' Column 6 holds the row label. Channel cells start at column 7.
            lviCalTest.SubItems.Add(g_ClsAppMessage.GetMessage("String091"))
            sTmp1 = ""
            For chk = 6 To 11
              ' A channel cell is left blank when the gas is disabled, when its before value is
              ' null, or when the before value is the -101 value. These are the same three checks
              ' used for the before and after rows.
              If rsCalBackup.GetValue(54 + chk - 6) = False Or rsCalBackup.GetValue(42 + chk - 6) Is System.DBNull.Value OrElse rsCalBackup.GetValue(42 + chk - 6) = -101 Then
                lviCalTest.SubItems.Add("")
              Else
                'Get the individual gases
                sTmp = g_ClsOther.GasValueFormat(rsCalBackup.GetValue(24 + chk - 6))
                vTmp1 = rsCalBackup.GetValue(12 + chk - 6)
                ' The concentration is formatted with the pattern returned for the gas point, and
                ' then the unit is appended. For example, the name "CO", a full value of 50, a
                ' pattern of "0" and the unit "ppm" give "CO(50ppm)".
                sTmp = rsCalBackup.GetValue(chk) & "(" & Format(vTmp1, sTmp) & rsCalBackup.GetValue(30 + chk - 6) & ")"
                'Determine what type of calibration gas it is.
                sTmp1 = ""
                If Not (rsCalBackup.GetValue(61 + chk - 6) Is System.DBNull.Value) AndAlso
                               rsCalBackup.GetValue(61 + chk - 6) <> -101 Then

                  ' A life-warning value of 1 appends " !" to the gas cell. A null value, -101 and
                  ' any other value append nothing.
                  If rsCalBackup.GetValue(61 + chk - 6) = 1 Then
                    sTmp1 = " !"
                  End If
                End If
                lviCalTest.SubItems.Add(sTmp & sTmp1)
              End If
            Next

            'Insert empty row

            lviCalTest = .Items.Add("")

            ' Continuation rows get an empty item and five empty cells, so that the label lands in
            ' column 6 like the first row.
            For chk = 1 To 5
              lviCalTest.SubItems.Add("")
            Next

            lviCalTest.SubItems.Add(g_ClsAppMessage.GetMessage("String092"))

            'Base on the setting, select gases
            Select Case rsCalBackup.GetValue(5)
              Case 0
                nj = -173 'the main zero gas
              Case 1
                nj = -174
              Case 2
                nj = -175
            End Select

            rsLoData = Nothing
            ' LoData is looked up with the same SEQNO that was passed to SimpleJudge. Only its
            ' first row is read, and that row is used for both the before loop and the after loop.
            Call LoData(rsCalBackup.GetValue(60), 2, ocn, rsLoData)

            rsLoData.Read()

            For chk = 42 To 47
              If rsCalBackup.GetValue(54 + chk - 42) = False _
                        Or rsCalBackup.GetValue(chk) Is System.DBNull.Value _
                        OrElse rsCalBackup.GetValue(chk) = -101 Then

                sTmp = ""
              Else
                ' Bit 1 of the LoData flag column is passed for before values. The after row
                ' passes bit 2 from the same column.
                sTmp = g_ClsOther.RangeFormat(rsCalBackup.GetValue(chk), rsCalBackup.GetValue(24 + chk - 42), rsCalBackup.GetValue(12 + chk - 42), rsLoData.GetValue(12 + chk - 42), rsLoData.GetValue(6 + chk - 42), rsLoData.GetValue(0 + chk - 42) And 1, rsCalBackup.GetValue(30 + chk - 42), rsLoData.GetValue(18 + chk - 42))
              End If

              lviCalTest.SubItems.Add(sTmp)
            Next

            lviCalTest = .Items.Add("")

            For chk = 1 To 5
              lviCalTest.SubItems.Add("")
            Next

            lviCalTest.SubItems.Add(g_ClsAppMessage.GetMessage("String093"))

            For chk = 48 To 53
              If rsCalBackup.GetValue(54 + chk - 48) = False _
                        Or rsCalBackup.GetValue(chk) Is System.DBNull.Value _
                        OrElse rsCalBackup.GetValue(chk) = -101 Then

                sTmp = ""
              ElseIf ((rsCalBackup.GetValue(chk) <= -101)) Then
                ' This catches only values below -101, because -101 itself was already turned into
                ' a blank cell.
                sTmp = "---*"
              ElseIf (rsCalBackup.GetValue(chk) < -3) Then
                ' Values from -4 to -7 become fixed labels, and any other value below -3 becomes
                ' "ERROR". Values from -3 up are formatted as numbers.
                Select Case CInt(rsCalBackup.GetValue(chk))
                  Case -4
                    sTmp = "FLOW"
                  Case -5
                    sTmp = "COMM"
                  Case -6
                    sTmp = "ZERO"
                  Case -7
                    sTmp = "CAP"
                  Case Else
                    sTmp = "ERROR"
                End Select
              Else
                sTmp = g_ClsOther.RangeFormat _
                           (rsCalBackup.GetValue(chk),
                            rsCalBackup.GetValue(24 + chk - 48),
                            rsCalBackup.GetValue(12 + chk - 48),
                            rsLoData.GetValue(12 + chk - 48),
                            rsLoData.GetValue(6 + chk - 48),
                            rsLoData.GetValue(0 + chk - 48) And 2,
                            rsCalBackup.GetValue(30 + chk - 48),
                            rsLoData.GetValue(18 + chk - 48))
              End If
              lviCalTest.SubItems.Add(sTmp)
            Next

            ' The LoData reader is closed for each record, before the next Read of the main
            ' reader.
            rsLoData.Close()
          Else
            'Judge is missing, maybe the CHISTORY table is all
            'changed. Leave "no data" layout?!

            lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(5))) 'Judge
            ' Records whose column 5 is not numeric are laid out with the USB column map. Column 5
            ' is shown with DBNull2NA, so null values are shown in its format.
            lviCalTest.SubItems.Add("Gas")
            'SUB_GASNAME1	SUB_CONCENTRATION1	SUB_FACTOR1	SUB_BUMP1	SUB_RESPONCE1
            For chk = 6 To 26 Step 4
              ' Stepping by 4 from 6 picks the six gas names (6, 10, ..., 26).
              lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk)))
            Next

            '*Insert 5 columns for "Log Start Time" text
            lviCalTest = .Items.Add("")
            For chk = 1 To 5
              lviCalTest.SubItems.Add("")
            Next

            lviCalTest.SubItems.Add("Test Gas")
            'TEST_CONCENTRATION1	FACTOR1	BUMP1	RESULT1 ...
            For chk = 7 To 27 Step 4
              ' Stepping by 4 from 7 picks the six concentrations (7, 11, ..., 27).
              lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk)))
            Next

            'Before cal?
            lviCalTest = .Items.Add("")
            For chk = 1 To 5
              lviCalTest.SubItems.Add("")
            Next

            ' Column 30 is CAL_BEFORE1. When it is null, one "Pre Cal" row shows the bump values.
            ' Otherwise a "Before Cal" row and an "After Cal" row are added.
            If rsCalBackup.GetValue(30) Is System.DBNull.Value Then
              lviCalTest.SubItems.Add("Pre Cal")

              'Failure*
              For chk = 8 To 28 Step 4
                ' The result column sits right after each bump value (chk + 1). A result of "FAIL"
                ' marks the value with "*".
                If g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk + 1)) = "FAIL" Then
                  lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk) & "*"))
                Else
                  lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk)))
                End If
              Next
            Else
              ' This row shows CAL_BEFORE1-6 from columns 30-35 as they are, with no failure
              ' marks.
              lviCalTest.SubItems.Add("Before Cal")
              'Before Cal...
              For chk = 30 To 35
                lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk)))
              Next

              'After cal 
              lviCalTest = .Items.Add("")
              For chk = 1 To 5
                lviCalTest.SubItems.Add("")
              Next

              ' The after row repeats the bump-before values (8, 12, ..., 28) and uses the same
              ' "*" marking as the Pre Cal row.
              lviCalTest.SubItems.Add("After Cal")

              'Failure*
              For chk = 8 To 28 Step 4
                If g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk + 1)) = "FAIL" Then
                  lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk) & "*"))
                Else
                  lviCalTest.SubItems.Add(g_ClsStringHandler.DBNull2NA(rsCalBackup.GetValue(chk)))
                End If
              Next
            End If
          End If
        Loop


        ' The main reader is closed after the last record, before the print attributes are set.
        rsCalBackup.Close()

        '===================================================
        '                   Set up Fonts
        '===================================================
        sfmtLeft = New StringFormat
        ' These three formats are shared by reference among all the m_PrintAttr entries that have
        ' the same alignment.
        sfmtLeft.Alignment = StringAlignment.Near

        sfmtRight = New StringFormat
        sfmtRight.Alignment = StringAlignment.Far

        StrFormat = New StringFormat
        StrFormat.Alignment = StringAlignment.Center

        '========================================================
        '               setup the Font if any
        '========================================================
        lvwPrint.Font = m_fntCalTest

        '========================================================
        '========================================================
        '           Set up the print Attr
        '========================================================
        '========================================================
        For k = 0 To .Columns.Count - 1
          'NOTE: Any additional pertenant information may be derived
          'from a given column header.
          If k > 6 Then
            ' Columns after 6 are the gas channel columns, named "Channel k" with a fixed width of
            ' 75. Columns 0-6 keep their names and only get fixed widths.
            m_PrintAttr(k).ColumnName = "Channel " & CStr(k)
            m_PrintAttr(k).Width = 75
          ElseIf k = 0 Then
            m_PrintAttr(k).Width = 110
          ElseIf k = 1 Then
            m_PrintAttr(k).Width = 95
          ElseIf k = 2 Then
            m_PrintAttr(k).Width = 95
          ElseIf k = 3 Then
            m_PrintAttr(k).Width = 55
          ElseIf k = 4 Then
            m_PrintAttr(k).Width = 110
          ElseIf k = 5 Then
            m_PrintAttr(k).Width = 65
          ElseIf k = 6 Then
            m_PrintAttr(k).Width = 68
          End If

          ' The print alignment follows each list column's TextAlign. Any value outside these
          ' three cases leaves StrFormat unchanged.
          Select Case .Columns(k).TextAlign
            Case HorizontalAlignment.Center
              m_PrintAttr(k).StrFormat = StrFormat
            Case HorizontalAlignment.Left
              m_PrintAttr(k).StrFormat = sfmtLeft
            Case HorizontalAlignment.Right
              m_PrintAttr(k).StrFormat = sfmtRight
          End Select
        Next k
        ' This closes the BeginUpdate above, so the list repaints only once after all rows have
        ' been added.
        .EndUpdate()
      End With

    Finally
      ' ocn stays Nothing if the OleDbCon constructor threw, so the check prevents a second
      ' exception in Finally.
      If Not ocn Is Nothing Then ocn.Disconnect()
    End Try
  End Sub

#End Region
#End Region

End Class
