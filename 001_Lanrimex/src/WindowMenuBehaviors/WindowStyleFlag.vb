' Win32 window style bits for the system menu, minimize and maximize buttons, combinable with Or.
Namespace WindowMenuBehaviors
    <Flags()>
    Public Enum WindowStyleFlag As UInteger
        WS_SYSMENU = &H80000
        WS_MINIMIZEBOX = &H20000
        WS_MAXIMIZEBOX = &H10000
    End Enum
End Namespace
