Module EnumExtentions

    Public Function ToList(type As Type) As List(Of [Enum])
        Dim values = [Enum].GetValues(type).OfType(Of [Enum]).ToList
        Return values
    End Function

    Public Function ToIntList(type As Type) As List(Of Integer)
        ' Values come sorted by magnitude, and Cast throws on enums not based on Integer.
        Dim values = [Enum].GetValues(type).Cast(Of Integer)().ToList
        Return values
    End Function
End Module
