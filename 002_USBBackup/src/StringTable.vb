''' <summary>
''' The program's hidden strings. Their encoded table is not part of these sources, so nothing is
''' decoded here: each lookup gives back a token naming the entry, not its text.
''' </summary>
Friend NotInheritable Class StringTable
    Friend Shared Function bz(ByVal id As Integer) As String
        Return "bz" & id
    End Function
End Class
