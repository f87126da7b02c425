' Deletes log history from an OLE DB database according to the node selected in the history tree,
' then rebuilds the tree and reselects the same path. The selected node's image index, and those
' of its parent and grandparent, pick a deletion scope. The node's path segments become SERIALNO,
' STATIONID and USERID filters, and the path can also yield a year and month for date-bounded
' deletes. The filter first collects the matching LOG_HEAD sequence numbers. All deletes then run
' in one transaction on the matching header, detail, event and USB tables, and the file paths
' gathered during the run are removed from disk only after commit.
Imports System.Data.OleDb
Imports Microsoft.Win32.Registry
Imports Microsoft.Win32
Imports DockingPC2.General
Imports Lvm32

Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

#Region "History Tree Menu"
    ''' <summary>
    ''' Delete History based on TreeView
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub deleteHistoryTree()
        ' Deletion scope code set from the node image indexes below. 1 is the whole selection, 2
        ' is one category under a root node limited to the collected sequence numbers, 3 is one
        ' month of a category filtered by those numbers, 4 is one category across the whole
        ' database, 5 and 7 are one category within one month without a sequence-number filter,
        ' and 6 is every table within one month. It stays 0 when no rule matches; no delete Case
        ' then runs, but the commit, refresh and message still happen.
        Dim l_DeleteFlag As Short
        ' Starts as the full path of the selected node, then loses one leading segment for each
        ' filter checkbox that consumes it, so after filter building it holds only the unread
        ' tail.
        Dim l_SelectPath As String
        Dim l_ImageIndex As Short
        Dim l_ParentNode As TreeNode
        Dim l_ParentNode2 As TreeNode
        Dim sqlA As String
        Dim rsTmp As System.Data.Common.DbDataReader
        ' Comma-separated SEQNO values from LOG_HEAD that match l_Condition. It is spliced into IN
        ' (...) clauses and stays empty when there is no filter or no header row matches.
        Dim l_seqno As String
        Dim l_delimeter As String
        ' Kept unchanged so the same node path can be walked again after the tree is rebuilt.
        Dim cDelPath As String
        Dim l_RowCount As Integer
        Dim l_Column As Integer
        ' Text from which the date-bounded deletes read characters 0 to 3 as the year and
        ' characters 5 to 6 as the month.
        Dim l_SerialNo As String
        ' True while path segments remain for the next checked filter. It is set False once a
        ' filter consumes the last segment, so the later checkboxes add nothing.
        Dim l_NoMatter As Boolean
        ' WHERE clause built from the checked filters. It is reused unchanged as the tail of the
        ' LOG_HEAD select and of several USB deletes, and it stays empty when no filter box is
        ' checked.
        Dim l_Condition As String
        ' Node collection searched at the current depth while the deleted path is walked again
        ' after the refresh.
        Dim l_nodeAll As TreeNodeCollection
        Dim l_strTmp1 As String
        ' Used for two things: the category image index in scopes 5 and 7, then the child position
        ' returned during reselection.
        Dim l_ImageIndex2 As Integer
        Dim myConnection As OleDbCon = Nothing
        Dim c_strPathS() As String = Nothing  'array to store the folder and file path 
        Dim l_strMsg As String = ""

        ' Shows the wait cursor for the whole operation; Finally restores it even when an
        ' exception escapes. A node must be selected, because if SelectedNode is Nothing the next
        ' line throws and only the Finally block runs.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            ' FullPath joins node texts with the tree's PathSeparator. Every split below uses a
            ' backslash, so this code relies on the default separator.
            l_SelectPath = tvwHistory.SelectedNode.FullPath
            cDelPath = l_SelectPath
            ' The image index identifies the kind of node. The scope and category decisions below
            ' are keyed on these numbers, not on the node text.
            l_ImageIndex = CShort(tvwHistory.SelectedNode.ImageIndex)
            ' Nothing for a top-level node. Several scope choices depend on whether a parent or
            ' grandparent exists.
            l_ParentNode = tvwHistory.SelectedNode.Parent   'get the parent node
            '———————————————————————————————————————————————————
            l_SerialNo = ""
            ' When rdbType is checked, the month text is the last path segment; otherwise it is
            ' everything before the last backslash. For example, path 2024\03\Unit gives 2024\03,
            ' whose characters 0 to 3 read 2024 and characters 5 to 6 read 03. A path without a
            ' backslash gives an empty string when checked and the whole path when not.
            If rdbType.Checked Then
                If InStr(l_SelectPath, "\") > 0 Then
                    l_SerialNo = Mid(l_SelectPath, InStrRev(l_SelectPath, "\") + 1)
                End If
            Else
                If InStr(l_SelectPath, "\") > 0 Then
                    l_SerialNo = Mid(l_SelectPath, 1, InStrRev(l_SelectPath, "\") - 1)
                Else
                    l_SerialNo = l_SelectPath
                End If
            End If

            ' Picks the scope from the selected node's image index and its ancestry. Image 2 nodes
            ' and the category nodes (3, 4, 5, 6, 7, 12, 14, 16, 18, 23, 28) are classified by
            ' what sits above them. Any other image leaves the flag at 0.
            Select Case l_ImageIndex                                'Type of history
                ' These image indexes mark root-level history nodes, and selecting one deletes
                ' everything that matches the path filter.
                Case 0, 1, 21, 25                                   'root= all history
                    l_DeleteFlag = 1                                'delete all
                ' An image 2 node at the top level gets scope 6, which spans every table within
                ' one month.
                Case 2       'root= Non compressor +1 MTH TYR TME
                    If l_ParentNode Is Nothing Then
                        l_DeleteFlag = 6 'delete within 1 mth
                    Else
                        ' Under a category parent, the presence of a grandparent decides between
                        ' scope 3 (nested, sequence-number filtered) and scope 5 (top-level
                        ' category, no sequence-number filter). Any other parent image leaves the
                        ' flag at 0.
                        Select Case l_ParentNode.ImageIndex
                            Case 3, 4, 5, 6, 7, 12, 14, 16, 18, 23, 28 'root = Non Compressor
                                l_ParentNode2 = l_ParentNode.Parent
                                If l_ParentNode2 Is Nothing Then
                                    l_DeleteFlag = 5 'delete by year
                                Else
                                    l_DeleteFlag = 3 'delete by month
                                End If
                        End Select
                    End If
                ' A category node at the top level gets scope 4, which deletes that category's
                ' records throughout the database.
                Case 3, 4, 5, 6, 7, 12, 14, 16, 18, 23, 28
                    If l_ParentNode Is Nothing Then
                        l_DeleteFlag = 4 'delete by year month within 1 month
                    Else
                        ' Under a root node the category is limited to the filtered sequence
                        ' numbers (scope 2). Under an image 2 node it is limited to that month
                        ' (scope 7). Any other parent leaves the flag at 0.
                        Select Case l_ParentNode.ImageIndex
                            Case 0, 1, 21, 25
                                l_DeleteFlag = 2 'delete by year month
                            Case 2
                                l_DeleteFlag = 7
                        End Select
                    End If
            End Select

            '———————————————————————————————————————————————————
            l_NoMatter = True
            l_Condition = ""
            ' Each checked filter, in the order serial, station, user, takes the next leading path
            ' segment as an equality test. For example, with serial and station checked, path
            ' A1\S2\Bump gives WHERE SERIALNO = 'A1' AND STATIONID = 'S2' and leaves Bump in
            ' l_SelectPath.
            If chkSerialNo.Checked = True Then
                l_Condition = "WHERE"
                If InStr(l_SelectPath, "\") > 0 Then
                    ' InStr is 1-based, so Substring(0, InStr - 1) is the first segment and
                    ' Mid(InStr + 1) is the remainder after the backslash. Single quotes are
                    ' doubled so a segment containing one stays inside the SQL string literal.
                    l_Condition = l_Condition & " SERIALNO = '" & Replace(l_SelectPath.Substring(0, InStr(l_SelectPath, "\") - 1), "'", "''") & "'"
                    l_SelectPath = Mid(l_SelectPath, InStr(l_SelectPath, "\") + 1)
                Else
                    ' The whole remaining path is the last segment, so nothing is left and
                    ' l_NoMatter stops the station and user filters from adding empty tests.
                    l_Condition = l_Condition & " SERIALNO = '" & Replace(l_SelectPath, "'", "''") & "'"
                    l_SelectPath = ""
                    l_NoMatter = False
                End If
            End If

            ' A station test is added only when a segment is still unread. It is joined with WHERE
            ' or AND depending on whether the serial filter already started the clause.
            If chkStationID.Checked And l_NoMatter Then
                If l_Condition = "" Then
                    l_Condition = "WHERE"
                Else
                    l_Condition = l_Condition & " AND"
                End If

                If InStr(l_SelectPath, "\") > 0 Then
                    l_Condition = l_Condition & " STATIONID = '" & Replace(l_SelectPath.Substring(0, InStr(l_SelectPath, "\") - 1), "'", "''") & "'"
                    l_SelectPath = Mid(l_SelectPath, InStr(l_SelectPath, "\") + 1)
                Else
                    l_Condition = l_Condition & " STATIONID = '" & Replace(l_SelectPath, "'", "''") & "'"
                    l_SelectPath = ""
                    l_NoMatter = False
                End If
            End If

            ' The user test is the last filter, so it does not reset l_NoMatter when it consumes
            ' the final segment.
            If chkUserID.Checked And l_NoMatter Then
                If l_Condition = "" Then
                    l_Condition = "WHERE"
                Else
                    l_Condition = l_Condition & " AND"
                End If

                If InStr(l_SelectPath, "\") > 0 Then
                    l_Condition = l_Condition & " USERID = '" & Replace(l_SelectPath.Substring(0, InStr(l_SelectPath, "\") - 1), "'", "''") & "'"
                    l_SelectPath = Mid(l_SelectPath, InStr(l_SelectPath, "\") + 1)
                Else
                    l_Condition = l_Condition & " USERID = '" & Replace(l_SelectPath, "'", "''") & "'"
                    l_SelectPath = ""
                End If

            End If

            ' The connection is opened only after path parsing. Finally disconnects it whenever it
            ' was assigned, including after a failed delete.
            myConnection = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)

            sqlA = ""
            l_seqno = ""
            ' The matching sequence numbers are looked up only when a filter exists. Without one,
            ' l_seqno stays empty and every branch guarded by l_seqno <> "" is skipped.
            If l_Condition <> "" Then
                l_strMsg = "SELECT DISTINCT SERIALNO FROM LOG_HEAD " & l_Condition
                sqlA = "SELECT DISTINCT SEQNO FROM LOG_HEAD " & l_Condition

                ' The reader is drained and closed before the transaction begins, so no open
                ' reader remains on the connection while the deletes run.
                rsTmp = myConnection.SelectSql(sqlA)
                l_delimeter = ""
                While rsTmp.Read
                    ' Values are appended unquoted with a comma before all but the first. For
                    ' example, rows 5, 9 and 12 give 5,9,12, ready for IN (...).
                    l_seqno = l_seqno & l_delimeter & rsTmp.GetValue(0)
                    l_delimeter = ","
                End While
                rsTmp.Close()
            End If
            ' Every delete below runs inside this one transaction. An exception skips CommitTrans
            ' and the file removal, and Finally then disconnects.
            Call myConnection.BeginTrans()
            Select Case l_DeleteFlag
                ' Scope 1 removes the filtered header rows and then the matching rows of every
                ' detail table.
                Case 1 'ALL
                    '———————————————————————————————Log Head————————————————————————————————
                    If l_seqno <> "" Then
                        sqlA = "DELETE" ' Deleting LOG_HEAD
                        sqlA = sqlA & " FROM LOG_HEAD"
                        sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ")"
                        ' getTrendFolder receives the statement and the path array before
                        ' ExecuteSql runs, while the targeted LOG_HEAD rows still exist. The paths
                        ' it leaves in the array are removed from disk after commit.
                        Call getTrendFolder(myConnection, sqlA, c_strPathS)
                        l_RowCount = myConnection.ExecuteSql(sqlA)

                        '———————————————————————————————INTERVAL_DATA DATA————————————————————————————————
                        sqlA = "DELETE" ' Deleting INTERVAL_DATA
                        sqlA = sqlA & " FROM INTERVAL_DATA"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                        '———————————————————————————————INTERVAL DATA————————————————————————————————
                        sqlA = "DELETE" ' Deleting INTERVAL_EVENT
                        sqlA = sqlA & " FROM INTERVAL_EVENT"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)

                        '———————————————————————————————ALARM DATA————————————————————————————————
                        sqlA = "DELETE" ' Deleting ALARM_DATA 
                        sqlA = sqlA & " FROM ALARM_DATA"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)

                        '———————————————————————————————Change History————————————————————————————————
                        sqlA = "DELETE" ' Deleting CHISTORY
                        sqlA = sqlA & " FROM CHISTORY"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                        '———————————————————————————————BUMP————————————————————————————————
                        sqlA = "DELETE" ' Deleting BUMP
                        sqlA = sqlA & " FROM BUMP"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                        '———————————————————————————————ALARM EVENT————————————————————————————————
                        sqlA = "DELETE" ' Deleting ALARM_EVENT
                        sqlA = sqlA & " FROM ALARM_EVENT"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)

                        '———————————————————————————————TROUBLE EVENT————————————————————————————————
                        sqlA = "DELETE" ' Deleting TROUBLE_EVENT
                        sqlA = sqlA & " FROM TROUBLE_EVENT"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                        '———————————————————————————————POWER EVENT————————————————————————————————
                        sqlA = "DELETE" ' Deleting POWER_EVENT
                        sqlA = sqlA & " FROM POWER_EVENT"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                        '———————————————————————————————SNAPSHOT DATA————————————————————————————————
                        sqlA = "DELETE" ' Deleting SNAPSHOT
                        sqlA = sqlA & " FROM SNAPSHOT"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                        '———————————————————————————————LEAK TEST — —————————————————————————————
                        sqlA = "DELETE" ' Deleting LEAK
                        sqlA = sqlA & " FROM LEAK"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                        '———————————————————————————————ALARM CHECK — —————————————————————————————
                        sqlA = "DELETE" ' Deleting ALARM CHECK
                        sqlA = sqlA & " FROM ALARM_CHECK"
                        sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                        l_RowCount = myConnection.ExecuteSql(sqlA)
                    End If

                    '———————————————————————————————USB— —————————————————————————————
                    sqlA = "DELETE" ' Deleting USB DATA
                    sqlA = sqlA & " FROM USB "
                    sqlA = sqlA & l_Condition
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                ' Scope 2 branches on the selected category's own image index. Each branch limits
                ' LOG_HEAD to its TYPES value and deletes detail rows by the sequence-number list.
                Case 2
                    Select Case l_ImageIndex
                        Case 4 'Interval Data
                            '———————————————————————————————Log Head————————————————————————————————
                            'delete log heade
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting LOG_HEAD
                                sqlA = sqlA & " FROM LOG_HEAD"
                                ' The TYPES test keeps header rows of other categories that share
                                ' the same sequence numbers.
                                sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =2"
                                Call getTrendFolder(myConnection, sqlA, c_strPathS)
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                        ' Interval events remove both their typed header rows and the
                        ' INTERVAL_EVENT rows linked to the listed numbers.
                        Case 3 'Interval Events Data
                            If l_seqno <> "" Then
                                '———————————————————————————————Log Head————————————————————————————————
                                sqlA = "DELETE" ' Deleting LOG_HEAD
                                sqlA = sqlA & " FROM LOG_HEAD"
                                sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =1"
                                Call getTrendFolder(myConnection, sqlA, c_strPathS)
                                l_RowCount = myConnection.ExecuteSql(sqlA)

                                '———————————————————————————————INTERVAL EVENT DATA————————————————————————————————
                                sqlA = "DELETE" ' Deleting interval event
                                sqlA = sqlA & " FROM INTERVAL_EVENT"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                        ' For this category only LOG_HEAD rows of TYPES 9 are deleted, together
                        ' with their gathered files.
                        Case 14 'Events History
                            If l_seqno <> "" Then
                                '———————————————————————————————Log Head————————————————————————————————
                                sqlA = "DELETE" ' Deleting LOG_HEAD
                                sqlA = sqlA & " FROM LOG_HEAD"
                                sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =9"
                                Call getTrendFolder(myConnection, sqlA, c_strPathS)
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            '———————————————————————————————CHANGE HISTORY————————————————————————————————
                        Case 5 'Calibration
                            ' Calibration deletes CHISTORY rows by sequence number and needs no
                            ' header type test.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting CHISTORY
                                sqlA = sqlA & " FROM CHISTORY"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If
                            ' The ITEM test is joined with AND, so this statement relies on
                            ' l_Condition already holding a WHERE clause.
                            sqlA = "DELETE"  ' Deleting CHANGE_HISTORY
                            sqlA = sqlA & " FROM USB "
                            sqlA = sqlA & l_Condition
                            sqlA = sqlA & " AND ITEM = 'CALIBRATION'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————Bump TEST————————————————————————————————
                        Case 6 'Bump Test
                            ' Bump tests follow the calibration pattern: linked BUMP rows by
                            ' sequence number, then the BUMP TEST USB rows under the same filter.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting BUMP
                                sqlA = sqlA & " FROM BUMP"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            sqlA = "DELETE" 'Deleting BUMP
                            sqlA = sqlA & " FROM USB "
                            sqlA = sqlA & l_Condition
                            sqlA = sqlA & " AND ITEM = 'BUMP TEST'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————SNAPSHOT DATA————————————————————————————————
                        Case 16 'LVM History
                            If l_seqno <> "" Then
                                sqlA = "DELETE" 'Deleting Log Heads
                                sqlA = sqlA & " FROM LOG_HEAD"
                                ' The header type here comes from LVM_HISTORY_ID_COL, while the
                                ' OPCVM branch below uses the literal 16. These two types share
                                ' the SNAPSHOT table.
                                sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =" & LVM_HISTORY_ID_COL
                                l_RowCount = myConnection.ExecuteSql(sqlA)

                                ' This runs after the LVM headers are gone. The NOT IN test keeps
                                ' snapshot rows still referenced by a TYPES 16 header, so a
                                ' snapshot shared with that other history survives.
                                sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                                sqlA = sqlA & " FROM SNAPSHOT"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                sqlA = sqlA & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =16)"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                        Case 28 'OPCVM History
                            If l_seqno <> "" Then
                                sqlA = "DELETE" 'Deleting Log Heads
                                sqlA = sqlA & " FROM LOG_HEAD"
                                sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =16"
                                l_RowCount = myConnection.ExecuteSql(sqlA)

                                ' This mirrors the LVM branch with the roles swapped: TYPES 16
                                ' headers go first, and snapshots still referenced by an
                                ' LVM_HISTORY_ID_COL header are kept.
                                sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                                sqlA = sqlA & " FROM SNAPSHOT"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                sqlA = sqlA & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =" & LVM_HISTORY_ID_COL & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            '———————————————————————————————LEAK TEST————————————————————————————————
                        Case 18 'Leak Test
                            ' Leak tests delete their TYPES 13 headers and the linked LEAK rows.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" 'Deleting Log Heads
                                sqlA = sqlA & " FROM LOG_HEAD"
                                sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =13"
                                l_RowCount = myConnection.ExecuteSql(sqlA)

                                sqlA = "DELETE" ' Deleting LEAK
                                sqlA = sqlA & " FROM LEAK"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            '———————————————————————————————EVENT HISTORY UNIT — —————————————————————————————
                        Case 7 'Events History
                            ' The event history category clears all three event tables for the
                            ' listed numbers, without touching LOG_HEAD.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' ALARM_EVENT 
                                sqlA = sqlA & " FROM ALARM_EVENT"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)

                                sqlA = "DELETE" ' TROUBLE_EVENT 
                                sqlA = sqlA & " FROM TROUBLE_EVENT"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)

                                sqlA = "DELETE" ' POWER_EVENT
                                sqlA = sqlA & " FROM POWER_EVENT"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                        Case 23 'Alarm Check
                            ' Alarm checks delete linked ALARM_CHECK rows, then the ALARM CHECK
                            ' USB rows under the path filter.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting ALARM CHECK
                                sqlA = sqlA & " FROM ALARM_CHECK"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If
                            sqlA = "DELETE" ' Deleting ALARM CHECK
                            sqlA = sqlA & " FROM USB "
                            sqlA = sqlA & l_Condition
                            sqlA = sqlA & " AND ITEM = 'ALARM CHECK'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                    End Select
                ' Scope 3 is chosen for a month node, so the category comes from the parent's
                ' image index. The month bounds taken from l_SerialNo are added to the
                ' sequence-number filter.
                Case 3
                    Select Case l_ParentNode.ImageIndex
                        Case 4 'Interval Data
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =2"
                            ' The bounds are the first day of the parsed month and the first day
                            ' of the next month. Format "s" yields yyyy-MM-ddTHH:mm:ss, and the
                            ' first 10 characters are wrapped in # as an Access date literal. For
                            ' example, year 2024 and month 12 give #2024-12-01# and, through
                            ' AddMonths, #2025-01-01#. Non-numeric text or text shorter than 7
                            ' characters throws here.
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 3 'Interval Events Data
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =1"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting interval event
                            sqlA = sqlA & " FROM INTERVAL_EVENT"
                            sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                            ' In this scope INTERVAL_EVENT is bounded on BASEDATE; scopes 5, 6 and
                            ' 7 bound it on DATETIMES.
                            sqlA = sqlA & " AND BASEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND BASEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 14 'Events History
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =9"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)
                            '———————————————————————————————CHANGE HISTORY————————————————————————————————

                        Case 5 'Calibration
                            ' CHISTORY is split in two by CAL_DATE_PC. Rows holding the literal
                            ' value in the statement are bounded by DATES, and all other rows are
                            ' bounded by CAL_DATE_PC itself.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting CHISTORY
                                sqlA = sqlA & " FROM CHISTORY"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                sqlA = sqlA & " AND CAL_DATE_PC = #12/31/1899#"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting CHISTORY
                                sqlA = sqlA & " FROM CHISTORY"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                sqlA = sqlA & " AND CAL_DATE_PC >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                sqlA = sqlA & " AND CAL_DATE_PC <> #12/31/1899#"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            ' The calibration USB rows are bounded by TIMEDATE and, as above, rely
                            ' on l_Condition supplying the WHERE.
                            sqlA = "DELETE"  ' Deleting CHANGE_HISTORY
                            sqlA = sqlA & " FROM USB "
                            sqlA = sqlA & l_Condition
                            sqlA = sqlA & " AND ITEM ='CALIBRATION'"
                            sqlA = sqlA & " AND TIMEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)
                            '———————————————————————————————Bump TEST————————————————————————————————
                        Case 6 'Bump Test
                            ' In this scope BUMP rows are bounded on DATES only; scopes 5, 6 and 7
                            ' split them by DATE_PC.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting BUMP
                                sqlA = sqlA & " FROM BUMP"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            sqlA = "DELETE" 'Deleting BUMP
                            sqlA = sqlA & " FROM USB "
                            sqlA = sqlA & l_Condition
                            sqlA = sqlA & " AND ITEM ='BUMP TEST'"
                            sqlA = sqlA & " AND TIMEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————SNAPSHOT DATA————————————————————————————————
                        Case 16 'LVM History
                            ' The same month bounds apply to both the header rows and their
                            ' snapshots.
                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =" & LVM_HISTORY_ID_COL
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                            sqlA = sqlA & " FROM SNAPSHOT"
                            sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            ' As in scope 2, deleting the headers first lets the NOT IN test keep
                            ' snapshots still owned by a TYPES 16 header.
                            sqlA = sqlA & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =16)"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 28 'OPCVM History
                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =16"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                            sqlA = sqlA & " FROM SNAPSHOT"
                            sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND RELNO NOT IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =" & LVM_HISTORY_ID_COL & ")"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————LEAK TEST————————————————————————————————
                        Case 18 'Leak Test
                            ' The leak test headers and LEAK rows are both bounded by DATES within
                            ' the month.
                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE SEQNO IN (" & l_seqno & ") AND TYPES =13"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting LEAK
                            sqlA = sqlA & " FROM LEAK"
                            sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————EVENT HISTORY UNIT — —————————————————————————————
                        Case 7 'Events History
                            ' Each event table is bounded by its DATES column and by the listed
                            ' sequence numbers.
                            sqlA = "DELETE" ' ALARM_EVENT 
                            sqlA = sqlA & " FROM ALARM_EVENT"
                            sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' TROUBLE_EVENT 
                            sqlA = sqlA & " FROM TROUBLE_EVENT"
                            sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' POWER_EVENT
                            sqlA = sqlA & " FROM POWER_EVENT"
                            sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 23 'Alarm Check
                            ' Alarm checks bounded by month, then the matching USB rows by
                            ' TIMEDATE.
                            If l_seqno <> "" Then
                                sqlA = "DELETE" ' Deleting ALARM CHECK
                                sqlA = sqlA & " FROM ALARM_CHECK"
                                sqlA = sqlA & " WHERE RELNO IN (" & l_seqno & ")"
                                sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                                l_RowCount = myConnection.ExecuteSql(sqlA)
                            End If

                            sqlA = "DELETE" ' Deleting ALARM CHECK
                            sqlA = sqlA & " FROM USB "
                            sqlA = sqlA & l_Condition
                            sqlA = sqlA & " AND ITEM ='ALARM CHECK'"
                            sqlA = sqlA & " AND TIMEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)
                    End Select

                ' Scope 4 is a top-level category node, so no path filter or date bound applies.
                ' Each statement removes every row of that category's type or table.
                Case 4
                    Select Case l_ImageIndex
                        Case 4 'Interval Data
                            '———————————————————————————————Log Head————————————————————————————————
                            'delete log heade
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =2"
                            ' The gathered files cover every header of the type, because the
                            ' statement passed here has only the TYPES test.
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 3 'Interval Events Data
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =1"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————INTERVAL EVENT DATA————————————————————————————————
                            sqlA = "DELETE" ' Deleting interval event
                            sqlA = sqlA & " FROM INTERVAL_EVENT"
                            ' There is no WHERE, so every INTERVAL_EVENT row is removed.
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 14 'Events History
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =9"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————CHANGE HISTORY————————————————————————————————
                        Case 5 'Calibration
                            ' Both calibration tables are cleared: all CHISTORY rows and every USB
                            ' row whose ITEM is CALIBRATION.
                            sqlA = "DELETE" ' Deleting CHISTORY
                            sqlA = sqlA & " FROM CHISTORY"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting CHANGE_HISTORY
                            sqlA = sqlA & " FROM USB WHERE ITEM = 'CALIBRATION'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————Bump TEST————————————————————————————————
                        Case 6 'Bump Test
                            ' Both bump stores are cleared: all BUMP rows and the BUMP TEST USB
                            ' rows.
                            sqlA = "DELETE" ' Deleting BUMP
                            sqlA = sqlA & " FROM BUMP"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" 'Deleting BUMP
                            sqlA = sqlA & " FROM USB WHERE ITEM = 'BUMP TEST'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————SNAPSHOT DATA————————————————————————————————
                        Case 16 'LVM History
                            ' Here the snapshots go before the headers, because the subquery finds
                            ' the owning sequence numbers only while the LVM headers still exist.
                            sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                            sqlA = sqlA & " FROM SNAPSHOT"
                            sqlA = sqlA & " WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =" & LVM_HISTORY_ID_COL & ")"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =" & LVM_HISTORY_ID_COL
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 28 'OPCVM History
                            ' Same order for TYPES 16: snapshots first, while the subquery can
                            ' still see those headers.
                            sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                            sqlA = sqlA & " FROM SNAPSHOT"
                            sqlA = sqlA & " WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =16)"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =16"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————LEAK TEST————————————————————————————————
                        Case 18 'Leak Test
                            ' The leak headers of TYPES 13 and all LEAK rows are removed.
                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =13"
                            l_RowCount = myConnection.ExecuteSql(sqlA)
                            sqlA = "DELETE" ' Deleting LEAK
                            sqlA = sqlA & " FROM LEAK"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————EVENT HISTORY UNIT — —————————————————————————————
                        Case 7 'Events History
                            ' All three event tables are cleared entirely.
                            sqlA = "DELETE" ' ALARM_EVENT 
                            sqlA = sqlA & " FROM ALARM_EVENT"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' TROUBLE_EVENT 
                            sqlA = sqlA & " FROM TROUBLE_EVENT"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' POWER_EVENT
                            sqlA = sqlA & " FROM POWER_EVENT"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 23 'Alarm Check
                            ' All ALARM_CHECK rows and the ALARM CHECK USB rows are removed.
                            sqlA = "DELETE" ' Deleting ALARM CHECK
                            sqlA = sqlA & " FROM ALARM_CHECK"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting ALARM CHECK
                            sqlA = sqlA & " FROM USB WHERE ITEM = 'ALARM CHECK'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                    End Select

                ' Scopes 5 and 7 share this code and differ only in where the category comes from.
                Case 5, 7
                    'delete component events and historical trend values
                    If l_DeleteFlag = 5 Then
                        l_ImageIndex2 = l_ParentNode.ImageIndex
                    Else
                        l_ImageIndex2 = l_ImageIndex
                    End If

                    Select Case l_ImageIndex2
                        Case 4 'Interval Data
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =2"
                            ' Only the type and the month bound apply; the path filter and
                            ' sequence numbers are not used here.
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 3 'Interval Events Data
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =1"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————INTERVAL EVENT DATA————————————————————————————————
                            sqlA = "DELETE" ' Deleting interval event
                            sqlA = sqlA & " FROM INTERVAL_EVENT"
                            sqlA = sqlA & " WHERE "
                            ' INTERVAL_EVENT is bounded only by DATETIMES, so every interval event
                            ' in the month is removed, whichever header it belongs to.
                            sqlA = sqlA & " DATETIMES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 14 'Events History
                            '———————————————————————————————Log Head————————————————————————————————
                            sqlA = "DELETE" ' Deleting LOG_HEAD
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =9"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————CHANGE HISTORY————————————————————————————————
                        Case 5 'Calibration
                            ' The same CHISTORY split as scope 3, but across all rows rather than
                            ' listed sequence numbers.
                            sqlA = "DELETE" ' Deleting CHISTORY
                            sqlA = sqlA & " FROM CHISTORY"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND CAL_DATE_PC = #12/31/1899#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting CHISTORY
                            sqlA = sqlA & " FROM CHISTORY"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " CAL_DATE_PC >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND CAL_DATE_PC <> #12/31/1899#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE"  ' Deleting CHANGE_HISTORY
                            sqlA = sqlA & " FROM USB"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " TIMEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND ITEM ='CALIBRATION'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)
                            '———————————————————————————————Bump TEST————————————————————————————————
                        Case 6 'Bump Test
                            ' BUMP rows holding the literal DATE_PC value are bounded by DATES.
                            ' All others are bounded by DATE_PC.
                            sqlA = "DELETE" ' Deleting BUMP
                            sqlA = sqlA & " FROM BUMP"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND DATE_PC = #12/31/1899#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting BUMP
                            sqlA = sqlA & " FROM BUMP"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATE_PC >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND DATE_PC <> #12/31/1899#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE"  ' Deleting CHANGE_HISTORY
                            sqlA = sqlA & " FROM USB"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " TIMEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND ITEM ='BUMP TEST'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————EVENT HISTORY UNIT — —————————————————————————————
                        Case 7 'Events History
                            sqlA = "DELETE" ' ALARM_EVENT 
                            sqlA = sqlA & " FROM ALARM_EVENT"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' TROUBLE_EVENT 
                            sqlA = sqlA & " FROM TROUBLE_EVENT"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' POWER_EVENT
                            sqlA = sqlA & " FROM POWER_EVENT"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)
                            '———————————————————————————————SNAPSHOT DATA————————————————————————————————
                        Case 16 'LVM History
                            ' The snapshots go first so the subquery still finds the LVM headers.
                            ' The headers are then removed within the month, with their files
                            ' gathered.
                            sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                            sqlA = sqlA & " FROM SNAPSHOT"
                            sqlA = sqlA & " WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =" & LVM_HISTORY_ID_COL & ")"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =" & LVM_HISTORY_ID_COL
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 28 'OPCVM History
                            ' Same order for TYPES 16.
                            sqlA = "DELETE" ' Deleting SNAPSHOT DATA
                            sqlA = sqlA & " FROM SNAPSHOT"
                            sqlA = sqlA & " WHERE RELNO IN (SELECT SEQNO FROM LOG_HEAD WHERE TYPES =16)"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =16"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            '———————————————————————————————LEAK TEST————————————————————————————————
                        Case 18 'Leak Test
                            ' The leak headers for the month and their files go first, then every
                            ' LEAK row dated in the month.
                            sqlA = "DELETE" 'Deleting Log Heads
                            sqlA = sqlA & " FROM LOG_HEAD"
                            sqlA = sqlA & " WHERE TYPES =13"
                            sqlA = sqlA & " AND DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            Call getTrendFolder(myConnection, sqlA, c_strPathS)
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting LEAK
                            sqlA = sqlA & " FROM LEAK"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                        Case 23 'Alarm Check
                            ' Alarm checks in this scope are bounded on DATES, and their USB rows
                            ' on TIMEDATE.
                            sqlA = "DELETE" ' Deleting ALARM CHECK
                            sqlA = sqlA & " FROM ALARM_CHECK"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            l_RowCount = myConnection.ExecuteSql(sqlA)

                            sqlA = "DELETE" ' Deleting ALARM CHECK
                            sqlA = sqlA & " FROM USB"
                            sqlA = sqlA & " WHERE "
                            sqlA = sqlA & " TIMEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                            sqlA = sqlA & " AND ITEM ='ALARM CHECK'"
                            l_RowCount = myConnection.ExecuteSql(sqlA)
                            '———————————————————————————————ALARM CHECK — —————————————————————————————
                    End Select

                ' Scope 6 is a top-level month node. Every table is trimmed to the parsed month
                ' regardless of type or path filter, using the same date splits as the category
                ' scopes.
                Case 6
                    sqlA = "DELETE" ' Deleting LOG_HEAD
                    sqlA = sqlA & " FROM LOG_HEAD"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    ' The files are gathered for every header in the month, of any type.
                    Call getTrendFolder(myConnection, sqlA, c_strPathS)
                    l_RowCount = myConnection.ExecuteSql(sqlA)
                    '———————————————————————————————INTERVAL EVENT DATA————————————————————————————————

                    sqlA = "DELETE" ' Deleting interval event
                    sqlA = sqlA & " FROM INTERVAL_EVENT"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATETIMES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATETIMES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    '———————————————————————————————CHANGE HISTORY————————————————————————————————

                    sqlA = "DELETE" ' Deleting CHISTORY
                    sqlA = sqlA & " FROM CHISTORY"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlA = sqlA & " AND CAL_DATE_PC = #12/31/1899#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    sqlA = "DELETE" ' Deleting CHISTORY
                    sqlA = sqlA & " FROM CHISTORY"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " CAL_DATE_PC >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND CAL_DATE_PC < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlA = sqlA & " AND CAL_DATE_PC <> #12/31/1899#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    '———————————————————————————————Bump TEST————————————————————————————————

                    sqlA = "DELETE" ' Deleting BUMP
                    sqlA = sqlA & " FROM BUMP"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlA = sqlA & " AND DATE_PC = #12/31/1899#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    sqlA = "DELETE" ' Deleting BUMP
                    sqlA = sqlA & " FROM BUMP"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATE_PC >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    sqlA = sqlA & " AND DATE_PC <> #12/31/1899#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    '———————————————————————————————EVENT HISTORY UNIT — —————————————————————————————

                    sqlA = "DELETE" ' ALARM_EVENT 
                    sqlA = sqlA & " FROM ALARM_EVENT"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    sqlA = "DELETE" ' TROUBLE_EVENT 
                    sqlA = sqlA & " FROM TROUBLE_EVENT"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    sqlA = "DELETE" ' POWER_EVENT
                    sqlA = sqlA & " FROM POWER_EVENT"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    '———————————————————————————————SNAPSHOT DATA————————————————————————————————
                    ' Deleting SNAPSHOT DATA
                    sqlA = "DELETE"
                    sqlA = sqlA & " FROM SNAPSHOT"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    '———————————————————————————————LEAK TEST————————————————————————————————
                    sqlA = "DELETE" ' Deleting LEAK
                    sqlA = sqlA & " FROM LEAK"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATES >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATES < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    ' In this scope ALARM_CHECK is bounded on DATE_PC, while the category scopes
                    ' bound it on DATES.
                    sqlA = "DELETE" ' Deleting ALARM CHECK
                    sqlA = sqlA & " FROM ALARM_CHECK"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " DATE_PC >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND DATE_PC < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

                    '———————————————————————————————USB— —————————————————————————————
                    sqlA = "DELETE" ' Deleting USB DATA
                    sqlA = sqlA & " FROM USB"
                    sqlA = sqlA & " WHERE "
                    sqlA = sqlA & " TIMEDATE >= #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1), "s").Substring(0, 10) & "# AND TIMEDATE < #" & Format(New Date(l_SerialNo.Substring(0, 4), l_SerialNo.Substring(5, 2), 1).AddMonths(1), "s").Substring(0, 10) & "#"
                    l_RowCount = myConnection.ExecuteSql(sqlA)

            End Select
            ' Commits every delete at once. Files are touched only after this succeeds, so a
            ' failed delete leaves them on disk.
            Call myConnection.CommitTrans()


            ' The array is still Nothing when no getTrendFolder call added a path. Dir returns an
            ' empty string for a missing file, so Kill runs only on files that exist.
            If Not c_strPathS Is Nothing Then   'if array is not empty 
                For l_Column = 0 To c_strPathS.GetUpperBound(0)
                    If Dir(c_strPathS(l_Column)) <> "" Then Kill(c_strPathS(l_Column))
                Next l_Column
            End If

            ' m_DoNotExec is True only while RefreshHistoryTree rebuilds the tree, and is reset
            ' before the reselection walk below.
            m_DoNotExec = True
            Call RefreshHistoryTree()
            m_DoNotExec = False
            ' Walks the saved path from the rebuilt root, one segment per level, to bring the view
            ' back to where the deletion happened.
            l_nodeAll = tvwHistory.Nodes
            'Loop : consist the year, month , date, time
            While cDelPath <> ""
                ' InStr returns a 1-based position, which as a 0-based Substring start skips the
                ' backslash. For example, A1\S2 yields A1 and leaves S2 for the next pass.
                If InStr(cDelPath, "\") > 0 Then
                    l_strTmp1 = cDelPath.Substring(0, InStr(cDelPath, "\") - 1)
                    cDelPath = cDelPath.Substring(InStr(cDelPath, "\"))
                Else
                    l_strTmp1 = cDelPath
                    cDelPath = ""
                End If

                ' A negative index means the segment no longer exists after the deletion. The list
                ' view is cleared and the walk stops at the deepest level still present.
                l_ImageIndex2 = g_ClsOther.GetTreeViewNodeIndex(l_nodeAll, l_strTmp1)
                If l_ImageIndex2 < 0 Then
                    lvwHistory.Clear()
                    Exit While
                End If
                ' Selecting and expanding each found node makes its children available as the
                ' collection for the next segment.
                tvwHistory.SelectedNode = l_nodeAll.Item(l_ImageIndex2)
                tvwHistory.SelectedNode.Expand()
                l_nodeAll = tvwHistory.SelectedNode.Nodes
            End While

            ' The completion message is taken from the application's message table and shown once
            ' the tree is restored.
            l_strTmp1 = g_ClsAppMessage.GetMessage("Message593")
            MessageBox.Show(l_strTmp1, Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

        Finally
            ' Runs after success or failure. The connection is disconnected only if it was
            ' created, since a throw before it was opened leaves it Nothing.
            If Not myConnection Is Nothing Then
                myConnection.Disconnect()
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub


#End Region

End Class
