' Stand-in for the Visual Basic Power Packs' VB6 printer compatibility
' (Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6), which is not to be had here: the
' Printers collection and Printer.DeviceName, listing this machine's printers.

Namespace Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

    Public Class Printer
        Private ReadOnly name As String

        Friend Sub New(ByVal deviceName As String)
            name = deviceName
        End Sub

        Public ReadOnly Property DeviceName As String
            Get
                Return name
            End Get
        End Property
    End Class

    Public Module GlobalModule

        ' The printers installed on this machine, as System.Drawing.Printing lists them.
        Public ReadOnly Property Printers As List(Of Printer)
            Get
                Dim result As New List(Of Printer)
                For Each deviceName As String In PrinterSettings.InstalledPrinters
                    result.Add(New Printer(deviceName))
                Next
                Return result
            End Get
        End Property

    End Module

End Namespace
