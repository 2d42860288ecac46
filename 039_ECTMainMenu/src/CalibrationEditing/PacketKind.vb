Namespace CalibrationEditing
Partial Module CalibrationEditRegistry

    ''' <summary>
    ''' What a tool's edit packet asks for. The tools send it with WM_COPYDATA, wParam = base + their
    ''' client id: 1000 register, 1100 unregister, 1150 unregister forced, 1200 reset undo, 1300 record
    ''' (followed by the changed bytes).
    ''' </summary>
    Public Enum PacketKind
        RegisterEdit
        UnregisterEdit
        UnregisterEditForced
        ResetUndoHistory
        RecordEdit
    End Enum

End Module
End Namespace
