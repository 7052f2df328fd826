Namespace WordToVerticalEpub
Public NotInheritable Class WordPageLayout
    ''' <summary>
    ''' Twips are twentieths of a point, so 1440 twips is 72 points; the default page is taller than
    ''' it is wide.
    ''' </summary>
    Public Property WidthTwips As Integer = 11906
    Public Property HeightTwips As Integer = 16838
    Public Property MarginTopTwips As Integer = 1440
    Public Property MarginBottomTwips As Integer = 1440
    Public Property MarginLeftTwips As Integer = 1440
    Public Property MarginRightTwips As Integer = 1440
End Class
End Namespace
