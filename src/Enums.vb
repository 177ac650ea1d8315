''' <summary>
''' Smoothing modes of the elements. The members share the numbers of
''' Drawing2D.SmoothingMode, so the elements cast one to the other.
''' </summary>
Public Enum SmoothMode
    [Default] = 0
    HighSpeed = 1
    HighQuality = 2
    None = 3
    AntiAlias = 4
End Enum

''' <summary>
''' Whether an element is filled with a brush or outlined with a pen.
''' </summary>
Public Enum PaintObject
    Pen
    Brush
End Enum

Public Enum HandStyle
    Regular
    Pointed
    Custom
End Enum

''' <summary>
''' Step moves a hand by whole units, Sweep by fractions of a unit.
''' </summary>
Public Enum HandMotion
    [Step]
    Sweep
End Enum

Public Enum CenterStyle
    Regular
    Star8
    Octagon
    Custom
End Enum

Public Enum MarkerStyle
    Regular
    Ring
    Triangle
    Custom
End Enum

''' <summary>
''' Each style is its own bit: the clock draws the frames and clips the region bit by bit.
''' </summary>
<Flags()> _
Public Enum BorderStyles
    None = 0
    FixedSingle = 1
    RoundFrame = 2
    Round = 4
End Enum

Public Enum SymbolStyle
    Regular
    Custom
End Enum
