''' <summary>
''' Not following Microsoft Convention Guideline for Enumeration.
''' However, we need atleast 1 below 0.
''' Valid User Opinion (>-1)
''' We are hanging the value to integer, so that we don't need to write converter
''' to convert the value to different type.
''' </summary>
Public Enum ERuleAgreement
    InvalidOpinion = -99
    Unknown = -1

    ''' <summary>
    ''' Explicit values keep each number fixed if members are reordered. The values 4 to 8 have
    ''' no name, yet an integer such as 5 still converts to this type.
    ''' </summary>
    Agree = 0
    Disagree = 1
    TooHardToImplent = 2
    Ignore = 3
    DefaultDoNotUnderstand = 4
    DontUnderstand = 9
End Enum
