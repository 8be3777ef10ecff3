<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GISMainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GISMainForm))
        Me.AddFileButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.GISFileGrid = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.RemoveFile = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.GISFileGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AddFileButton
        '
        Me.AddFileButton.Image = My.Resources.Resources.aft16_db_add
        Me.AddFileButton.Location = New System.Drawing.Point(12, 419)
        Me.AddFileButton.Name = "AddFileButton"
        Me.AddFileButton.Size = New System.Drawing.Size(95, 30)
        Me.AddFileButton.TabIndex = 1
        Me.AddFileButton.Text = "  Add File..."
        Me.AddFileButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddFileButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Image = My.Resources.Resources.aft16_db_cancel_2
        Me.CancelButton.Location = New System.Drawing.Point(626, 419)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(95, 30)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "  Cancel"
        Me.CancelButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ImportButton
        '
        Me.ImportButton.Enabled = False
        Me.ImportButton.Image = My.Resources.Resources.aft16_load2
        Me.ImportButton.Location = New System.Drawing.Point(727, 419)
        Me.ImportButton.Name = "ImportButton"
        Me.ImportButton.Size = New System.Drawing.Size(95, 30)
        Me.ImportButton.TabIndex = 3
        Me.ImportButton.Text = "  Import"
        Me.ImportButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ImportButton.UseVisualStyleBackColor = True
        '
        'GISFileGrid
        '
        Me.GISFileGrid.AllowUserResizing = C1.Win.C1FlexGrid.Classic.AllowUserResizeSettings.flexResizeNone
        Me.GISFileGrid.AutoGenerateColumns = False
        Me.GISFileGrid.Cols = 4
        Me.GISFileGrid.ColumnInfo = resources.GetString("GISFileGrid.ColumnInfo")
        Me.GISFileGrid.Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse
        Me.GISFileGrid.ExtendLastCol = True
        Me.GISFileGrid.FixedCols = 0
        Me.GISFileGrid.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.GISFileGrid.Location = New System.Drawing.Point(12, 12)
        Me.GISFileGrid.Name = "GISFileGrid"
        Me.GISFileGrid.NodeClosedPicture = Nothing
        Me.GISFileGrid.NodeOpenPicture = Nothing
        Me.GISFileGrid.OutlineCol = -1
        Me.GISFileGrid.Rows = 1
        Me.GISFileGrid.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.GISFileGrid.ShowButtons = C1.Win.C1FlexGrid.ShowButtonsEnum.Always
        Me.GISFileGrid.ShowCellLabels = True
        Me.GISFileGrid.Size = New System.Drawing.Size(810, 400)
        Me.GISFileGrid.TabIndex = 4
        Me.GISFileGrid.TreeColor = System.Drawing.Color.DarkGray
        '
        'RemoveFile
        '
        Me.RemoveFile.Enabled = False
        Me.RemoveFile.Image = My.Resources.Resources.aft16_Delete
        Me.RemoveFile.Location = New System.Drawing.Point(113, 419)
        Me.RemoveFile.Name = "RemoveFile"
        Me.RemoveFile.Size = New System.Drawing.Size(95, 30)
        Me.RemoveFile.TabIndex = 5
        Me.RemoveFile.Text = "Remove File"
        Me.RemoveFile.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.RemoveFile.UseVisualStyleBackColor = True
        '
        'GISMainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(834, 461)
        Me.Controls.Add(Me.RemoveFile)
        Me.Controls.Add(Me.GISFileGrid)
        Me.Controls.Add(Me.ImportButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.AddFileButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GISMainForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select GIS Files to Import"
        CType(Me.GISFileGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents AddFileButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    Friend WithEvents GISFileGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents RemoveFile As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
