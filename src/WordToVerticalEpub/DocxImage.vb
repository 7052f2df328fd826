Namespace WordToVerticalEpub
''' <summary>
''' Data starts as an empty array, not Nothing, so an unloaded image reads as zero bytes; WidthEmu
''' and HeightEmu start at 0.
''' </summary>
Public NotInheritable Class DocxImage
    Public Property RelationshipId As String = String.Empty
    Public Property EpubId As String = String.Empty
    Public Property FileName As String = String.Empty
    Public Property MediaType As String = String.Empty
    Public Property Data As Byte() = Array.Empty(Of Byte)()
    Public Property AltText As String = String.Empty
    Public Property WidthEmu As Long
    Public Property HeightEmu As Long
End Class
End Namespace
