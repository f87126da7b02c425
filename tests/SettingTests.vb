Imports DockingPC2
Imports DockingPC2.General

Public Class SettingTests
    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    ''' <summary>
    ''' A new Setting on the same ini file shows the values were written. A return of 0 from
    ''' WriteSetting and ReadSetting is what the test expects on success. CanCalibration is set back
    ''' to True at the end for later tests.
    ''' </summary>
    <Fact> Public Sub ProgramSettingsAndRightsSurviveARestart()
        g_Setting.CanCalibration = False
        g_Setting.LogListSaveFile = True
        Assert.Equal(0, g_Setting.WriteSetting())

        Dim again As New Setting(g_Setting.IniFileName)
        Assert.Equal(0, again.ReadSetting())
        Assert.False(again.CanCalibration)
        Assert.True(again.LogListSaveFile)
        g_Setting.CanCalibration = True
        g_Setting.WriteSetting()
    End Sub

    <Fact> Public Sub MessagesReadAsSentencesWithTheirValuesFilledIn()
        ' FormatMessage puts "3" in place of $1. The checks show that the key resolved to text and
        ' that the placeholder was filled.
        Dim text As String = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), "3")
        Assert.DoesNotContain("Message573", text)
        Assert.DoesNotContain("$1", text)
        Assert.Contains("3", text)
    End Sub
End Class
