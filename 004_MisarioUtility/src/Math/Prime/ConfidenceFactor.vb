Namespace Math.Prime

    ''' <summary>
    ''' Confidence levels available when doing number primality tests
    ''' </summary>
    Public Enum ConfidenceFactor
        ''' <summary>
        ''' Levels rise in declared order, so comparing values compares confidence.
        ''' </summary>
        ExtraLow
        Low
        Medium
        High
        ExtraHigh
        ''' <summary>
        ''' 100% certain
        ''' </summary>
        ''' <remarks>No error probability</remarks>
        Provable
    End Enum

End Namespace
