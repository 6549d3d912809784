''' <summary>
''' HTML font sizes 1 to 7 (the CSS keywords xx-small to xx-large), as CssFontConverter in
''' Common.vb maps them to and from points; none is no size.
''' </summary>
Public Enum FontSizeEnum
    none = 0
    xx_small = 1
    x_small = 2
    small = 3
    medium = 4
    large = 5
    x_large = 6
    xx_large = 7
End Enum

''' <summary>
''' The formatting property a PropertyValueEventArgs (Common.vb) reports a value for.
''' </summary>
Public Enum Property_V
    FontName
    FontSize
    Bold
    Italic
    Underline
    ForeColor
    Alignment
End Enum
