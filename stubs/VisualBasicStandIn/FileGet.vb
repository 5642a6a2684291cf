' Stand-in for Microsoft.VisualBasic's FileGet of a byte array, for the one case that fails under Mono:
' Mono throws when the file ends before the array is full. ReportCreator reads picture headers into
' 64 KB buffers this way and counts on the rest staying as it was, so a smaller picture failed.
' ReportCreator.vbproj compiles this file into the program: there the program's FileGet calls bind to
' it first, and it shares the program's file numbers, which Visual Basic keeps for each assembly.
Public Module FileGetStandIn

    Public Sub FileGet(ByVal FileNumber As Integer, ByRef Value As Array, ByVal RecordNumber As Long, Optional ByVal ArrayIsDynamic As Boolean = False, Optional ByVal StringIsFixedLength As Boolean = False)
        Dim available = LOF(FileNumber) - RecordNumber + 1
        If available < Value.Length Then
            Dim head(CInt(available) - 1) As Byte
            If available > 0 Then FileSystem.FileGet(FileNumber, head, RecordNumber, ArrayIsDynamic, StringIsFixedLength)
            Array.Copy(head, Value, head.Length)
        Else
            FileSystem.FileGet(FileNumber, Value, RecordNumber, ArrayIsDynamic, StringIsFixedLength)
        End If
    End Sub

End Module
