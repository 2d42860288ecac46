' Defines a value type holding a window's left and top position, width, visibility and show state.
Namespace WindowLayout

Module WindowPlacementTypes

  ' -------------------  Structures
  Public Structure WindowPlacement
    Public Left As Integer
    Public Top As Integer
    Public IsVisible As Boolean
    Public Width As Integer
    Public ShowState As Byte
  End Structure

End Module
End Namespace
