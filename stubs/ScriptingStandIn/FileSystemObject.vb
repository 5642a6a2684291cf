' Stand-in for the Windows Script Runtime's Scripting.FileSystemObject (COM), which CreateObject
' finds by its ProgId: the folder and file members ReportCreator calls, over System.IO.

Namespace Scripting

    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            Return Directory.Exists(FolderSpec)
        End Function

        Public Function GetFolder(ByVal FolderPath As String) As Folder
            Return New Folder(FolderPath)
        End Function

    End Class

    Public Class Folder
        Private ReadOnly folderPath As String

        Friend Sub New(ByVal path As String)
            folderPath = path
        End Sub

        ' The files directly in the folder.
        Public ReadOnly Property Files As List(Of File)
            Get
                Dim result As New List(Of File)
                For Each name As String In Directory.GetFiles(folderPath)
                    result.Add(New File(name))
                Next
                Return result
            End Get
        End Property
    End Class

    Public Class File
        Private ReadOnly filePath As String

        Friend Sub New(ByVal path As String)
            filePath = path
        End Sub

        Public ReadOnly Property DateLastModified As Date
            Get
                Return IO.File.GetLastWriteTime(filePath)
            End Get
        End Property

        Public Sub Delete()
            IO.File.Delete(filePath)
        End Sub
    End Class

End Namespace
