' Stand-in for the program's string table, in which its own strings are hidden and which is not
' part of this source. It decodes nothing: each id gives a key made from the id alone, its digits,
' so that every caller that asks for the same id gets the same key.
Friend Module StringTable

    Friend Function aw(id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
