' Stand-in for the Visual Basic 6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6),
' which is not to be had here: the CopyArray function that ReportCreator's OpenOffice code calls.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ' A new array with the same elements (a shallow copy), as VB6's array assignment gave.
        Public Function CopyArray(ByVal SourceArray As Array) As Array
            Return CType(SourceArray.Clone(), Array)
        End Function

    End Module

End Namespace
