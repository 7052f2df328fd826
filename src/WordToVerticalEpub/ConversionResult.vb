Namespace WordToVerticalEpub
''' <summary>
''' Both lists start empty, not Nothing, so callers can add warnings or validation messages without
''' a null check.
''' </summary>
Public NotInheritable Class ConversionResult
    Public Property OutputPath As String = String.Empty
    Public Property SectionCount As Integer
    Public Property TocEntryCount As Integer
    Public Property TocSource As String = String.Empty
    Public Property SourceCharacterCount As Integer
    ''' <summary>
    ''' This starts as False, and BlockMessage stays empty unless something sets it.
    ''' </summary>
    Public Property WasBlockedByFreeLimit As Boolean
    Public Property BlockMessage As String = String.Empty
    Public Property Warnings As List(Of String) = New List(Of String)()
    Public Property ValidationMessages As List(Of String) = New List(Of String)()
End Class
End Namespace
