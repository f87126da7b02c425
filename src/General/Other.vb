' Gathers general-purpose helpers: environment and UI lookups, bit-string and number formatting,
' file and database utilities, and the encoding and display of gas readings and device events. The
' readings code shares one convention: readings are Singles, and negative values such as -101,
' -118 and -121 stand in for non-numeric states. These are turned into text or hex codes when
' sending (GasValueAtFormatSendPoint, Hex4format) and parsed back (CheckToGasValuePoint,
' CheckToEventValue). GasValueAtFormat, EventColor and RangeFormat then render them. ppm2code and
' code2ppm form a reversible scale used on both the send and receive paths. GasValueAtFormat also
' writes the shared EventType state as a side effect.
Option Explicit On

Imports System.IO
Imports Microsoft.Win32
Imports JRO

Namespace General
Public Class Other

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets Os through the ByRef argument and returns True only for the Win32NT platform family.
    ''' The Win32Windows family returns False. Any other platform leaves Os empty and returns the
    ''' default False.
    ''' </summary>
    Public Function getOs(ByRef Os As String) As Boolean
        Dim Env As OperatingSystem
        Env = System.Environment.OSVersion
        ' Starts empty, so any version not matched below (for example an unlisted Win9x minor
        ' version) comes back as "".
        Os = ""
        With Env
            Select Case .Platform
                Case PlatformID.Win32Windows
                    Select Case .Version.Minor
                        Case 0
                            Os = "Win95"
                        Case 10
                            ' Inside the minor-10 branch, only build "2222" is told apart from the
                            ' other builds.
                            Select Case .Version.Build.ToString
                                Case "2222"
                                    Os = "Win98SE"
                                Case Else
                                    Os = "Win98"
                            End Select
                        Case 90
                            Os = "WinME"
                    End Select
                    getOs = False
                Case PlatformID.Win32NT
                    Select Case .Version.Major
                        Case 3
                            Os = "WinNT3.51"
                        Case 4
                            Os = "WinNT4.0"
                        Case 5
                            ' Under major version 5, minor 0 gives "Win2000" and every other minor
                            ' gives "WinXP". Major versions above 5 leave Os empty while still
                            ' returning True.
                            Select Case .Version.Minor
                                Case 0
                                    Os = "Win2000"
                                Case Else
                                    Os = "WinXP"
                            End Select
                    End Select
                    getOs = True
            End Select
        End With
    End Function

    ''' <summary>
    ''' A missing file is silently skipped, so the image list keeps its current count and any
    ''' index-based lookups are not shifted by an error.
    ''' </summary>
    Friend Sub AddBmpToImageList(ByRef imgList As ImageList, ByVal fileName As String)
        Dim TmpBmp As Bitmap
        If File.Exists(fileName) = False Then
            Exit Sub
        End If
        TmpBmp = New Bitmap(fileName)
        imgList.Images.Add(TmpBmp)
    End Sub

    '
    ' 指定したノード名のものがどこにあるか検索する
    '
    Friend Function GetTreeViewNodeIndex(ByVal treeNodes As TreeNodeCollection, ByVal nodeName As String) As Integer
        ' Searches only the given collection, not child nodes. It returns the zero-based index of
        ' the first node whose Text matches, or -1 when there is no match.
        Dim chiNum As Integer = treeNodes.Count
        Dim i As Integer
        For i = 1 To chiNum
            If treeNodes(i - 1).Text = nodeName Then
                Return i - 1
            End If
        Next
        Return -1
    End Function

    '
    ' コントローラを名前で検索する
    ' 
    Friend Function GetControlByName(ByVal chiContorls As Control.ControlCollection, ByVal chiName As String) As Control
        ' Searches only the direct children of the collection, not nested containers, and returns
        ' the first control whose Name matches.
        Dim chiControl As Control
        For Each chiControl In chiContorls
            If chiControl.Name = chiName Then
                Return chiControl
            End If
        Next
        ' The name is printed only when no control matched, which helps trace lookups that return
        ' Nothing.
        Debug.Print(chiName)
        Return Nothing
    End Function

    '
    ' フォームを型で検索する（１階層下）
    '
    Friend Function GetOwnedFormByType(ByVal parForm As Form, ByVal formType As Type) As Form
        ' Uses exact type identity with Is, so a form of a derived type does not match. Only forms
        ' directly owned by parForm are checked.
        Dim chiForm As Form
        For Each chiForm In parForm.OwnedForms
            If chiForm.GetType Is formType Then
                Return chiForm
            End If
        Next
        Return Nothing
    End Function

    '
    ' 指定したプリンタが存在するかの調査
    '
    Friend Function ExistPrinter(ByVal checkPrinterName As String) As Boolean
        Dim printerName As String
        ' Compares the name exactly against each installed printer name and stops at the first
        ' match.
        For Each printerName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If printerName = checkPrinterName Then
                Return True
            End If
        Next
        Return False
    End Function

    '
    ' 10進->2進変換
    '
    Friend Function Dec2Bin(ByVal hexNum As Integer) As String
        ' Builds the string from the least significant bit upward by prepending. For example, 6
        ' gives "0", then "10", then "110". Zero or negative input skips the loop and returns "".
        Dim retStr As String = ""
        Dim workNum As Integer = hexNum
        Do While workNum > 0
            If (workNum Mod 2) = 0 Then
                retStr = "0" + retStr
            Else
                retStr = "1" + retStr
            End If
            ' Int floors the halved value, so 7/2 = 3.5 becomes 3 and the loop shifts one bit per
            ' pass.
            workNum = CInt(Int(workNum / 2))
        Loop
        Return retStr
    End Function
    '
    ' 2進->10進変換
    '
    Friend Function Bin2Dec(ByVal binStr As String) As Integer
        ' Reads left to right, doubling the total and adding 1 for each "1". Any other character
        ' counts as 0, so "110" gives 6 and "1a1" gives 5. An empty string returns 0.
        Dim retInt As Integer = 0
        Dim i As Integer
        For i = 1 To Len(binStr)
            retInt *= 2
            If Mid(binStr, i, 1) = "1" Then
                retInt += 1
            End If
        Next
        Return retInt
    End Function
    ' 
    ' ビット列の１の数
    '
    Friend Function BitCnt(ByVal binStr As String) As Integer
        ' Counts only the character "1". Every other character, including "0", is ignored.
        Dim retInt As Integer = 0
        Dim i As Integer
        For i = 1 To Len(binStr)
            If Mid(binStr, i, 1) = "1" Then
                retInt += 1
            End If
        Next
        Return retInt
    End Function

    '
    ' ファイル（リソースに登録されているもの）を復活させる
    '
    '  *** この関数を使用するためには下記のものを設定しておくこと ***
    ' プロパティを変更する : ********************************
    '  ビルドアクション		Embeded Resource 
    '  カスタムツール名		(設定不可) 
    '  カスタムツール名前空間	(設定不可) 
    '  ////////////////////////
    ' 参照設定に追加    : ********************************
    ' System.Reflection
    '  ////////////////////////
    Friend Sub Resorce2File(ByVal resourceName As String, ByVal fileName As String)

        ' The resource name must be the full manifest name as built into this assembly.
        Dim a As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim strm As System.IO.Stream = a.GetManifestResourceStream(resourceName)

        ' The reader is created before the FileStream. If GetManifestResourceStream finds nothing,
        ' the BinaryReader constructor throws on the null stream before the target file is created
        ' or truncated.
        Dim reader As New System.IO.BinaryReader(strm)

        Dim readByte As Byte

        ' FileMode.Create overwrites any existing file at fileName.
        Dim fs As New System.IO.FileStream( _
            fileName, _
            System.IO.FileMode.Create)
        Dim writer As New System.IO.BinaryWriter(fs)
        ' Copies one byte at a time. The loop ends only when ReadByte raises EndOfStreamException
        ' at the end of the resource.
        Do
            Try
                '1バイト読み込む
                readByte = reader.ReadByte()
            Catch ex As System.IO.EndOfStreamException
                'ストリームの末尾に達した場合は読み込み終了
                Exit Do
            End Try
            '1バイト書き込む
            writer.Write(readByte)
        Loop

        '閉じる
        writer.Close()
        ' Closing the writer first also closes the underlying FileStream, so the file is complete
        ' on disk before the resource stream is released.
        reader.Close()

    End Sub

    '
    ' リストビューをメモリストリームに変換する
    '  text/Csv で利用する用に変換する。
    '
    Friend Function ListView2Stream(ByVal lvwOutput As ListView, _
                      ByVal titleStr As String, ByVal sep As String) As MemoryStream
        ' Output layout is the title line, then one header line of column texts, then one line per
        ' item. Each line ends with CR LF. Values are written as they are, without quoting, so a
        ' value containing sep is not escaped.
        Dim oColumn As ColumnHeader
        Dim iCount As Integer
        Dim TmpStm As New MemoryStream
        Dim writer As StreamWriter
        Dim cmtStr As String
        writer = New StreamWriter(CType(TmpStm, Stream))
        writer.Write(titleStr)
        writer.Write(vbCrLf)

        ' cmtStr is empty before the first field and becomes sep afterward, so separators go only
        ' between fields. For example, columns A and B with sep "," give "A,B" and no trailing
        ' comma.
        cmtStr = ""
        For Each oColumn In lvwOutput.Columns
            writer.Write(cmtStr)
            writer.Write(oColumn.Text)
            cmtStr = sep
        Next
        writer.Write(vbCrLf)
        Dim oLine As ListViewItem
        For Each oLine In lvwOutput.Items
            cmtStr = ""
            ' Reads subitems by column index, so every item must have at least as many subitems as
            ' the list has columns.
            For iCount = 0 To lvwOutput.Columns.Count - 1
                writer.Write(cmtStr)
                writer.Write(oLine.SubItems(iCount).Text)
                cmtStr = sep
            Next
            writer.Write(vbCrLf)
        Next
        ' Flush pushes the writer's buffered text into the MemoryStream. The writer is left open
        ' because closing it would also close the stream being returned.
        writer.Flush()
        ' Rewinds the stream so the caller reads from the first byte.
        TmpStm.Seek(0, System.IO.SeekOrigin.Begin)
        Return TmpStm

    End Function

    '
    ' 文字列が指定された文字種のみで構成されているかを返す
    '  type = 1 : Small AlphaNumeric
    '  type = 2 : Large AlphaNumeric
    '  type = 4 : Numeric
    '  type = 8 : -  *
    Friend Function IsAlphaNumeric(ByVal txt As String, ByVal type As Integer) As Boolean
        ' Builds the set of allowed characters by OR-ing flag bits. For example, type 5 allows
        ' lowercase letters and digits. Flag 16, not listed in the comment above, adds the digits
        ' 1-9 and "XYZ".
        Dim i As Integer
        Dim typStr As String = ""
        If (type And 1) = 1 Then typStr += ("abcdefghijklmnopqrstuvwxyz")
        If (type And 2) = 2 Then typStr += ("ABCDEFGHIJKLMNOPQRSTUVWXYZ")
        If (type And 4) = 4 Then typStr += ("0123456789")
        If (type And 8) = 8 Then typStr += ("- *")
        If (type And 16) = 16 Then typStr += ("123456789XYZ")

        ' Exits at the first character not in the allowed set. The check below then sees i still
        ' short of the length.
        For i = 0 To txt.Length - 1
            If InStr(typStr, txt.Substring(i, 1)) = 0 Then Exit For
        Next
        ' An empty string counts as a failure. A non-empty string passes only if every character
        ' was found in the allowed set.
        If i < txt.Length Or txt.Length = 0 Then
            Return False
        End If
        Return True
    End Function

    Friend Function DigitToFormat(ByVal val As Single, ByVal digit As Single, Optional ByVal sendform As Boolean = False) As String
        ' CStr follows the current culture, so with a comma decimal separator 0.05 becomes "0,05".
        ' The Replace below turns it into "0.05" so it can match the Case strings.
        Dim digStr As String = CStr(digit)
        Dim pTot As String = digStr
        Dim ret As String
        Dim pTot2 As String
        If sendform AndAlso DecimalComma() Then
            pTot = Replace(digStr, ",", ".")
        End If
        pTot2 = pTot
        ' Each case rounds val half up to the nearest multiple of the step by scaling, adding 0.5
        ' and truncating. For step 0.05 and val 1.234: 1.234*20 = 24.68, plus 0.5 gives 25.18,
        ' truncated to 25, divided by 20 gives "1.25". A step with no Case uses the general format
        ' of val unchanged.
        Select Case pTot2
            Case "0.01"
                ret = Format(Decimal.Truncate(CDec(val * 100 + 0.5)) / 100, "0.00")
            Case "0.02"
                ret = Format(Decimal.Truncate(CDec(val * 50 + 0.5)) / 50, "0.00")
            Case "0.05"
                ret = Format(Decimal.Truncate(CDec(val * 20 + 0.5)) / 20, "0.00")
            Case "0.1"
                ret = Format(Decimal.Truncate(CDec(val * 10 + 0.5)) / 10, "0.0")
            Case "0.2"
                ret = Format(Decimal.Truncate(CDec(val * 5 + 0.5)) / 5, "0.0")
            Case "0.5"
                ret = Format(Decimal.Truncate(CDec(val * 2 + 0.5)) / 2, "0.0")
            Case "1"
                ret = Format(Decimal.Truncate(CDec(val + 0.5)), "0")
            Case "2"
                ret = Format(Decimal.Truncate(CDec(val / 2 + 0.5)) * 2, "0")
            Case "5"
                ret = Format(Decimal.Truncate(CDec(val / 5 + 0.5)) * 5, "0")
            Case "25"
                ret = Format(Decimal.Truncate(CDec(val / 25 + 0.5)) * 25, "0")
            Case Else
                ret = Format(val, "")
        End Select
        ' Applies the same separator swap to the result, so text in send form always uses a dot.
        If sendform AndAlso DecimalComma() Then
            ret = Replace(ret, ",", ".")
        End If
        Return ret
    End Function

    Friend Function DigitToFormat2(ByVal val As Single, ByVal digit As Single) As String
        Dim pTot As String = CStr(digit)
        If DecimalComma() Then
            pTot = Replace(pTot, ",", ".")
        End If
        ' Reversing the step string makes the position of "." equal to the number of decimals plus
        ' one. For step 0.05 the reversed text is "50.0", so dd = 3, Space(2) becomes "00", and
        ' the format is "0.00".
        Dim dd As Integer = InStr(StrReverse(pTot), ".")
        If dd = 0 Then
            Return Format(val, "0")
        Else

            Return Format(val, "0." & Replace(Space(dd - 1), " ", "0"))
        End If
    End Function

    '
    ' データグリッドの幅をちょうど良い幅に変える
    '
    Friend Sub FitWidth(ByVal g As System.Drawing.Graphics, _
                        ByVal dg As System.Windows.Forms.DataGrid, _
                        ByVal dv As System.Data.DataView)
        ' Grows each visible text column to fit its header and every cell in the view. Widths only
        ' increase and are never reduced.
        Dim i As Short
        Dim c As Short
        Dim cs As System.Windows.Forms.DataGridColumnStyle
        Dim rs As System.Drawing.Size
        Dim tc As xDataGridTextBoxColumn
        c = 0
        ' c counts every column style, including skipped ones, so it stays aligned with the grid's
        ' column index used in dg.Item.
        For Each cs In dg.TableStyles(0).GridColumnStyles
            ' Matches on the full type name string, so only columns of exactly this type are
            ' resized.
            If cs.GetType.FullName = "DockingE2.General.xDataGridTextBoxColumn" Then
                ' Zero-width columns are skipped, which keeps hidden columns hidden.
                If cs.Width <> 0 Then
                    tc = CType(cs, xDataGridTextBoxColumn)
                    rs = tc.GetPrefSize(g, cs.HeaderText)
                    If cs.Width < rs.Width Then
                        cs.Width = rs.Width
                    End If
                    ' Row indexes are Short, so the view must hold no more rows than a Short can
                    ' index. DBNull cells are skipped because they cannot be turned into text.
                    For i = 0 To CShort(dv.Count - 1)
                        If Not (TypeOf dg.Item(i, c) Is System.DBNull) Then
                            rs = tc.GetPrefSize(g, CStr(dg.Item(i, c)))
                            If cs.Width < rs.Width Then
                                cs.Width = rs.Width
                            End If
                        End If
                    Next
                End If
            End If
            c = CShort(c + 1)
        Next
    End Sub

    Friend Sub CompactMDB(ByVal mdbFilename As String, ByVal mdbPassword As String)
        ' Compacts into a sibling ".tmp" file, moves the original aside to ".old", then renames
        ' the compacted copy into the original's place. The same password is applied to both
        ' databases.
        Dim newMdbFilename As String = mdbFilename & ".tmp"

        Dim oldConnStr As String = "Provider=Microsoft.Jet.OLEDB.4.0"
        oldConnStr = oldConnStr & ";Data Source=" & mdbFilename
        oldConnStr = oldConnStr & ";Jet OLEDB:Database Password=" & mdbPassword

        Dim newConnStr As String = "Provider=Microsoft.Jet.OLEDB.4.0"
        newConnStr = newConnStr & ";Data Source=" & newMdbFilename
        newConnStr = newConnStr & ";Jet OLEDB:Database Password=" & mdbPassword

        Dim objJRO As New JRO.JetEngine()
        ' The compaction target must not exist, so any leftover ".tmp" is removed first.
        ' File.Delete does nothing when the file is absent.
        System.IO.File.Delete(newMdbFilename)
        objJRO.CompactDatabase(oldConnStr, newConnStr)
        ' Removes a previous backup so the following File.Move, which cannot overwrite, succeeds.
        System.IO.File.Delete(mdbFilename & ".old")
        File.Move(mdbFilename, mdbFilename & ".old")
        File.Move(newMdbFilename, mdbFilename)
    End Sub

    '
    ' 濃度（ppm)を4桁の16進数へ変換する
    '
    Friend Function Hex4format(ByVal vals As Integer) As String
        ' Encodes a ppm value as four upper-case hex digits after scaling with ppm2code. For
        ' example, 60000 becomes code 53348, which is "D064". 100 stays 100, which is "0064".
        Dim Num_ As Integer = ppm2code(vals)
        Hex4format = Right("0000" + Hex(Num_), 4)
    End Function

    Public Function GasValueAtFormatSendPoint(ByVal dec As Boolean, ByVal GasData As Single, ByVal Points As Integer) As String
        Dim ret As String
        ' Negative readings, the sentinel range, are sent as "*****". CheckToGasValuePoint with a
        ' dec flag maps "*****" back to -121.
        If GasData >= 0 Then
            Select Case Points
                Case 0
                    ret = Format(GasData, "#0")
                Case 1
                    ret = Format(GasData, "#0.0")
                Case 2
                    ret = Format(GasData, "#0.00")
                Case 3
                    ret = Format(GasData, "#0.000")
                Case Else
                    ret = Format(GasData, "#0")
            End Select
            ' Forces a dot decimal separator in the sent text whatever the culture.
            If DecimalComma() Then
                ret = Replace(ret, ",", ".")
            End If
            ' Right-aligns to exactly five characters. For example, 3.5 at one decimal gives "
            ' 3.5". A longer result keeps only its last five characters.
            Return Right("    " + ret, 5)
        Else
            Return "*****"
        End If
    End Function

    Public Function GasValueAtFormatSendPoint(ByVal GasData As Single, ByVal Points As Integer) As String
        Dim Num_ As Integer
        Dim ret As String
        If GasData >= 0 Then
            ' Scales the reading to an integer count of the smallest decimal step. For example,
            ' 1.5 with Points 1 gives 15, then "000F". CType rounds halves to even.
            Num_ = CType(GasData / (0.1 ^ Points), Integer)
            Num_ = ppm2code(Num_)
            ret = Right("0000" + Hex(Num_), 4)
        Else
            ' Negative sentinels map to fixed codes that CheckToGasValuePoint(Datas, Point) maps
            ' back: DDDD to -121, FFFF to -101, FEFE to -118. Any other negative value is sent as
            ' "0000".
            If GasData = -121 Then
                ret = "DDDD"
            ElseIf GasData = -101 Then
                ret = "FFFF"
            ElseIf GasData = -118 Then
                ret = "FEFE"
            Else
                ret = "0000"
            End If
        End If
        Return ret
    End Function

    Public Function CheckToGasValuePoint(ByVal dec As Boolean, ByVal Datas As String, ByVal Point As Integer) As Single
        ' Reverses the decimal-text send format. In non-dec mode the text is an integer count of
        ' steps, so "15" with Point 1 gives 1.5. In dec mode the text is parsed as a decimal
        ' number directly.
        If IsNumericComma(Datas) Then
            If Not dec Then
                Return CInt(Datas) * 0.1 ^ Point
            Else
                Return CSngComma(Datas)
            End If
        Else
            ' "*****" is the text GasValueAtFormatSendPoint emits for negative readings. Any other
            ' non-numeric text becomes -101.
            If Datas = "*****" Then
                Return -121
            Else
                Return -101
            End If
        End If
    End Function

    Friend Function CheckToGasValuePoint(ByVal Datas As String, ByVal Point As Integer) As Single
        ' Expects text with a "&H" prefix, which IsNumeric and CInt accept as hexadecimal. The
        ' three sentinel codes are checked first, so they are not passed through code2ppm.
        If IsNumeric(Datas) Then
            If Datas = "&HDDDD" Then
                Return -121.0
            ElseIf Datas = "&HFEFE" Then
                Return -118.0
            ElseIf Datas = "&HFFFF" Then
                Return -101.0
            Else
                ' For example, "&H000F" with Point 1 gives 15, code2ppm leaves it at 15, and the
                ' result is 1.5. "&HD064" with Point 0 gives 60000.
                Dim tmpInt As Integer = code2ppm(CInt(Datas))
                Return tmpInt * (0.1 ^ Point)
            End If
        Else
            Return -101.0
        End If
    End Function

    Public Function CreateDenstSend(ByVal Value As Single, ByVal Desits As Single) As Single
        If Value >= 0 Then
            ' Rounds Value to the nearest multiple of Desits, with CInt rounding halves to even.
            ' For example, 1.26 with step 0.05 gives 25.2, which rounds to 25 and then 1.25.
            ' Negative values return 0.
            Dim TmpValues As Integer = CInt(Value / Desits)
            Return TmpValues * Desits
        Else
            Return 0
        End If
    End Function


    Friend Function CheckToEventValue(ByVal Datas As String) As Integer
        ' Translates a device event number into the negative codes that GasValueAtFormat and
        ' EventColor recognise. The numbers fall in blocks: 0-10, 16-25, 32-40, 48-60, 64-65 and
        ' 72-73. For example, "17" gives -131, which GasValueAtFormat shows as "Fail(Span)".
        ' Numeric values outside the blocks give -101.
        If IsNumeric(Datas) Then
            Select Case CInt(Datas)
                Case 0
                    Return -102
                Case 1
                    Return -103
                Case 2
                    Return -104
                Case 3
                    Return -105
                Case 4
                    Return -106
                Case 5
                    Return -107
                Case 6
                    Return -193
                Case 7
                    Return -194
                Case 8
                    Return -195
                Case 9
                    Return -196
                Case 10
                    Return -197
                Case 16
                    Return -130
                Case 17
                    Return -131
                Case 18
                    Return -132
                Case 19
                    Return -133
                Case 20
                    Return -134
                Case 21
                    Return -135
                Case 22
                    Return -136
                Case 23
                    Return -137
                Case 24
                    Return -138
                Case 25
                    Return -139
                Case 32
                    Return -150
                Case 33
                    Return -151
                Case 34
                    Return -152
                Case 35
                    Return -153
                Case 36
                    Return -154
                Case 37
                    Return -155
                Case 38
                    Return -156
                Case 39
                    Return -157
                Case 40
                    Return -158
                Case 48
                    Return -170
                Case 49
                    Return -171
                Case 50
                    Return -172
                Case 51
                    Return -173
                Case 52
                    Return -174
                Case 53
                    Return -175
                Case 54
                    Return -176
                Case 55
                    Return -177
                Case 56
                    Return -178
                Case 57
                    Return -179
                Case 58
                    Return -180
                Case 59
                    Return -181
                Case 60
                    Return -182
                Case 64
                    Return -108
                Case 65
                    Return -109
                Case 72
                    Return -198
                Case 73
                    Return -199
                Case Else
                    Return -101
            End Select

        End If
    End Function

    Public Function GasValueAtFormat(ByVal GasData As Single, ByVal Points As Integer) As String
        Dim ret As String = ""
        ' Matches exact sentinel values and sets EventType as a side effect, so callers read
        ' EventType right after this call. 65535, 65278 and 56797 are the decimal values of the
        ' hex codes FFFF, FEFE and DDDD, so raw undecoded codes display the same as their
        ' sentinels.
        Select Case GasData
            Case -101.0, 65535.0
                ret = "-----"
                EventType = 9 ' NON
            Case -102.0
                ret = "NORMAL"
                EventType = 1 ' ISG
            Case -103.0
                ret = "WARNING"
                EventType = 1 ' ISG
            Case -104.0
                ret = "ALARM"
                EventType = 1 ' ISG
            Case -105.0
                ret = "STEL"
                EventType = 1 ' ISG
            Case -106.0
                ret = "TWA"
                EventType = 1 ' ISG
            Case -107.0
                ret = "OVER"
                EventType = 1 ' ISG
            Case -108.0
                ret = "DOWN"
                EventType = 1 ' ISG
            Case -109.0
                ret = "PANIC"
                EventType = 1 ' ISG
            Case -193.0
                ret = "-WARNING"
                EventType = 1 ' ISG
            Case -194.0
                ret = "-ALARM"
                EventType = 1 ' ISG
            Case -195.0
                ret = "-STEL"
                EventType = 1 ' ISG
            Case -196.0
                ret = "-TWA"
                EventType = 1 ' ISG
            Case -197.0
                ret = "-OVER"
                EventType = 1 ' ISG
            Case -198.0
                ret = "-DOWN"
                EventType = 1 ' ISG
            Case -199.0
                ret = "-PANIC"
                EventType = 1 ' ISG
            Case -118.0, 65278.0
                ret = "-----"
                EventType = 9 'NON
            Case -121.0, 56797.0
                ret = "*****"
                EventType = 9 'NON
            Case -130.0
                ret = "Fail(Air)"
                EventType = 2 ' Fa1
            Case -131.0
                ret = "Fail(Span)"
                EventType = 2 ' Fa1
            Case -132.0
                ret = "Fail(Sen.)"
                EventType = 2 ' Fa1
            Case -133.0
                ' g_DevEnv selects a detailed failure label. Otherwise several failure codes share
                ' one generic label.
                If g_DevEnv = True Then
                    ret = "Fail(Com.)"
                Else
                    ret = "Fail(Sen.)"
                End If
                EventType = 2 ' Fa1
            Case -134.0
                If g_DevEnv = True Then
                    ret = "Fail(Ram)"
                Else
                    ret = "Fail(Sen.)"
                End If
                EventType = 2 ' Fa1
            Case -135.0
                If g_DevEnv = True Then
                    ret = "Fail(Rom)"
                Else
                    ret = "Fail(Sen.)"
                End If
                EventType = 2 ' Fa1
            Case -136.0
                If g_DevEnv = True Then
                    ret = "Fail(Ext.)"
                Else
                    ret = "Fail(Sen.)"
                End If
                EventType = 2 ' Fa1
            Case -137.0
                If g_DevEnv = True Then
                    ret = "Fail(Fol.)"
                Else
                    ret = "-----"
                End If
                EventType = 2 ' Fa1

            Case -138.0
                ret = "Fail(BUMP)"
                EventType = 2 ' Fa1
            Case -139.0
                ret = "Fail(iSens)"
                EventType = 2 ' Fa1
            Case -150.0
                If g_DevEnv = True Then
                    ret = "Fail(ALK.)"
                Else
                    ret = "Fail(BAT.)"
                End If
                EventType = 3 ' Fa2
            Case -151.0
                If g_DevEnv = True Then
                    ret = "Fail(NIMH)"
                Else
                    ret = "Fail(BAT.)"
                End If
                EventType = 3 ' Fa2
            Case -152.0
                ret = "Fail(FLOW)"
                EventType = 3 ' Fa2
            Case -153.0
                If g_DevEnv = True Then
                    ret = "Fail(RAM)"
                Else
                    ret = "Fail(BODY)"
                End If
                EventType = 3 ' Fa2
            Case -154.0
                If g_DevEnv = True Then
                    ret = "Fail(ROM)"
                Else
                    ret = "Fail(BODY)"
                End If
                EventType = 3 ' Fa2
            Case -155.0
                If g_DevEnv = True Then
                    ret = "Fail(FRAM)"
                Else
                    ret = "Fail(BODY)"
                End If
                EventType = 3 ' Fa2
            Case -156.0
                If g_DevEnv = True Then
                    ret = "Fail(FLA.)"
                Else
                    ret = "Fail(BODY)"
                End If
                EventType = 3 ' Fa2
            Case -157.0
                If g_DevEnv = True Then
                    ret = "Fail(CLO.)"
                Else
                    ret = "Fail(BODY)"
                End If
                EventType = 3 ' Fa2
            Case -158.0
                ret = "NORMAL"
                EventType = 3 ' Fa2
            Case -170.0
                ret = "CAL ON"
                EventType = 4 ' Atd
            Case -171.0
                ret = "CAL OFF"
                EventType = 4 ' Atd
            Case -172.0
                ret = "CLEAR"
                EventType = 4 ' Atd
            ' Codes -173 to -175 set EventType but return an empty string. UnitStr uses these same
            ' codes to choose a unit suffix.
            Case -173.0
                EventType = 4 ' Atd
            Case -174.0
                EventType = 4 ' Atd
            Case -175.0
                EventType = 4 ' Atd
            Case -176.0
                ret = "ELE ON"
                EventType = 4 ' Atd
            Case -177.0
                ret = "ELE OFF"
                EventType = 4 ' Atd
            Case -178.0
                ret = "CAT ON"
                EventType = 4 ' Atd
            Case -179.0
                ret = "CAT OFF"
                EventType = 4 ' Atd
            Case -180.0
                ret = "AIR"
                EventType = 4 ' Atd
            Case -181.0
                ret = "N2ADJ"
                EventType = 4 ' Atd
            Case -182.0
                ret = "STATION"
                EventType = 4 ' Atd
            ' Any value that is not a sentinel is treated as a reading. EventType is reset to 0
            ' and the value is formatted with 0 to 3 decimals. Other Points values give whole
            ' numbers.
            Case Else
                EventType = 0 'none
                Select Case Points
                    Case 0
                        ret = Format(GasData, "#0")
                    Case 1
                        ret = Format(GasData, "#0.0")
                    Case 2
                        ret = Format(GasData, "#0.00")
                    Case 3
                        ret = Format(GasData, "#0.000")
                    Case Else
                        ret = Format(GasData, "#0")
                End Select
        End Select
        Return ret
    End Function

    Public Function Hi2Lo(ByVal GasData As Single, ByVal Loflag As Short, _
                           ByVal Change As Single, ByVal LoDigit As Single) As Single
        Dim tmpGas As Single
        ' Loflag 1 means the value is already in the low range and is returned unchanged.
        If Loflag = 1 Then
            Return GasData
        End If
        tmpGas = GasData * Change
        ' Converts to the low range and rounds to the nearest LoDigit step. For example, 2.0 with
        ' Change 50 and LoDigit 5 gives 100/5 = 20, so 100. CLng rounds halves to even.
        Return CLng(tmpGas / LoDigit) * LoDigit
    End Function

    Friend Function EventColor(ByVal dataY As Integer) As Color
        ' dataY must fit in a Short, because CShort raises OverflowException otherwise. Codes
        ' without a Case, including -101, -158 and the -170 to -182 group, return Color.Empty.
        Select Case CShort(dataY)
            Case -102
                Return Color.MediumSeaGreen      ' NORMAL
            Case -103
                Return Color.Orange      ' WARNING
            Case -104
                Return Color.Red    ' ALARM
            Case -105
                Return Color.Salmon   ' STEL
            Case -106
                Return Color.MediumPurple      ' TWA
            Case -107
                Return Color.OrangeRed ' OVER
            Case -108
                Return Color.Tomato ' DOWN
            Case -109
                Return Color.Tomato ' PANIC
            Case -197
                Return Color.Olive
            Case -196 To -193, -199 To -198
                Return Color.Olive
            Case -139 To -130
                Return Color.Gray      ' Fa1
            Case -157 To -150
                Return Color.Gray      ' Fa2

            Case Else
                Return Color.Empty
        End Select
    End Function

    Friend Function ppm2code(ByVal dat As Integer) As Integer
        If dat > 50000 Then
            ' Values up to 50000 pass through unchanged. Above that, each 100 ppm adds one code
            ' step from 53248 upward. For example, 60000 gives 53248 + 100 = 53348. Precision
            ' above 50000 is therefore 100 ppm.
            Return CInt(53248.0# + (dat - 50000) / 100.0#)
        Else
            Return dat
        End If
    End Function

    Friend Function code2ppm(ByVal dat As Integer) As Integer
        If dat > 53248 Then
            ' Inverse of ppm2code. For example, 53348 gives 50000 + 100*100 = 60000. A code from
            ' 50001 to 53248 is returned unchanged.
            Return CInt(50000 + (dat - 53248) * 100)
        Else
            Return dat
        End If
    End Function

    Friend Function CodeUnitStr(ByVal Values As Integer) As String
        Dim TOt As String = ""
        ' Codes 0 to 4 map to unit text. Any other code returns "". StrUnitCode performs the
        ' reverse mapping.
        Select Case Values
            Case 0
                TOt = "vol%"
            Case 1
                TOt = "%LEL"
            Case 2
                TOt = "ppm"
            Case 3
                TOt = "ppb"
            Case 4
                TOt = "%"
        End Select
        Return TOt
    End Function

    Friend Function StrUnitCode(ByVal Values As String) As Integer
        ' Trims before comparing and accepts both "vol%" and "VOL%" for code 0. Other units must
        ' match case exactly.
        Dim TmpString As String = Trim(Values)
        If TmpString = "vol%" OrElse TmpString = "VOL%" Then
            Return 0
        ElseIf TmpString = "%LEL" Then
            Return 1
        ElseIf TmpString = "ppm" Then
            Return 2
        ElseIf TmpString = "ppb" Then
            Return 3
        ElseIf TmpString = "%" Then
            Return 4
        End If
    End Function

    '
    ' IR2015 Text 入力用文字キーコードチェック用関数 （取り合えず名前..chr)
    '  除け合は　スペース、半角英数、*、-
    '  Return 値は (True:除け合に一致する)
    '
    Friend Function CheckE2Chr(ByRef KeyCode As Integer, Optional ByVal OnlyDisplay As Boolean = False, Optional ByVal Quotes As Boolean = True) As Boolean
        ' Filters one typed key. Space, "-", digits and upper-case letters always pass. In input
        ' mode, lower-case letters are changed to upper case in place, so 97 ("a") becomes 65
        ' ("A"). In display mode, lower case and most printable punctuation pass, and the
        ' apostrophe (39) passes only when Quotes is True.
        Dim TmpB As Boolean = False
        If KeyCode >= 32 And KeyCode <= 126 Then
            If KeyCode = 32 Then
                TmpB = True
            End If
            If KeyCode = 45 Then
                TmpB = True
            End If
            If KeyCode >= 48 And KeyCode <= 57 Then
                TmpB = True
            End If
            If KeyCode >= 65 And KeyCode <= 90 Then
                TmpB = True
            End If
            If OnlyDisplay Then
                If KeyCode >= 97 And KeyCode <= 122 Then
                    TmpB = True
                ElseIf KeyCode >= 32 And KeyCode <= 47 Then
                    If KeyCode <> 39 Or Quotes Then
                        TmpB = True
                    End If
                ElseIf KeyCode >= 58 And KeyCode <= 64 Then
                    TmpB = True
                ElseIf KeyCode >= 91 And KeyCode <= 96 Then
                    TmpB = True
                ElseIf KeyCode = 124 Or KeyCode = 126 Then
                    TmpB = True
                End If
            Else
                If KeyCode >= 97 And KeyCode <= 122 Then
                    KeyCode -= 32
                    TmpB = True
                End If
            End If
        Else
            ' Outside printable ASCII only Backspace is allowed, so the user can still delete
            ' characters.
            If KeyCode = System.Windows.Forms.Keys.Back Then
                TmpB = True
            End If
        End If
        Return TmpB
    End Function

    '
    '   文字列が指定した書式に添っているか
    '
    Friend Function checkE2string(ByVal OrgStr As String, Optional ByVal OnlyDisplay As Boolean = False, Optional ByVal Quotes As Boolean = True) As Boolean
        ' Checks a whole string by the same rules as CheckE2Chr, with some differences. Lower case
        ' is rejected, not converted, unless OnlyDisplay is set. "{" and "}" are also allowed in
        ' display mode. The loop stops at the first rejected character. An empty string returns
        ' True.
        Dim ip As Integer
        Dim TmpOK As Boolean
        TmpOK = True
        For ip = 1 To Len(OrgStr)
            Dim code As Integer = Asc(Mid(OrgStr, ip, 1))
            ' A space at position 1 is accepted here only with Space1stOK. Otherwise it falls
            ' through, and in display mode the 32-47 punctuation branch still accepts it. For
            ' example, " A" passes with OnlyDisplay True and fails with it False.
            If (ip <> 1 Or Space1stOK) And code = 32 Then
                TmpOK = True
            ElseIf code = 45 Then
                TmpOK = True
            ElseIf code >= 48 And code <= 57 Then
                TmpOK = True
            ElseIf code >= 65 And code <= 90 Then
                TmpOK = True
            ElseIf OnlyDisplay Then
                If code >= 97 And code <= 122 Then
                    TmpOK = True
                ElseIf code >= 32 And code <= 47 Then
                    If code <> 39 Or Quotes Then
                        TmpOK = True
                    Else
                        TmpOK = False
                        Exit For
                    End If
                ElseIf code >= 58 And code <= 64 Then
                    TmpOK = True
                ElseIf code >= 91 And code <= 96 Then
                    TmpOK = True
                ElseIf code = 124 Or code = 126 Then
                    TmpOK = True
                ElseIf code = 123 Or code = 125 Then ' IR-2000系追加
                    TmpOK = True
                Else
                    TmpOK = False
                    Exit For
                End If
            Else
                TmpOK = False
                Exit For
            End If
        Next
        Return TmpOK
    End Function

    '
    ' Null Check
    '
    Friend Function ChkNulls(ByVal OrgStr As String, Optional ByVal sz As Integer = 16) As String
        ' Whitespace-only or empty input becomes sz spaces. Other text is returned untrimmed, so
        ' fixed-width fields keep their padding.
        If Len(Trim(OrgStr)) > 0 Then
            Return OrgStr
        Else
            Return Space(sz)
        End If
    End Function

    Friend Function ChkNullsQuotes(ByVal OrgStr As String, Optional ByVal sz As Integer = 16) As String
        Dim ip As Integer
        Dim ipc As Integer
        Dim TmpStr As String
        If Len(Trim(OrgStr)) > 0 Then
            TmpStr = OrgStr
        Else
            TmpStr = Space(sz)
        End If
        ' Doubles every apostrophe. For "a'b", the quote is found at position 2, the text becomes
        ' "a" & "'" & "'b", giving "a''b", and the search resumes at 4 so the inserted quote is
        ' not found again.
        ip = 1
        Do
            ipc = InStr(ip, TmpStr, "'")
            If ipc = 0 Then
                Exit Do
            End If
            TmpStr = Mid(TmpStr, 1, ipc) & Mid(TmpStr, ipc)
            ip = ipc + 2
            If ip > Len(TmpStr) Then
                Exit Do
            End If
        Loop
        Return TmpStr
    End Function

    '
    '  mm/yy to yy/mm
    '
    Friend Function SwitchRL(ByVal mm_yy As String) As String
        ' Assumes five characters with a separator in the middle. For example, "12/34" gives "34"
        ' + "/" + "12", which is "34/12".
        Return Right(mm_yy, 2) + Mid(mm_yy, 3, 1) + Left(mm_yy, 2)

    End Function

    Friend Function GasValueFormat(ByVal Points As Integer) As String
        Dim ret As String = ""
        If Points = 0 Then
            ret = "#0"
        Else
            ' Builds a format with Points zeros after the point. For example, 2 gives "#0.00".
            ret = "#0." & "".PadLeft(Points, "0"c)
        End If
        Return ret
    End Function

    Friend Function GasNameAndUnitStr(ByVal Named As String, ByVal Units As String, Optional ByVal FullScale As Single = -1, Optional ByVal point As Integer = 0) As String
        ' A blank name or "---" gives a placeholder. Otherwise the full scale, formatted with
        ' point decimals, is placed before the unit. For example, "CO", "ppm", 250 and 0 give
        ' "CO(250ppm)". The default FullScale of -1 leaves the scale out.
        If Len(Trim(Named)) > 0 And Trim(Named) <> "---" Then
            If FullScale <> -1 Then
                Return Named & "(" & Format(FullScale, GasValueFormat(point)) & Units & ")"
            Else
                Return Named & "(" & Units & ")"
            End If
        Else
            Return "---(---)"
        End If
    End Function


    ' Ratio ,CalType ,full_scale,IrHiUnit()

    Friend Function UnitStr(ByVal CATUnit As Integer, ByVal Ratio As Single, ByVal GasData As Single, _
                            ByVal FullScale As Single, ByVal IrHiUnit As String, ByVal unit As String, Optional ByVal forceLel As Boolean = False) As String
        Dim rets As String = ""
        ' With a positive Ratio, the unit comes from the calibration codes -173 to -175, and any
        ' other code gives "". Without a ratio, IrHiUnit is used only when it is set, the reading
        ' is above FullScale, and forceLel is False. Every result starts with a space.
        If Ratio > 0 Then
            Select Case CATUnit
                Case -173
                    rets = " %LEL"
                Case -174
                    rets = " ppm"
                Case -175
                    rets = " vol%"
            End Select
        Else
            If Not IrHiUnit = "" Then
                If (GasData > FullScale) And (forceLel = False) Then
                    rets = " " & IrHiUnit
                Else
                    rets = " " & unit
                End If
            Else
                rets = " " & unit
            End If
        End If
        Return rets

    End Function


    Friend Function CheckGasFullScale_(ByVal Values As String, ByVal FullScale As Single) As String
        ' AndAlso keeps CSng from running on non-numeric text. -101 in either the scale or the
        ' value shows "-----". A number outside 0 to FullScale shows "OVER". Non-numeric text, and
        ' numbers in range, are returned as given.
        If IsNumeric(Values) AndAlso -101.0 <> FullScale AndAlso -101.0 <> CSng(Values) Then
            Return IIf((CSng(Values) >= 0) And (CSng(Values) <= FullScale), Values, "OVER")
        ElseIf -101.0 = FullScale Or (IsNumeric(Values) AndAlso -101.0 = CSng(Values)) Then
            Return "-----"
        Else
            Return Values
        End If
    End Function

    Public Function CheckGasFullScale(ByVal Values As String, ByVal FullScale As Single) As String
        ' Unlike CheckGasFullScale_, a value of -101 is not treated as a sentinel. It is below 0,
        ' so it returns "OVER". Only a FullScale of -101 yields "-----".
        If IsNumeric(Values) And -101.0 <> FullScale Then
            Return IIf((CSng(Values) >= 0) And (CSng(Values) <= FullScale), Values, "OVER")
        ElseIf -101.0 = FullScale Then
            Return "-----"
        Else
            Return Values
        End If
    End Function


    Friend Sub PickupNumeric(ByVal dat As String, ByRef retstr As String, ByRef retnum As Single)
        Dim ip As Short
        Dim ips As String
        Dim retS As String
        Dim ipp As Short
        retS = ""
        ' Seeded with "0", so when no digits follow the result is 0 rather than a CSng error on
        ' empty text.
        ips = "0"
        ' Splits text such as "CH4(100%LEL)". Everything up to and including "(" is kept, and the
        ' digits and dots right after it are removed. Here retstr becomes "CH4(%LEL)" and retnum
        ' becomes 100. Without "(", the scan starts at the first character.
        ipp = CShort(InStr(dat, "(", CompareMethod.Binary))
        retS = Mid(dat, 1, ipp)
        For ip = CShort(ipp + 1) To CShort(Len(dat))
            If InStr("0123456789.", Mid(dat, ip, 1)) <> 0 Then
                ips = ips + Mid(dat, ip, 1)
            Else
                Exit For
            End If
        Next ip
        ' If the loop ran to the end, ip is one past the length, so Mid returns "" and nothing
        ' trails the prefix.
        retstr = (retS & Mid(dat, ip))
        retnum = CSng(ips)
    End Sub


    Friend Sub PickupNumeric(ByVal dat As String, ByRef retstr As String, ByRef retnum As String)
        Dim ip As Short
        Dim ips As String
        Dim retS As String
        Dim ipp As Short
        Dim DigitChar As String
        retS = ""
        ' The String variant starts empty, so it returns "" when no digits follow. It also accepts
        ' a comma as the decimal character when DecimalComma is in effect.
        ips = ""
        DigitChar = ""
        ipp = CShort(InStr(dat, "(", CompareMethod.Binary))
        retS = Mid(dat, 1, ipp)
        If DecimalComma() Then
            DigitChar = "0123456789,"
        Else
            DigitChar = "0123456789."
        End If
        For ip = CShort(ipp + 1) To CShort(Len(dat))
            If InStr(DigitChar, Mid(dat, ip, 1)) <> 0 Then
                ips = ips + Mid(dat, ip, 1)
            Else
                Exit For
            End If
        Next ip
        retstr = (retS & Mid(dat, ip))
        retnum = ips
    End Sub


    Public Function CheckPointPos(ByVal Values As String) As Integer
        ' Counts the characters after the first dot. For example, "12.345" gives 6 - 3 = 3. Text
        ' without a dot gives 0.
        If InStr(Values, ".") <> 0 Then
            Return Len(Values) - InStr(Values, ".")
        Else
            Return 0
        End If
    End Function

    ' intr 2000 event data to snap data =============
    ' Snap=True  then Snap Value            'ISG           'NON                   Fa1         'Fa2
    ' Event == &H3   OVER   = -101
    '						 WARN   = -102  =0x40=bit7					  	        1		    0,2
    '						 ALAM   = -103  =0x20=bit6                      		    2	    1,4
    '						 STEL   = -104  =0x08=bit3					              3
    '						 TWA    = -105  =0x10=bit4					              4
    '			 			 PANIC  = -106  =0x20=bit5  ISG + NON                4      11,14,17
    Public Function SnapDataSts(ByVal EventCode As Integer) As Integer
        ' &HFF is treated as no event. The bits are checked in a fixed priority order: &H8, &H10,
        ' &H80, 2, then 1, and the first set bit decides. For example, &H0A, with bits &H8 and 2
        ' set, returns -105. Values with none of these bits give -101.
        If EventCode <> &HFF Then
            If (EventCode And &H8) = &H8 Then
                Return -105
            ElseIf (EventCode And &H10) = &H10 Then
                Return -106
            ElseIf (EventCode And &H80) = &H80 Then
                Return -107
            ElseIf (EventCode And 2) = 2 Then
                Return -104
            ElseIf (EventCode And 1) = 1 Then
                Return -103
            Else
                Return -101
            End If
        Else
            Return -101
        End If
    End Function

    Public Function isValidateDate(ByVal TmpStr As String) As Boolean
        On Error GoTo ErrLabel
        ' Treats the first six characters as YYMMDD with the century "20" prefixed. An impossible
        ' month or day makes CDate fail, and On Error turns that into False.
        Dim TmpDate As Date = CDate("20" & Mid(TmpStr, 1, 2) & "/" & Mid(TmpStr, 3, 2) & "/" & Mid(TmpStr, 5, 2))
        Return True
ErrLabel:
        Return False
    End Function

    Public Function RangeFormat(ByVal GasData As Single, ByVal Point_h As Integer, ByVal FullScale As Single,
                       ByVal Point_l As Integer, ByVal FullScale_l As Single, ByVal LoFlag As Integer,
                       ByVal unit_h As String, ByVal unit_l As String,
                       Optional ByRef ret_Unit As String = "") As String

        Dim TmpStr As String
        Dim pointTmp As Integer
        Dim unitTmp As String
        ' The raw sentinel codes and their decimal equivalents give placeholder text and clear
        ' ret_Unit.
        Select Case GasData
            Case -101.0, 65535.0
                TmpStr = "-----"
                ret_Unit = ""
            Case -118.0, 65278.0
                TmpStr = "-----"
                ret_Unit = ""
            Case -121.0, 56797.0
                TmpStr = "*****"
                ret_Unit = ""

            Case Else
                ' A nonzero LoFlag selects the low-range decimals, unit and full scale. Otherwise
                ' the high-range settings are used.
                If LoFlag <> 0 Then
                    pointTmp = Point_l
                    unitTmp = unit_l
                Else
                    pointTmp = Point_h
                    unitTmp = unit_h
                End If
                Select Case pointTmp
                    Case 0
                        TmpStr = Format(GasData, "#0")
                    Case 1
                        TmpStr = Format(GasData, "#0.0")
                    Case 2
                        TmpStr = Format(GasData, "#0.00")
                    Case 3
                        TmpStr = Format(GasData, "#0.000")
                    Case Else
                        TmpStr = Format(GasData, "#0")
                End Select
                ' A FullScale of -101 blanks the result, even when the low range is selected.
                If -101.0 <> FullScale Then
                    ' A non-empty ret_Unit passed in asks for the unit back through ret_Unit. An
                    ' empty one asks for the unit appended to the text. The range check uses the
                    ' rounded text. Overflow reads "over" in the low range and "OVER" in the high
                    ' range. For example, 12.34, 1 decimal, scale 100, "ppm" and ret_Unit "" give
                    ' "12.3 ppm".
                    If ret_Unit <> "" Then
                        If LoFlag <> 0 Then
                            If CSngComma(TmpStr) >= 0 And CSngComma(TmpStr) <= FullScale_l Then
                                ret_Unit = unitTmp
                            Else
                                TmpStr = "over"
                                ret_Unit = ""
                            End If
                        Else
                            If CSngComma(TmpStr) >= 0 And CSngComma(TmpStr) <= FullScale Then
                                ret_Unit = unitTmp
                            Else
                                TmpStr = "OVER"
                                ret_Unit = ""
                            End If
                        End If
                    Else
                        If LoFlag <> 0 Then
                            TmpStr = IIf((CSngComma(TmpStr) >= 0) And (CSngComma(TmpStr) <= FullScale_l), TmpStr & " " & unitTmp, "over")
                        Else
                            TmpStr = IIf((CSngComma(TmpStr) >= 0) And (CSngComma(TmpStr) <= FullScale), TmpStr & " " & unitTmp, "OVER")
                        End If
                        ret_Unit = ""
                    End If
                Else
                    TmpStr = ""
                    ret_Unit = ""
                End If
        End Select
        Return TmpStr
    End Function

    '
    '   Real Number of Full Scale ,,  Fc = -101 then return -101(eg no span gas)
    '
    Public Function RealFc(ByVal fc As Single, ByVal Points As Integer, ByVal Point_l As Integer) As Single
        ' Converts a full scale stored with Point_l decimals to Points decimals. For example, 500
        ' with Point_l 1 and Points 2 gives 50, then 5000. -101 is passed through unchanged.
        If fc <> -101 Then
            fc = fc / (10 ^ Point_l)
            fc = fc * (10 ^ Points)
        Else
            Return -101
        End If
        Return fc
    End Function

End Class
End Namespace
