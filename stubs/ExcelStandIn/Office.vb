' Stand-in for the Office shared library's tri-state (Microsoft.Office.Core.MsoTriState), which
' ReportCreator passes to Excel's Shapes.AddPicture. Values are Office's own constants.
Namespace Microsoft.Office.Core

    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

End Namespace
