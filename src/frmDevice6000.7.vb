' Checks and commits edits to the sensor grid dgvSensor. The Validating handler reads the typed
' text and picks a rule from the column: concentration columns are rounded, range-checked and
' reformatted; Auto Cal gets its own range check; the channel-map column renumbers the other rows;
' and the last few columns get simple integer or date checks. A cell that passes gets the new text
' and sets m_IsModify, while a rejected cell gets back the text kept in m_dgvSensorOrgStr. The
' m_DoNotExec flag and the value -1 in m_dgvSensorOrgStr stop the handler from running again on
' the handler's own writes. CellBeginEdit blocks editing of cells painted in the row-header
' colour, and CellEndEdit runs AlarmCheck and marks the form as modified.
Imports Common
Imports Communication
Imports DockingPC2.CalibrationCommon

Partial Public Class frmDevice6000
    Inherits System.Windows.Forms.Form

    '変更のあったときはTRUEになるフラグ
    ''' <summary>
    ''' Set while this handler writes cell values itself, so that validation raised by those writes
    ''' is skipped. Validation is also skipped while the stored original value is -1, which the
    ''' channel map branch sets after shifting the other rows, so the shift runs once per edit.
    ''' </summary>
    Private m_DoNotExec As Boolean

    '------------------------------------------------------------------------------------
    Private m_dgvSensorOrgStr
    '------------------------------------------------------------------------------------

    Private Sub dgvSensor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        '-------------------------------------------------------------------------------------------------------------
        Dim dgvCol As Short
        Dim dgvRow As Short
        ' DxSuuryou is the digit setting passed to CreateDenstSend for rounding, and DxPoint is
        ' the point setting passed to GasValueAtFormat for display; both come from the main or the
        ' low-range columns of the row.
        Dim DxPoint As Integer
        Dim DxSuuryou As Single
        Dim BuffS As Single
        Dim NumText As String
        ' For the channel-map column, LArray1 holds the row's old channel number (from
        ' m_dgvSensorOrgStr) and ChLMap holds the newly typed one.
        Dim LArray1 As Integer
        Dim ChLMap As Integer
        Dim Y As Integer
        Dim Tmp As Integer
        '-------------------------------------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------------------------------------
        'データが更新されていない場合の処理を追加
        If (Not m_DoNotExec) AndAlso (Not (IsNumeric(m_dgvSensorOrgStr) AndAlso CInt(m_dgvSensorOrgStr) = -1)) Then
            '------------------------------------------------------------------------------------
            With dgvSensor
                ' The handler's arguments carry no cell address, so the cell being checked is
                ' taken from the grid's current cell, which must still be the one just edited.
                dgvCol = .CurrentCellAddress.X
                dgvRow = .CurrentCellAddress.Y
            End With
            ' A row whose first cell holds this placeholder accepts no value: the cell is forced
            ' to "*****" and nothing is cancelled or marked as modified.
            If (dgvSensor.Item(0, dgvRow).Value = "---(---)") Then
                ' The flag is raised around the write so that any validation the write triggers
                ' returns at once instead of running this handler again.
                m_DoNotExec = True
                dgvSensor.Item(dgvCol, dgvRow).Value = "*****"
                m_DoNotExec = False
            Else
                ' The flag stays raised until the end of this branch, because the code below
                ' writes to this cell, to the isL columns and to other rows' CHANNEL_MAP cells,
                ' and none of those writes may start another validation.
                m_DoNotExec = True

                ' The editor's text is both the input and the output: on success it is replaced
                ' with the rounded, formatted value, and that text is what gets stored in the
                ' cell.
                NumText = sender.text

                ' Blank or all-space text skips the numeric rules and goes to the branch further
                ' down, where only the Auto Cal column accepts it.
                If (Len(Trim(NumText))) > 0 Then
                    If IsNumeric(NumText) = True Then
                        ' The case number is the column index minus one, so column 1 is Warning, 2
                        ' Alarm, 3 STEL, 4 TWA, 5 Auto Cal, 7 ChannelMap, 15 Alarm buz, 16 Back
                        ' Ground and 17 Calibration Date. A numeric entry in any column with no
                        ' case here is kept as typed.
                        Select Case dgvCol - 1
                            Case 0  'Warning
                                ' There are two modes. When FULL_SCALE_l is not -101 and the two
                                ' unit columns differ, the row's stored WARNINGisL flag picks
                                ' which digit and point settings apply and is left as it is.
                                ' Otherwise the size of the entered value picks the range and
                                ' updates the flag.
                                If dgvSensor.Item("FULL_SCALE_l", dgvRow).Value <> -101 AndAlso _
                                    dgvSensor.Item("UNIT", dgvRow).Value <> dgvSensor.Item("UNIT_l", dgvRow).Value Then
                                    '-------------------------------------------------------------------------------------------------------------
                                    '濃度欄
                                    '-------------------------------------------------------------------------------------------------------------

                                    '値が表示か表示外で小数点から取得
                                    If dgvSensor.Item("WARNINGisL", dgvRow).Value = False Then
                                        ' The main-range settings apply when the flag says the
                                        ' value is not in the low range.
                                        DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                    Else
                                        DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                    End If

                                    '表示している桁数で丸める
                                    BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                    '-------------------------------------------------------------------------------------------------------------

                                    '最大、最小のチェック
                                    If CheckMaxMin(dgvRow, BuffS, dgvCol) = False Then
                                        ' On cancel, the cell is put back to the original text
                                        ' near the end of the handler.
                                        e.Cancel = True
                                    Else

                                        ' This formatted text becomes the cell value when the
                                        ' handler commits it at the end.
                                        sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)

                                    End If
                                Else
                                    '-------------------------------------------------------------------------------------------------------------
                                    '小数点以下は丸める
                                    '-------------------------------------------------------------------------------------------------------------

                                    If CSng(NumText) >= 0 And _
                                        CSng(NumText) <= dgvSensor.Item("FULL_SCALE", dgvRow).Value Then
                                        ' Example: with FULL_SCALE 100 and FULL_SCALE_l 10, an
                                        ' entry of 25 uses DIGIT/POINT and clears WARNINGisL, and
                                        ' an entry of 10 or 5 uses the _l settings and sets it.
                                        ' When FULL_SCALE_l is -101, every entry from 0 up exceeds
                                        ' it, so the main range is always chosen.
                                        If CSng(NumText) > dgvSensor.Item("FULL_SCALE_l", dgvRow).Value Then
                                            DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                            DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                            dgvSensor.Item("WARNINGisL", dgvRow).Value = False
                                        Else
                                            DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                            DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                            dgvSensor.Item("WARNINGisL", dgvRow).Value = True
                                        End If

                                        '表示している桁数で丸める
                                        BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                        '-------------------------------------------------------------------------------------------------------------
                                        '最大、最小のチェック
                                        If CheckMaxMin(dgvRow, BuffS, dgvCol) = False Then
                                            e.Cancel = True
                                        Else
                                            sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)
                                        End If
                                    Else
                                        ' Negative entries and entries above FULL_SCALE are
                                        ' rejected here, before any rounding.
                                        e.Cancel = True
                                    End If
                                End If

                            ' Alarm follows the same two-mode rule as Warning, with ALARMisL as
                            ' the range flag.
                            Case 1  'Alarm
                                If dgvSensor.Item("FULL_SCALE_l", dgvRow).Value <> -101 AndAlso _
                                    dgvSensor.Item("UNIT", dgvRow).Value <> dgvSensor.Item("UNIT_l", dgvRow).Value Then
                                    '-------------------------------------------------------------------------------------------------------------
                                    '濃度欄
                                    '-------------------------------------------------------------------------------------------------------------

                                    '値が表示か表示外で小数点から取得
                                    If dgvSensor.Item("ALARMisL", dgvRow).Value = False Then
                                        DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                    Else
                                        DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                    End If

                                    '小数点以下は丸める
                                    BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                    '------------------------------
                                    '最大、最小のチェック
                                    If CheckMaxMin(dgvRow, BuffS, dgvCol) = False Then
                                        e.Cancel = True
                                    Else

                                        sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)

                                    End If

                                Else
                                    '-------------------------------------------------------------------------------------------------------------
                                    '小数点以下は丸める
                                    '-------------------------------------------------------------------------------------------------------------

                                    If CSng(NumText) >= 0 And _
                                        CSng(NumText) <= dgvSensor.Item("FULL_SCALE", dgvRow).Value Then
                                        ' Example: with FULL_SCALE_l 10, an entry of 10.0 is not
                                        ' greater than 10, so it takes the low-range settings and
                                        ' sets ALARMisL.
                                        If CSng(NumText) > dgvSensor.Item("FULL_SCALE_l", dgvRow).Value Then
                                            DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                            DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                            dgvSensor.Item("ALARMisL", dgvRow).Value = False
                                        Else
                                            DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                            DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                            dgvSensor.Item("ALARMisL", dgvRow).Value = True
                                        End If

                                        '小数点以下は丸める
                                        BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                        '------------------------------
                                        '最大、最小のチェック
                                        If CheckMaxMin(dgvRow, BuffS, dgvCol) = False Then
                                            e.Cancel = True
                                        Else
                                            sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)

                                        End If
                                    Else
                                        e.Cancel = True
                                    End If

                                End If

                            ' STEL uses the same two modes, with STELisL as the range flag.
                            Case 2  'STEL
                                If dgvSensor.Item("FULL_SCALE_l", dgvRow).Value <> -101 AndAlso _
                                    dgvSensor.Item("UNIT", dgvRow).Value <> dgvSensor.Item("UNIT_l", dgvRow).Value Then
                                    '-------------------------------------------------------------------------------------------------------------
                                    '濃度欄
                                    '-------------------------------------------------------------------------------------------------------------

                                    '値が表示か表示外で小数点から取得
                                    If dgvSensor.Item("STELisL", dgvRow).Value = False Then
                                        DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                    Else
                                        DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                    End If

                                    '表示している桁数で丸める
                                    BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                    '-------------------------------------------------------------------------------------------------------------

                                    '最大、最小のチェック
                                    If CheckMaxMin(dgvRow, BuffS, dgvCol) = False Then
                                        e.Cancel = True
                                    Else

                                        sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)

                                    End If

                                Else
                                    '-------------------------------------------------------------------------------------------------------------
                                    '小数点以下は丸める
                                    '-------------------------------------------------------------------------------------------------------------


                                    If CSng(NumText) > dgvSensor.Item("FULL_SCALE_l", dgvRow).Value Then
                                        ' This branch has no 0..FULL_SCALE pre-check, unlike
                                        ' Warning, Alarm and Auto Cal, so the bounds rest on
                                        ' CheckMaxMin alone. An entry not above FULL_SCALE_l,
                                        ' including a negative one, takes the low-range settings.
                                        DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                        dgvSensor.Item("STELisL", dgvRow).Value = False
                                    Else
                                        DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                        dgvSensor.Item("STELisL", dgvRow).Value = True
                                    End If

                                    '表示している桁数で丸める
                                    BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                    '-------------------------------------------------------------------------------------------------------------

                                    '最大、最小のチェック
                                    If CheckMaxMin(dgvRow, BuffS, dgvCol) = True Then
                                        sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)
                                    Else
                                        e.Cancel = True
                                    End If

                                End If


                            ' TWA mirrors STEL, with TWAisL as the range flag and no 0..FULL_SCALE
                            ' pre-check in its second mode.
                            Case 3  'TWA
                                If dgvSensor.Item("FULL_SCALE_l", dgvRow).Value <> -101 AndAlso _
                                    dgvSensor.Item("UNIT", dgvRow).Value <> dgvSensor.Item("UNIT_l", dgvRow).Value Then
                                    '-------------------------------------------------------------------------------------------------------------
                                    '濃度欄
                                    '-------------------------------------------------------------------------------------------------------------

                                    '値が表示か表示外で小数点から取得
                                    If dgvSensor.Item("TWAisL", dgvRow).Value = False Then
                                        DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                    Else
                                        DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                    End If


                                    '表示している桁数で丸める
                                    BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                    '-------------------------------------------------------------------------------------------------------------

                                    '最大、最小のチェック
                                    If CheckMaxMin(dgvRow, BuffS, dgvCol) = False Then
                                        e.Cancel = True
                                    Else
                                        sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)

                                    End If
                                Else
                                    '-------------------------------------------------------------------------------------------------------------
                                    '小数点以下は丸める
                                    '-------------------------------------------------------------------------------------------------------------

                                    If CSng(NumText) > dgvSensor.Item("FULL_SCALE_l", dgvRow).Value Then
                                        DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                        dgvSensor.Item("TWAisL", dgvRow).Value = False
                                    Else
                                        DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                        dgvSensor.Item("TWAisL", dgvRow).Value = True
                                    End If

                                    '表示している桁数で丸める
                                    BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                    '-------------------------------------------------------------------------------------------------------------

                                    '最大、最小のチェック
                                    If CheckMaxMin(dgvRow, BuffS, dgvCol) = True Then
                                        sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)
                                    Else
                                        e.Cancel = True
                                    End If

                                End If


                            ' Auto Cal checks the raw typed text with CheckAutoCalRange before
                            ' rounding, rather than checking the rounded value with CheckMaxMin as
                            ' the alarm columns do.
                            Case 4  'Auto Cal
                                If dgvSensor.Item("FULL_SCALE_l", dgvRow).Value <> -101 AndAlso _
                                    dgvSensor.Item("UNIT", dgvRow).Value <> dgvSensor.Item("UNIT_l", dgvRow).Value Then
                                    '-------------------------------------------------------------------------------------------------------------
                                    '濃度欄
                                    '-------------------------------------------------------------------------------------------------------------

                                    '値が表示か表示外で小数点から取得
                                    If dgvSensor.Item("AUTO_CALisL", dgvRow).Value = False Then
                                        DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                    Else
                                        DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                        DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                    End If

                                    '-------------------------------------------------------------------------------------------------------------
                                    '最大、最小のチェック
                                    '-------------------------------------------------------------------------------------------------------------
                                    If CheckAutoCalRange(dgvRow, NumText) = True Then

                                        '表示している桁数で丸める
                                        BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                        '(AutoCalibration)次回のデータを作成
                                        sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)
                                    Else
                                        e.Cancel = True
                                    End If

                                Else

                                    ' In the second mode, the entry must first lie between 0 and
                                    ' FULL_SCALE; the range flag is then set from FULL_SCALE_l in
                                    ' the same way as for Warning.
                                    If CSng(NumText) >= 0 And CSng(NumText) <= dgvSensor.Item("FULL_SCALE", dgvRow).Value Then
                                        '-------------------------------------------------------------------------------------------------------------
                                        '小数点以下は丸める
                                        '-------------------------------------------------------------------------------------------------------------

                                        If CSng(NumText) > dgvSensor.Item("FULL_SCALE_l", dgvRow).Value Then
                                            dgvSensor.Item("AUTO_CALisL", dgvRow).Value = False
                                            DxSuuryou = dgvSensor.Item("DIGIT", dgvRow).Value
                                            DxPoint = dgvSensor.Item("POINT", dgvRow).Value
                                        Else
                                            dgvSensor.Item("AUTO_CALisL", dgvRow).Value = True
                                            DxSuuryou = dgvSensor.Item("DIGIT_l", dgvRow).Value
                                            DxPoint = dgvSensor.Item("POINT_l", dgvRow).Value
                                        End If

                                        '-------------------------------------------------------------------------------------------------------------
                                        '最大、最小のチェック
                                        '-------------------------------------------------------------------------------------------------------------
                                        If CheckAutoCalRange(dgvRow, NumText) = True Then

                                            '表示している桁数で丸める
                                            BuffS = g_ClsOther.CreateDenstSend(NumText, DxSuuryou)

                                            '(AutoCalibration)次回のデータを作成
                                            sender.text = g_ClsOther.GasValueAtFormat(BuffS, DxPoint)

                                        Else
                                            ' A value inside full scale can still fail the Auto
                                            ' Cal range check, and it is rejected here.
                                            e.Cancel = True
                                        End If

                                    Else
                                        e.Cancel = True
                                    End If

                                End If


                            ' The channel-map numbers 1 to 6 are kept as a set of slots across
                            ' rows 0 to 5. Moving one row to a new slot shifts the rows in between
                            ' by one, so that if the six rows held 1 to 6 once each beforehand,
                            ' they still do.
                            Case 6  'ChannelMap
                                ChLMap = CInt(NumText)
                                ' The old slot comes from the stored original text, not from the
                                ' cell, because the cell's value is the one being changed.
                                LArray1 = CInt(m_dgvSensorOrgStr)
                                If (ChLMap >= 1 And ChLMap <= 6) Then
                                    ' Example: moving a row from slot 2 to slot 5 lowers every
                                    ' other row holding 2 to 5 by one, so 3→2, 4→3, 5→4, and the
                                    ' edited row then takes 5 when the handler commits.
                                    If ChLMap > LArray1 Then
                                        For Y = 0 To 5
                                            If dgvRow <> Y Then
                                                If dgvSensor.Item("CHANNEL_MAP", Y).Value <= ChLMap And _
                                                    dgvSensor.Item("CHANNEL_MAP", Y).Value >= LArray1 Then

                                                    ' These writes to other rows happen while
                                                    ' m_DoNotExec is raised, so they are not validated
                                                    ' themselves.
                                                    dgvSensor.Item("CHANNEL_MAP", Y).Value = CInt(dgvSensor.Item("CHANNEL_MAP", Y).Value) - 1
                                                End If
                                            End If
                                        Next Y
                                    ElseIf ChLMap < LArray1 Then
                                        For Y = 0 To 5
                                            If dgvRow <> Y Then
                                                If dgvSensor.Item("CHANNEL_MAP", Y).Value <= LArray1 And _
                                                    dgvSensor.Item("CHANNEL_MAP", Y).Value >= ChLMap Then

                                                    ' Example: moving from slot 5 to slot 2 raises the
                                                    ' other rows holding 2 to 5 by one, so 2→3, 3→4,
                                                    ' 4→5.
                                                    dgvSensor.Item("CHANNEL_MAP", Y).Value = CInt(dgvSensor.Item("CHANNEL_MAP", Y).Value) + 1
                                                End If
                                            End If
                                        Next Y
                                    Else
                                        ' The slot is unchanged, so no other row moves.
                                        dgvSensor.Item("CHANNEL_MAP", dgvRow).Value = ChLMap
                                    End If
                                Else
                                    ' A slot outside 1 to 6 is rejected; the cell is then restored
                                    ' and no other row has been touched.
                                    e.Cancel = True
                                End If

                                '-1にし処理回数を一回にする
                                If e.Cancel = False Then m_dgvSensorOrgStr = -1

                            ' Any numeric entry is accepted for this column with no further check.
                            Case 14 'Alarm buz
                            Case 15 'Back Ground
                                Try
                                    ' CInt rounds the text to a whole number, so 3.4 becomes 3 and
                                    ' passes while 3.6 becomes 4 and is rejected. Text too large
                                    ' for an Integer throws and is caught below as a rejection.
                                    Tmp = CInt(NumText)
                                    If Tmp < 0 Or _
                                        Tmp > 3 Then
                                        e.Cancel = True
                                    End If
                                Catch ex As System.Exception
                                    e.Cancel = True
                                End Try


                            ' This case is reached only from the numeric branch, so a date is
                            ' accepted only if it is numeric text at least 6 characters long that
                            ' isValidateDate also accepts; text with separators such as slashes is
                            ' never numeric and is rejected further down.
                            Case 16 'Calibration Date
                                If Len(NumText) < 6 Then
                                    e.Cancel = True
                                ElseIf (g_ClsOther.isValidateDate(NumText) = False) Then
                                    e.Cancel = True
                                End If

                        End Select
                    Else
                        ' Non-numeric text is accepted only if it contains the "*****" marker.
                        If InStr(NumText, "*****") <> 0 Then
                            ' The marker is valid only in the Auto Cal column (column 5); any
                            ' other column rejects it.
                            If dgvCol <> 5 Then
                                e.Cancel = True
                            End If
                            Select Case dgvCol
                                Case 5  'Auto Cal
                                    ' Any text containing the marker is normalised to exactly
                                    ' "*****", and the low-range flag is cleared so that the
                                    ' cleared Auto Cal value is not treated as low-range.
                                    sender.text = "*****"
                                    dgvSensor.Item("AUTO_CALisL", dgvRow).Value = False
                            End Select
                        Else
                            e.Cancel = True
                        End If

                    End If
                Else

                    ' Blank text is treated the same way as the marker: Auto Cal becomes "*****",
                    ' and every other column rejects it.
                    If dgvCol <> 5 Then
                        e.Cancel = True
                    End If
                    Select Case dgvCol
                        Case 5  'Auto Cal
                            sender.text = "*****"
                            dgvSensor.Item("AUTO_CALisL", dgvRow).Value = False
                    End Select

                End If


                ' Every path ends here. Either the checked and formatted editor text is stored in
                ' the cell, or the original text is written back so that a rejected entry leaves
                ' no trace.
                If e.Cancel = False Then
                    dgvSensor.Item(dgvCol, dgvRow).Value = sender.text
                    ' The form is marked as modified only when a value is accepted here; a
                    ' rejection leaves the flag untouched at this point.
                    m_IsModify = True
                Else
                    ' This writes back the text kept in m_dgvSensorOrgStr. After a successful
                    ' channel-map change that field is -1, but the cell is written only when the
                    ' edit was rejected, and in that case the -1 has not been set.
                    dgvSensor.Item(dgvCol, dgvRow).Value = m_dgvSensorOrgStr
                End If

                ' The flag is lowered only at the end of this branch, after the final cell write,
                ' so the write above is also skipped by validation.
                m_DoNotExec = False
            End If


        End If

    End Sub

    ''' <summary>
    ''' Cells painted with the row-header background colour are treated as read-only: the edit is
    ''' cancelled before it starts, so none of the checks above run for them.
    ''' </summary>
    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit
        If dgvSensor.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
            e.Cancel = True
            Return
        End If
    End Sub

    ''' <summary>
    ''' AlarmCheck runs after every finished edit, and m_IsModify is set here whether or not the
    ''' validation accepted the new value.
    ''' </summary>
    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit
        AlarmCheck()
        m_IsModify = True
    End Sub

End Class
