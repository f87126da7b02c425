''' <summary>
''' The binary trend files (.Das) under &lt;data file&gt;_Trend\&lt;serial&gt;\&lt;folder&gt;\. Each record is
''' 34 bytes: the sample time as a Date (8), one Single reading per sensor 1..6 (24) and a Short
''' flag word (2) whose bit n is set when sensor n+1 reads in its low range or an event. Record n
''' (1, 2, ...) starts at byte (n - 1) * 34 + 1. An unused reading is 0, so a real reading of 0 is
''' stored as -100 (frmTrend.GetLogDataFile swaps them back).
''' </summary>
Public Module modTrendFile

    Public Const TREND_RECORD_SIZE As Integer = 34
    Private Const TREND_SENSOR_COUNT As Integer = 6

    '---------------------------------------------------
    ' Purpose: Make a serial number or name usable as a file or folder name
    '
    ' Accepts: name: the text
    '
    ' Returns: the text with \ / : * ? " < > | and control characters turned into "_"
    '---------------------------------------------------
    Public Function ValideName(ByVal name As String) As String
        If name Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder(name.Length)
        For Each c As Char In name
            If c < " "c OrElse "\/:*?""<>|".IndexOf(c) >= 0 Then
                sb.Append("_"c)
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    '---------------------------------------------------
    ' Purpose: Write one reading into the open trend file
    '
    ' Accepts: count: record number (1 = first sample)
    '          fileNo: file number opened with FileOpen in Binary mode
    '          gasNo: sensor 1..6
    '          value: the reading
    '          dt: the sample time
    '          alarm: flag bits or-ed into the record's flag word
    '
    ' Returns: None
    '---------------------------------------------------
    Public Sub PutData(ByVal count As Long, ByVal fileNo As Integer, ByVal gasNo As Integer, ByVal value As Single, ByVal dt As Date, ByVal alarm As Short)
        If count < 1 Or gasNo < 1 Or gasNo > TREND_SENSOR_COUNT Then Exit Sub

        Dim recPos As Long = (count - 1) * TREND_RECORD_SIZE + 1
        Dim flags As Short = 0

        ' The flag word keeps the bits already written by the other sensors of this record.
        If LOF(fileNo) >= recPos - 1 + TREND_RECORD_SIZE Then
            FileGet(fileNo, flags, recPos + TREND_RECORD_SIZE - 2)
        End If
        flags = flags Or alarm

        ' 0 means "no reading" in the file, so a real 0 is stored as -100.
        If value = 0 Then value = -100

        FilePut(fileNo, dt, recPos)
        FilePut(fileNo, value, recPos + 8 + (gasNo - 1) * 4)
        FilePut(fileNo, flags, recPos + TREND_RECORD_SIZE - 2)
    End Sub

    '---------------------------------------------------
    ' Purpose: Read one reading back from the open trend file
    '
    ' Accepts: count: record number (1 = first sample)
    '          fileNo: file number opened with FileOpen in Binary mode
    '          gasNo: sensor 1..6
    '          value: gets the reading (-101 when there is none)
    '          lo: gets True when the sensor's flag bit is set
    '
    ' Returns: None
    '---------------------------------------------------
    Public Sub GetData(ByVal count As Integer, ByVal fileNo As Integer, ByVal gasNo As Integer, ByRef value As Single, ByRef lo As Boolean)
        Dim recPos As Long = CLng(count - 1) * TREND_RECORD_SIZE + 1
        Dim flags As Short = 0

        value = -101
        lo = False
        If count < 1 Or gasNo < 1 Or gasNo > TREND_SENSOR_COUNT Then Exit Sub
        If LOF(fileNo) < recPos - 1 + TREND_RECORD_SIZE Then Exit Sub

        FileGet(fileNo, value, recPos + 8 + (gasNo - 1) * 4)
        FileGet(fileNo, flags, recPos + TREND_RECORD_SIZE - 2)

        If value = 0 Then
            value = -101
        ElseIf value = -100 Then
            value = 0
        End If
        lo = (flags And CShort(2 ^ (gasNo - 1))) <> 0
    End Sub

End Module
