''' <summary>
''' Pairs a preset's display text with its ProcessingPresetEnum kind, exposed as two plain
''' read-write properties that do no checks.
''' </summary>
Public Class ProcessingPreset
        ''' <summary>
        ''' Stays Nothing until DisplayName is set, and the setter stores any string, including
        ''' Nothing, unchanged.
        ''' </summary>
        Private _DisplayName As String
        Public Property DisplayName As String
            Get
                Return _DisplayName
            End Get
            Set(ByVal value As String)
                _DisplayName = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the enum's zero value until Type is set.
        ''' </summary>
        Private _Type As ProcessingPresetEnum
        Public Property Type As ProcessingPresetEnum
            Get
                Return _Type
            End Get
            Set(ByVal value As ProcessingPresetEnum)
                _Type = value
            End Set
    End Property
    End Class
