' Stand-in for Microsoft Excel's object model (Microsoft.Office.Interop.Excel): only the types and
' members that ReportCreator's code names early-bound. Enum values are Excel's own constants. The
' object model behind them (Application, workbook files) is the Excel report's own issue: until
' then its methods raise NotImplementedException and its properties only keep what is set.
Namespace Microsoft.Office.Interop.Excel

    Public Class Workbook
        ' Worksheets(index or name), Worksheets.Add(), Count and For Each.
        Public Property Worksheets As Object

        Public Sub SaveAs(Optional ByVal Filename As Object = Nothing, Optional ByVal FileFormat As Object = Nothing, _
                          Optional ByVal AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange)
            Throw New NotImplementedException()
        End Sub

        Public Sub Close()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Worksheet
        Public Property Name As String
        ' Cells(row, column) and Cells.Find.
        Public Property Cells As Range
        Public Property UsedRange As Range
        ' Shapes.Count, Shapes.Item(i), AddPicture and AddOLEObject.
        Public Property Shapes As Object

        Public Sub Activate()
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class Range
        Public Property Row As Integer
        Public Property Column As Integer
        Public Property Value As Object
        Public Property Count As Integer
        ' Rows.Count and Columns.Count.
        Public Property Rows As Range
        Public Property Columns As Range
        ' Characters.Font.Color.
        Public Property Characters As Object

        ' Cells(row, column) of the range; Cells(row, column) = value sets it.
        Public Property Cells As Range

        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Throw New NotImplementedException()
            End Get
            Set(ByVal value As Object)
                Throw New NotImplementedException()
            End Set
        End Property

        Public Function Find(Optional ByVal What As Object = Nothing, Optional ByVal LookIn As Object = Nothing, _
                             Optional ByVal LookAt As Object = Nothing, Optional ByVal SearchOrder As Object = Nothing, _
                             Optional ByVal SearchDirection As Object = Nothing, Optional ByVal MatchCase As Object = Nothing, _
                             Optional ByVal SearchFormat As Object = Nothing) As Range
            Throw New NotImplementedException()
        End Function

        Public Function Replace(ByVal What As Object, ByVal Replacement As Object) As Boolean
            Throw New NotImplementedException()
        End Function
    End Class

    Public Enum Constants
        xlNone = -4142
    End Enum

    Public Enum XlSearchDirection
        xlNext = 1
        xlPrevious = 2
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
        xlByColumns = 2
    End Enum

    Public Enum XlFindLookIn
        xlValues = -4163
    End Enum

    Public Enum XlLookAt
        xlPart = 2
    End Enum

    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlFileFormat
        xlHTML = 44
    End Enum

    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
    End Enum

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum

    Public Enum XlDirection
        xlUp = -4162
        xlToLeft = -4159
    End Enum

    Public Enum XlPasteType
        xlPasteFormats = -4122
        xlPasteColumnWidths = 8
    End Enum

End Namespace
