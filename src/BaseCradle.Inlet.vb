''' <summary>
''' The station's inlet data as last read by InletRead, InletOnOffRead and ActualGasOnOffRead,
''' for UpdateCylinder (idx = inlet number 1..6).
''' </summary>
Partial Class BaseCradle

    Friend ReadOnly Property InletData(ByVal idx As Integer) As BaseCommunication.StructureCommandResponse48
        Get
            Return m_Inlet(idx - 1)
        End Get
    End Property

    Friend ReadOnly Property InletIsOn(ByVal idx As Integer) As Boolean
        Get
            Return m_InletOnOff(idx - 1)
        End Get
    End Property

    Friend ReadOnly Property ActualGasIsOn(ByVal idx As Integer) As Boolean
        Get
            Return m_ActualGasOnOff(idx - 1)
        End Get
    End Property

    ''' <summary>The station's gas data base entry idx (1..34) as last read by GasDBRead.</summary>
    Friend ReadOnly Property GasDB(ByVal idx As Integer) As StructureCommandResponse49
        Get
            Return m_GasDB(idx - 1)
        End Get
    End Property

End Class
