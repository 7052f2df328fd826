Namespace EpubValidation
    Friend Enum IssueSeverity As Integer
        ''' <summary>
        ''' Zero value, so an unassigned IssueSeverity variable or field defaults to None.
        ''' </summary>
        None = 0
        Primary = 1
        Secondary = 2
    End Enum
End Namespace
