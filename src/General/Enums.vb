Namespace General

    ''' <summary>
    ''' Level of a line for frmMain.WriteLogList (1 = shown in the log list).
    ''' </summary>
    Public Enum EnumLogLevel As Short
        WARNING = 1
    End Enum

    ''' <summary>
    ''' The station's password switch (BaseCradle.PasswordOnOff).
    ''' </summary>
    Public Enum EnumPasswordOnOff
        OFF = 0
        [ON] = 1
    End Enum

End Namespace
