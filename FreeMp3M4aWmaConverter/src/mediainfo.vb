#Region "Enums"

''' <summary>
''' Kind of Stream
''' </summary>
Public Enum StreamKind As UInteger
    ''' <summary>
    ''' The values count up from 0 in declaration order, so Max equals the number of kinds
    ''' before it (7). Inserting or reordering members changes the values.
    ''' </summary>
    General = 0
    Visual
    Audio
    Text
    Chapters
    Image
    Menu
    Max
End Enum


''' <summary>
''' Kind of information
''' </summary>
Public Enum InfoKind As UInteger
    ''' <summary>
    ''' Same rule here: Max is 8.
    ''' </summary>
    Name
    Text
    Measure
    Options
    NameText
    MeasureText
    Info
    HowTo
    Max
End Enum


''' <summary>
''' Kind of visibility
''' </summary>
Public Enum InfoOptions As UInteger
    ShowInInform
    Reserved
    ShowInSupported
    TypeOfValue
    Max
End Enum

#End Region
