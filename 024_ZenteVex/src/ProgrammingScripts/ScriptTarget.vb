Namespace ProgrammingScripts
    ''' <summary>What a script's instructions do: transfer a map, or program the ECU.</summary>
    Public Enum ScriptTarget
        trasMap
        changeProg
    End Enum
End Namespace
