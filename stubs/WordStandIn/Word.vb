' Stand-in for Microsoft Word's object model (Microsoft.Office.Interop.Word): only the types and
' members that ReportCreator's code names early-bound. Enum values are Word's own constants. The
' object model behind them (Application, documents) is the Word report's own issue: until then its
' methods raise NotImplementedException and its properties only keep what is set.
Namespace Microsoft.Office.Interop.Word

    Public Class Range
        Public Property Find As Find
    End Class

    Public Class Find
        Public Property Text As String

        Public Sub ClearFormatting()
            Throw New NotImplementedException()
        End Sub

        Public Function Execute(Optional ByVal FindText As Object = Nothing, Optional ByVal MatchCase As Object = Nothing, _
                                Optional ByVal MatchWholeWord As Object = Nothing, Optional ByVal Format As Object = Nothing, _
                                Optional ByVal ReplaceWith As Object = Nothing, Optional ByVal Replace As Object = Nothing) As Boolean
            Throw New NotImplementedException()
        End Function
    End Class

    Public Class Shape
        Public Property Left As Single
        Public Property Top As Single
        Public Property Anchor As Range

        Public Sub IncrementRotation(ByVal Increment As Single)
            Throw New NotImplementedException()
        End Sub

        Public Sub Delete()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class InlineShape
        Public Property Height As Single
        Public Property Width As Single

        Public Function ConvertToShape() As Shape
            Throw New NotImplementedException()
        End Function

        Public Sub Delete()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Enum WdSaveFormat
        wdFormatHTML = 8
    End Enum

    Public Enum WdReplace
        wdReplaceAll = 2
    End Enum

End Namespace
