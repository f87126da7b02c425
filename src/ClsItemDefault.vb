''' <summary>
''' Default item values used in SQL conditions.
''' </summary>
Public Class ClsItemDefault

    ' PARAM.SENSOR_TYPEn of an empty sensor slot ("no sensor" is 16, as the detectors report it)
    Public Enum SensorType
        NON = 16
    End Enum

End Class
