Imports Microsoft.Win32


Partial Public Class GX6000
    Inherits BaseDevice

#Region "Definitions"

    Private Structure GasAlarmValuesType
        Dim SeqNo As Long
        Dim GasNo As Integer                'int32 GasNo
        Dim Dates As Date                   'double Dates
        Dim Events As Integer               'int32 events
    End Structure

    Private Structure GasIntervalBaseInfoType
        Dim Names As String                 'binary[ 21 characters ]

        Dim LogNo As Long                   'int64 LogNo

        Dim Dates As Date                   'double Dates
        Dim Last As Date                    'double Last
        Dim UserID As String                'binary[20] UserID
        Dim StationID As String             'binary[50] StationID
        Dim SerialNo As String              'binary[21] SerialNo

        Dim FolderID As String              'binary[21] FolderID
        Dim Interval As Long                'int64 Interval
        Dim Sampling As Integer             'int8 Sampling
        Dim BarHole As Boolean                'int8 BarHole
        Dim Dcount As Long                   'int64 count

        Dim LunchBreak As Integer           'int8 LunchBreak

        'LELは4byte
        Dim LEL_lo As Long                  'int8 LEL_lo
        Dim LEL_hi As Long                  'int8 LEL_hi

        'ppmは4byte
        Dim ppm_lo As Long                  'int8 ppm_lo
        Dim ppm_hi As Long                  'int8 ppm_hi

        'volは4byte
        Dim vol_lo As Long                  'int8 vol_lo
        Dim vol_hi As Long                  'int8 vol_hi
    End Structure

    Private Structure GasHistoryValuesType
        Dim SeqNo As Long                   'int64 SeqNo
        Dim Before As Single                'float Before
        Dim After As Single                 'float After
        Dim GasName As String               'binary[ 21 characters ] GasName
        Dim BumpJudge As Integer            'int8  BumpJudge
        Dim LunchBreak As Integer           'int8 LunchBreak
        Dim FullScale As Single             'float FullScale
        Dim Digit As Single                 'float Digit
        Dim point As Integer                'int8 point
        Dim unit As String                  'binary[ 6 characters ] unit
        Dim Ratio As Single                 'float Ratio
        Dim LoFlag As Short                 'int8 Alaem，lo_Flag
        Dim LifeWarning As Short
        Dim Change_l As Single              ':8 Alarm, Change_l:float       : update 9/20 1.0.3.22
        Dim Factor_l As Single              ':8 Alarm, Factor_l:float       : update 9/20 1.0.3.22
        Dim FullScale_l As Single           ':8 Alarm, FullScale_l:float    : update 9/20 1.0.3.22
        Dim Degit_l As Single               ':8 Alarm, Degit_l:float        : update 9/20 1.0.3.22
        Dim Point_l As Integer              ':8 Alarm, Point_l:int8         : update 9/20 1.0.3.22
        Dim Unit_l As String                ':8 Alarm, Unit_l:binary[6]     : update 9/20 1.0.3.22
    End Structure

    Private Structure GasIntervalListDataType
        Dim Names As String                 'binary[ 21 characters ]

        Dim FullScale As Single             'float FullScale
        Dim Digit As Single                 'float Digit
        Dim Points As Integer                'int8 point
        Dim Units As String                  'binary[ 6 characters ] unit


        Dim Avr As Single                   'リストアップデータの平均値
        Dim Max As Single                   'int32 Max
        Dim Min As Single                   'int32 Min

        'limは16byte
        Dim MaxDate As Date                 'double MaxDate
        Dim MinDate As Date                 'double MinDate

        Dim Enabled As Boolean              'Activated Gas is True

        'Alarmは2byte
        Dim Warning As Single
        Dim Alarm As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim AlarmLoFlag As Short           'int8 lo_Flag

        Dim Change_l As Single      ':8 Alarm, Change_l:float       : update 9/20 1.0.3.22
        Dim Factor_l As Single      ':8 Alarm, Factor_l:float       : update 9/20 1.0.3.22
        Dim FullScale_l As Single   ':8 Alarm, FullScale_l:float    : update 9/20 1.0.3.22
        Dim Degit_l As Single       ':8 Alarm, Degit_l:float        : update 9/20 1.0.3.22
        Dim Point_l As Integer      ':8 Alarm, Point_l:int8         : update 9/20 1.0.3.22
        Dim Unit_l As String        ':8 Alarm, Unit_l:binary[6]     : update 9/20 1.0.3.22

        Dim Ratio As Single         'セルの色用

        '4.0e以降 add start
        Dim CanInsert As Boolean
        '4.0e以降 add end
    End Structure

    Private Structure SnapValuesType
        Dim SeqNo As Long                   'int64 SeqNo
        Dim Values As Single                'float
        Dim Events As Single                'float
    End Structure

    Private Structure LastIDType
        Dim UserID As String                'binary[20] UserID
        Dim StationID As String             'binary[50] StationID
        Dim SerialNo As String
    End Structure

    Private Structure ChangeSettingType
        Dim SeqNo As Long
        Dim ChangeDate As Date
        Dim Pno As String
        Dim SettingData As String
    End Structure

#End Region
    ''' <summary>
    ''' Parses CRLF-terminated rows into StationID.Read.List in row order, starting at index 0. Text
    ''' after the last CRLF is never read, and entries past the last row keep their old values.
    ''' </summary>
    Private Sub Csv2StationList(ByVal sep As String, ByVal Sstr As String)
        Dim tmpstr() As String
        Dim i As Integer = 0
        Do
            Dim pos As Integer = InStr(Sstr, vbCrLf)
            If pos = 0 Then
                Exit Do
            End If
            Dim tmp As String = Mid(Sstr, 1, pos - 1)
            ' sep binds to the Char overload of Split, so only its first character splits the row;
            ' a value containing that character is cut short.
            tmpstr = tmp.Split(sep)
            ' Only the second field is stored and field 0 is ignored. A row with no separator
            ' throws here.
            StationID.Read.List(i) = tmpstr(1)
            i = i + 1
            ' Starting at pos + 1 keeps the LF of the CRLF, which lands in field 0 of the next row
            ' and so never reaches the list.
            Sstr = Mid(Sstr, pos + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Writes exactly 128 rows as number, sep, name, numbered from 1. Every row ends in CRLF, so
    ''' Csv2UserList reads the last row too. Example with sep ",": index 0 holding "A" gives "1,A"
    ''' plus CRLF.
    ''' </summary>
    Private Function UserList2Csv(ByVal sep As String) As String
        Dim Csv As String = ""
        For i As Integer = 0 To 127
            ' & binds looser than +, so i + 1 is added as a number before it is joined as text.
            Csv &= i + 1 & sep & UserID.Read.List(i) & vbCrLf
        Next
        Return Csv
    End Function

    ''' <summary>
    ''' Reads the row format written by UserList2Csv. Reading stops once List.Length entries are
    ''' filled, so extra rows are dropped, and entries past the last row keep their old values.
    ''' </summary>
    Private Sub Csv2UserList(ByVal sep As String, ByVal Ustr As String)
        Dim tmpstr() As String
        Dim i As Integer = 0
        Do
            Dim pos As Integer = InStr(Ustr, vbCrLf)
            If pos = 0 Then
                Exit Do
            End If
            Dim tmp As String = Mid(Ustr, 1, pos - 1)
            tmpstr = tmp.Split(sep)
            ' The row number in field 0 is not used; rows are stored by their order in the text,
            ' not by that number.
            UserID.Read.List(i) = tmpstr(1)
            i = i + 1
            If i = UserID.Read.List.Length Then
                Exit Do
            End If
            Ustr = Mid(Ustr, pos + 1)
        Loop
    End Sub

End Class
