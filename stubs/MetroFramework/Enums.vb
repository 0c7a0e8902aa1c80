' Stand-in for the MetroFramework UI library: its controls derive from the Windows Forms ones;
' styles and themes are kept, not drawn.
Namespace MetroFramework
    Public Enum MetroThemeStyle
        [Default] = 0
        Light = 1
        Dark = 2
    End Enum

    Public Enum MetroColorStyle
        [Default] = 0
        Black
        White
        Silver
        Blue
        Green
        Lime
        Teal
        Orange
        Brown
        Pink
        Magenta
        Purple
        Red
        Yellow
    End Enum
End Namespace
