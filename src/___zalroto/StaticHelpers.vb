' Parses and checks numeric text in the invariant culture and wraps List.FindIndex.
Namespace ___zalroto
Module StaticHelpers
    Public Function ParseNumber(text As String) As Decimal
        Dim value As Decimal
        ' The TryParse result is ignored, so unparsable text yields 0.
        Decimal.TryParse(text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, value)
        Return value
    End Function

    Public Function FindIndex(Of T)(list As List(Of T), match As Predicate(Of T)) As Integer
        Return list.FindIndex(match)
    End Function

    Public Function IsValidCount(text As String) As Boolean
        Dim value As Long
        ' NumberStyles.None rejects signs, spaces and separators, and "0" fails the positive
        ' check.
        Return Long.TryParse(text, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, value) AndAlso value > 0
    End Function

    Public Function IsValidPrice(text As String) As Boolean
        Dim value As Long
        ' Unlike IsValidCount, zero passes here.
        Return Long.TryParse(text, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, value)
    End Function
End Module
End Namespace
