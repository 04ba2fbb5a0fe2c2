''' <summary>
''' The image sets under the names ResourceManager.GetImage reads: one set of images each, that of PSCRM10 ... PSCRM64
''' (as PSCRM32 is MIBELOR32's).
''' </summary>
Public Class MIBELOR10
    Inherits PSCRM10
End Class

Public Class MIBELOR16
    Inherits PSCRM16
End Class

Public Class MIBELOR24
    Inherits PSCRM24
End Class

Public Class MIBELOR48
    Inherits PSCRM48
End Class

Public Class MIBELOR64
    Inherits PSCRM64
End Class
