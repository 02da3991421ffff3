''' <summary>
''' Three mutually exclusive framing choices, each given an explicit integer value from 0 to 2.
''' </summary>
Public Enum FramingType
    BeamOnly = 0

    BraceOnly = 1

    HorizontalBeam_NonHorizontalBrace = 2
End Enum
