' Stand-in for the OpenOffice/LibreOffice UNO automation bridge (the COM object
' "com.sun.star.ServiceManager"), which CreateObject finds by its ProgId: the service manager, the
' desktop, frames, controllers, windows and the dispatch helper that ReportCreator's Calc and Writer
' reports call. The documents are real OpenDocument files (OfficeDocument.vb, Spreadsheet.vb,
' TextDocument.vb). Windows and printing are plain stand-ins that keep what is set.

Namespace OpenOfficeStandIn

    <ProgId("com.sun.star.ServiceManager")>
    Public Class ServiceManager

        Public Function createInstance(ByVal serviceName As String) As Object
            Select Case serviceName
                Case "com.sun.star.frame.Desktop" : Return New Desktop()
                Case "com.sun.star.frame.DispatchHelper" : Return New DispatchHelper()
            End Select
            Throw New ArgumentException("No service " & serviceName)
        End Function

        Public Function Bridge_GetStruct(ByVal structName As String) As Object
            Select Case structName
                Case "com.sun.star.beans.PropertyValue" : Return New PropertyValue()
                Case "com.sun.star.awt.Size" : Return New Size()
            End Select
            Throw New ArgumentException("No struct " & structName)
        End Function

    End Class

    Public Class PropertyValue
        Public Property Name As String
        Public Property Value As Object

        ' The value of the argument of that name, or Nothing.
        Friend Shared Function Find(ByVal arguments As Object(), ByVal name As String) As Object
            Return arguments.OfType(Of PropertyValue)().Where(Function(p) p.Name = name).Select(Function(p) p.Value).FirstOrDefault()
        End Function
    End Class

    ' Sizes and positions are in 1/100 mm, as UNO has them.
    Public Class Size
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

    Public Class Point
        Public Property X As Integer
        Public Property Y As Integer
    End Class

    Public Class Desktop
        Public ReadOnly Property ActiveFrame As Frame

        ' Loads an .ods or .odt file given as "file:///" and a path.
        Public Function loadComponentFromURL(ByVal url As String, ByVal targetFrameName As String, ByVal searchFlags As Integer, ByVal arguments As Object()) As OfficeDocument
            Dim document = OfficeDocument.Load(FileUrl.ToPath(url))
            _ActiveFrame = document.Controller.Frame
            Return document
        End Function

        ' The documents are files, closed once read: nothing is left running.
        Public Sub Terminate()
        End Sub
    End Class

    Public Class Frame
        Friend ReadOnly Window As New Window()
        Friend Controller As Controller

        Public Function getContainerWindow() As Window
            Return Window
        End Function
    End Class

    Public Class Window
        Public Property Visible As Boolean

        Public Sub setVisible(ByVal value As Boolean)
            Visible = value
        End Sub
    End Class

    Public Class Controller
        Friend ReadOnly Frame As New Frame()
        Friend ActiveSheet As Sheet
        ' The cells that Select or .uno:GoToCell chose.
        Friend Selection As CellRange

        Friend Sub New()
            Frame.Controller = Me
        End Sub

        Public Function getFrame() As Frame
            Return Frame
        End Function

        Public Sub setActiveSheet(ByVal sheet As Sheet)
            ActiveSheet = sheet
        End Sub

        ' A sheet or a range of cells.
        Public Function [Select](ByVal what As Object) As Boolean
            If TypeOf what Is Sheet Then
                ActiveSheet = what
            Else
                Selection = what
                ActiveSheet = Selection.Sheet
            End If
            Return True
        End Function
    End Class

    Public Class DispatchHelper
        ' What .uno:Copy took, for .uno:Paste in any document.
        Private Shared clipboard As XmlElement(,)

        Public Function executeDispatch(ByVal frame As Frame, ByVal command As String, ByVal targetFrameName As String, ByVal searchFlags As Integer, ByVal arguments As Object()) As Object
            Dim controller = frame.Controller
            Select Case command
                Case ".uno:GoToCell"
                    controller.Selection = controller.ActiveSheet.getCellRangeByName(CStr(PropertyValue.Find(arguments, "ToPoint")))
                Case ".uno:Copy"
                    clipboard = controller.Selection.CopyCells()
                Case ".uno:Paste"
                    controller.Selection.PasteCells(clipboard)
                Case ".uno:Print"
                    ' There is no printer here: the document's Printer keeps only what was set.
                Case Else
                    Throw New NotSupportedException(command)
            End Select
            Return Nothing
        End Function
    End Class

    Friend Module FileUrl
        ' "file:///" and a path, as the reports build it: "file:////tmp/a.ods", "file:///C:/a.ods" or
        ' "file:///C|/a.ods".
        Friend Function ToPath(ByVal url As String) As String
            If Not url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Not a file URL: " & url)
            Dim path = Uri.UnescapeDataString(url.Substring(5)).TrimStart("/"c)
            If path.Length > 1 AndAlso (path(1) = ":"c OrElse path(1) = "|"c) Then Return path(0) & ":" & path.Substring(2)
            Return "/" & path
        End Function
    End Module

End Namespace
