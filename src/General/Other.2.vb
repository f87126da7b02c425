Namespace General

    Partial Public Class Other

        ''' <summary>
        ''' Group of the last value GasValueAtFormat formatted: 0 plain reading, 1 to 4 the event
        ''' groups, 9 empty or marker values.
        ''' </summary>
        Public EventType As Integer = 0

        ''' <summary>
        ''' When True, checkE2string accepts a space as the first character too.
        ''' </summary>
        Public Space1stOK As Boolean = False

    End Class

End Namespace
