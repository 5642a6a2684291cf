<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreazioneSchedaForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents rtfDataTemp As System.Windows.Forms.RichTextBox
    Public WithEvents rtfData As System.Windows.Forms.RichTextBox
    Public WithEvents Image1 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CreazioneSchedaForm))
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.rtfDataTemp = New System.Windows.Forms.RichTextBox()
        Me.rtfData = New System.Windows.Forms.RichTextBox()
        Me.Image1 = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.Active = True
        '
        'CreazioneSchedaForm
        '
        Me.Text = "Form1"
        Me.ClientSize = New System.Drawing.Size(1272, 787)
        Me.Location = New System.Drawing.Point(11, 37)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = True
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "CreazioneSchedaForm"
        '
        'rtfDataTemp
        '
        Me.rtfDataTemp.Size = New System.Drawing.Size(17, 17)
        Me.rtfDataTemp.Location = New System.Drawing.Point(16, 0)
        Me.rtfDataTemp.TabIndex = 1
        Me.rtfDataTemp.Visible = False
        Me.rtfDataTemp.Enabled = True
        Me.rtfDataTemp.Rtf = resources.GetString("rtfDataTemp.TextRTF")
        Me.rtfDataTemp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.rtfDataTemp.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtfDataTemp.Name = "rtfDataTemp"
        '
        'rtfData
        '
        Me.rtfData.Size = New System.Drawing.Size(6000, 6000)
        Me.rtfData.Location = New System.Drawing.Point(8, 16)
        Me.rtfData.TabIndex = 0
        Me.rtfData.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Both
        Me.rtfData.RightMargin = 1334
        Me.rtfData.Rtf = resources.GetString("rtfData.TextRTF")
        Me.rtfData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.rtfData.Name = "rtfData"
        '
        'Image1
        '
        Me.Image1.Size = New System.Drawing.Size(137, 65)
        Me.Image1.Location = New System.Drawing.Point(8, 448)
        Me.Image1.Enabled = True
        Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Normal
        Me.Image1.Visible = True
        Me.Image1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Image1.Name = "Image1"
        Me.Controls.Add(rtfDataTemp)
        Me.Controls.Add(rtfData)
        Me.Controls.Add(Image1)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
