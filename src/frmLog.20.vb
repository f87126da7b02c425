Option Strict Off
Option Explicit On
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' GX-6000: lists the settings that differ between the previous and this setting record.
    ''' Both strings are the hex dump GX6000.SetSettingData stores in SETTING_EVENT.SETTINGDATA:
    ''' two hex digits per byte for record bytes 11 to 255 (bytes 0 to 10 are the change date and
    ''' PNO). Each changed byte gives one entry "label" & vbTab & "変更", like the CX-5 form.
    ''' The first row is compared with all 'F' (erased flash), so every byte not FF is listed.
    ''' </summary>
    Public Sub getChangeData(ByVal oldDat As String, ByVal newDat As String, ByRef chgDat() As String, ByRef cnt As Integer)
        Dim i As Integer
        Dim num As Integer

        num = Len(newDat) \ 2
        ReDim chgDat(num)
        cnt = 0

        For i = 0 To num - 1
            If Mid(oldDat, i * 2 + 1, 2) <> Mid(newDat, i * 2 + 1, 2) Then
                chgDat(cnt) = "設定データ Byte" & (i + 11) & vbTab & "変更" : cnt = cnt + 1
            End If
        Next

        ' Trimmed on the way out as in the CX-5 form; a one-element array when nothing changed.
        If cnt > 0 Then
            ReDim Preserve chgDat(cnt)
        Else
            ReDim chgDat(0)
        End If
    End Sub

End Class
