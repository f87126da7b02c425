''' <summary>
''' Kinds of device log rows InsertDeviceLog writes.
''' </summary>
Public Class CalibrationDeviceLog

    ' InsertDeviceLog typ: 0 the log of a download, 1 a parameter write from the device window
    Public Enum EMode
        Write = 1
    End Enum

End Class
