''' <summary>
''' The 32px images under their old name, which the callers use: one set of images, that of MIBELOR32.
''' </summary>
Public Class PSCRM32
    Inherits MIBELOR32
End Class
