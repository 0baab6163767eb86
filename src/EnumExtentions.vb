''' <summary>
''' Turns an enum type into a list of its values, either boxed as [Enum] or cast to Integer.
''' </summary>
Module EnumExtentions

    Public Function ToList(type As Type) As List(Of [Enum])
        Return [Enum].GetValues(type).OfType(Of [Enum]).ToList
    End Function

    Public Function ToIntList(type As Type) As List(Of Integer)
        Return [Enum].GetValues(type).Cast(Of Integer)().ToList
    End Function
End Module
