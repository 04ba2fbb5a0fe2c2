' Border styles of a control, numbered from 0; Unknown is -1.
Namespace DataWindow
    Public Enum BorderStyle
        None
        Shadow
        Rectangle
        Resize
        Line
        Lowered_3D
        Raised_3D
        Unknown = -1
    End Enum
End Namespace
