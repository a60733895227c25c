<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLayersProps
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblNotLicensed = New System.Windows.Forms.Label()
        Me.lvLayers = New System.Windows.Forms.ListView()
        Me.chName = New System.Windows.Forms.ColumnHeader()
        Me.chColor = New System.Windows.Forms.ColumnHeader()
        Me.chLineWeight = New System.Windows.Forms.ColumnHeader()
        Me.ilSwatches = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblNotLicensed)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(400, 28)
        '
        'lblNotLicensed
        '
        Me.lblNotLicensed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotLicensed.Name = "lblNotLicensed"
        Me.lblNotLicensed.Text = "This copy of LayerTools is not licensed."
        Me.lblNotLicensed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lvLayers
        '
        Me.lvLayers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chColor, Me.chLineWeight})
        Me.lvLayers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvLayers.FullRowSelect = True
        Me.lvLayers.MultiSelect = False
        Me.lvLayers.Name = "lvLayers"
        Me.lvLayers.SmallImageList = Me.ilSwatches
        Me.lvLayers.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 200
        '
        'chColor
        '
        Me.chColor.Text = "Colour"
        Me.chColor.Width = 80
        '
        'chLineWeight
        '
        Me.chLineWeight.Text = "Lineweight"
        Me.chLineWeight.Width = 100
        '
        'ilSwatches
        '
        Me.ilSwatches.ImageSize = New System.Drawing.Size(12, 12)
        '
        'ucLayersProps
        '
        Me.Controls.Add(Me.lvLayers)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucLayersProps"
        Me.Size = New System.Drawing.Size(400, 800)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblNotLicensed As System.Windows.Forms.Label
    Friend WithEvents lvLayers As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chColor As System.Windows.Forms.ColumnHeader
    Friend WithEvents chLineWeight As System.Windows.Forms.ColumnHeader
    Friend WithEvents ilSwatches As System.Windows.Forms.ImageList

End Class
