<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMapViewsDataView
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMapViewsDataView))
        Me.dgvData = New System.Windows.Forms.DataGridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.splitContainterZonesMusterReaders = New System.Windows.Forms.SplitContainer()
        Me.olvMusterReaders = New BrightIdeasSoftware.ObjectListView()
        Me.olvColumnReaderName = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.olvColumnReaderScanCount = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.olvColumnRejectedCount = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.olvColumnTotalScanCount = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.olvZones = New BrightIdeasSoftware.ObjectListView()
        Me.olvColumnZoneName = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.olvColumnZonesOccupancy = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.olvSummaries = New BrightIdeasSoftware.ObjectListView()
        Me.colName = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.colValue = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.pnlFinishMuster = New System.Windows.Forms.Panel()
        Me.btnFinishMuster = New System.Windows.Forms.Button()
        Me.lblStopWatch = New System.Windows.Forms.Label()
        Me.tmrMusterTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.splitContainterZonesMusterReaders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitContainterZonesMusterReaders.Panel1.SuspendLayout()
        Me.splitContainterZonesMusterReaders.Panel2.SuspendLayout()
        Me.splitContainterZonesMusterReaders.SuspendLayout()
        CType(Me.olvMusterReaders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.olvZones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.olvSummaries, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFinishMuster.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvData
        '
        Me.dgvData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvData.Location = New System.Drawing.Point(0, 0)
        Me.dgvData.Name = "dgvData"
        Me.dgvData.Size = New System.Drawing.Size(771, 450)
        Me.dgvData.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.splitContainterZonesMusterReaders)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.olvSummaries)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pnlFinishMuster)
        Me.SplitContainer1.Size = New System.Drawing.Size(771, 450)
        Me.SplitContainer1.SplitterDistance = 293
        Me.SplitContainer1.TabIndex = 3
        '
        'splitContainterZonesMusterReaders
        '
        Me.splitContainterZonesMusterReaders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitContainterZonesMusterReaders.Location = New System.Drawing.Point(0, 0)
        Me.splitContainterZonesMusterReaders.Name = "splitContainterZonesMusterReaders"
        Me.splitContainterZonesMusterReaders.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitContainterZonesMusterReaders.Panel1
        '
        Me.splitContainterZonesMusterReaders.Panel1.Controls.Add(Me.olvMusterReaders)
        '
        'splitContainterZonesMusterReaders.Panel2
        '
        Me.splitContainterZonesMusterReaders.Panel2.Controls.Add(Me.olvZones)
        Me.splitContainterZonesMusterReaders.Size = New System.Drawing.Size(293, 450)
        Me.splitContainterZonesMusterReaders.SplitterDistance = 234
        Me.splitContainterZonesMusterReaders.TabIndex = 3
        '
        'olvMusterReaders
        '
        Me.olvMusterReaders.AllColumns.Add(Me.olvColumnReaderName)
        Me.olvMusterReaders.AllColumns.Add(Me.olvColumnReaderScanCount)
        Me.olvMusterReaders.AllColumns.Add(Me.olvColumnRejectedCount)
        Me.olvMusterReaders.AllColumns.Add(Me.olvColumnTotalScanCount)
        Me.olvMusterReaders.CellEditUseWholeCell = False
        Me.olvMusterReaders.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.olvColumnReaderName, Me.olvColumnReaderScanCount, Me.olvColumnRejectedCount, Me.olvColumnTotalScanCount})
        Me.olvMusterReaders.Cursor = System.Windows.Forms.Cursors.Default
        Me.olvMusterReaders.Dock = System.Windows.Forms.DockStyle.Fill
        Me.olvMusterReaders.EmptyListMsg = "No Muster Readers"
        Me.olvMusterReaders.EmptyListMsgFont = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.olvMusterReaders.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.25!)
        Me.olvMusterReaders.HideSelection = False
        Me.olvMusterReaders.Location = New System.Drawing.Point(0, 0)
        Me.olvMusterReaders.Name = "olvMusterReaders"
        Me.olvMusterReaders.ShowGroups = False
        Me.olvMusterReaders.Size = New System.Drawing.Size(293, 234)
        Me.olvMusterReaders.TabIndex = 4
        Me.olvMusterReaders.UseCompatibleStateImageBehavior = False
        Me.olvMusterReaders.View = System.Windows.Forms.View.Details
        '
        'olvColumnReaderName
        '
        Me.olvColumnReaderName.AspectName = "name"
        Me.olvColumnReaderName.FillsFreeSpace = True
        Me.olvColumnReaderName.Groupable = False
        Me.olvColumnReaderName.Hideable = False
        Me.olvColumnReaderName.IsEditable = False
        Me.olvColumnReaderName.Text = "Name"
        Me.olvColumnReaderName.WordWrap = True
        '
        'olvColumnReaderScanCount
        '
        Me.olvColumnReaderScanCount.AspectName = "granted_scan_count"
        Me.olvColumnReaderScanCount.Groupable = False
        Me.olvColumnReaderScanCount.Hideable = False
        Me.olvColumnReaderScanCount.IsEditable = False
        Me.olvColumnReaderScanCount.Text = "Granted"
        Me.olvColumnReaderScanCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.olvColumnReaderScanCount.Width = 80
        '
        'olvColumnRejectedCount
        '
        Me.olvColumnRejectedCount.AspectName = "rejected_count"
        Me.olvColumnRejectedCount.Groupable = False
        Me.olvColumnRejectedCount.Hideable = False
        Me.olvColumnRejectedCount.IsEditable = False
        Me.olvColumnRejectedCount.Text = "Rejected"
        Me.olvColumnRejectedCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.olvColumnRejectedCount.Width = 80
        '
        'olvColumnTotalScanCount
        '
        Me.olvColumnTotalScanCount.AspectName = "total_scan_count"
        Me.olvColumnTotalScanCount.Hideable = False
        Me.olvColumnTotalScanCount.IsEditable = False
        Me.olvColumnTotalScanCount.Text = "Total"
        Me.olvColumnTotalScanCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'olvZones
        '
        Me.olvZones.AllColumns.Add(Me.olvColumnZoneName)
        Me.olvZones.AllColumns.Add(Me.olvColumnZonesOccupancy)
        Me.olvZones.CellEditUseWholeCell = False
        Me.olvZones.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.olvColumnZoneName, Me.olvColumnZonesOccupancy})
        Me.olvZones.Cursor = System.Windows.Forms.Cursors.Default
        Me.olvZones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.olvZones.EmptyListMsg = "No Zones"
        Me.olvZones.EmptyListMsgFont = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.olvZones.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.olvZones.HideSelection = False
        Me.olvZones.Location = New System.Drawing.Point(0, 0)
        Me.olvZones.Name = "olvZones"
        Me.olvZones.ShowGroups = False
        Me.olvZones.Size = New System.Drawing.Size(293, 212)
        Me.olvZones.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.olvZones.TabIndex = 4
        Me.olvZones.UseCompatibleStateImageBehavior = False
        Me.olvZones.View = System.Windows.Forms.View.Details
        '
        'olvColumnZoneName
        '
        Me.olvColumnZoneName.AspectName = "name"
        Me.olvColumnZoneName.FillsFreeSpace = True
        Me.olvColumnZoneName.Groupable = False
        Me.olvColumnZoneName.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.olvColumnZoneName.Hideable = False
        Me.olvColumnZoneName.IsEditable = False
        Me.olvColumnZoneName.Text = "Zone"
        Me.olvColumnZoneName.Width = 120
        Me.olvColumnZoneName.WordWrap = True
        '
        'olvColumnZonesOccupancy
        '
        Me.olvColumnZonesOccupancy.AspectName = "zone_occupancy"
        Me.olvColumnZonesOccupancy.CellVerticalAlignment = System.Drawing.StringAlignment.Far
        Me.olvColumnZonesOccupancy.Groupable = False
        Me.olvColumnZonesOccupancy.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.olvColumnZonesOccupancy.IsEditable = False
        Me.olvColumnZonesOccupancy.MinimumWidth = 120
        Me.olvColumnZonesOccupancy.Sortable = False
        Me.olvColumnZonesOccupancy.Text = "Count"
        Me.olvColumnZonesOccupancy.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.olvColumnZonesOccupancy.Width = 120
        '
        'olvSummaries
        '
        Me.olvSummaries.AllColumns.Add(Me.colName)
        Me.olvSummaries.AllColumns.Add(Me.colValue)
		Me.olvSummaries.AlternateRowBackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.olvSummaries.CellEditUseWholeCell = False
		Me.olvSummaries.CellPadding = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(0, 0, 0, 0))
        Me.olvSummaries.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colValue})
        Me.olvSummaries.Cursor = System.Windows.Forms.Cursors.Default
        Me.olvSummaries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.olvSummaries.EmptyListMsg = "No Summaries Entered"
        Me.olvSummaries.EmptyListMsgFont = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.olvSummaries.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.olvSummaries.HideSelection = False
        Me.olvSummaries.Location = New System.Drawing.Point(0, 0)
        Me.olvSummaries.MultiSelect = False
        Me.olvSummaries.Name = "olvSummaries"
        Me.olvSummaries.RowHeight = 60
        Me.olvSummaries.ShowGroups = False
        Me.olvSummaries.Size = New System.Drawing.Size(474, 360)
        Me.olvSummaries.TabIndex = 3
        Me.olvSummaries.UseCompatibleStateImageBehavior = False
        Me.olvSummaries.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.AspectName = "name"
        Me.colName.CellVerticalAlignment = System.Drawing.StringAlignment.Center
        Me.colName.FillsFreeSpace = True
        Me.colName.Groupable = False
        Me.colName.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.colName.Hideable = False
        Me.colName.IsEditable = False
        Me.colName.Text = "Name"
        Me.colName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.colName.Width = 100
        Me.colName.WordWrap = True
        '
        'colValue
        '
        Me.colValue.AspectName = "query_result_value"
        Me.colValue.CellVerticalAlignment = System.Drawing.StringAlignment.Center
        Me.colValue.Groupable = False
        Me.colValue.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.colValue.IsEditable = False
        Me.colValue.MinimumWidth = 120
        Me.colValue.Text = "Value"
        Me.colValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colValue.Width = 120
        '
        'pnlFinishMuster
        '
        Me.pnlFinishMuster.Controls.Add(Me.btnFinishMuster)
        Me.pnlFinishMuster.Controls.Add(Me.lblStopWatch)
        Me.pnlFinishMuster.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFinishMuster.Location = New System.Drawing.Point(0, 360)
        Me.pnlFinishMuster.Name = "pnlFinishMuster"
        Me.pnlFinishMuster.Size = New System.Drawing.Size(474, 90)
        Me.pnlFinishMuster.TabIndex = 2
        '
        'btnFinishMuster
        '
        Me.btnFinishMuster.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFinishMuster.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.btnFinishMuster.Image = My.Resources.Resources.demuster
        Me.btnFinishMuster.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFinishMuster.Location = New System.Drawing.Point(2, 2)
        Me.btnFinishMuster.Name = "btnFinishMuster"
        Me.btnFinishMuster.Size = New System.Drawing.Size(303, 82)
        Me.btnFinishMuster.TabIndex = 0
        Me.btnFinishMuster.Text = "Finish Muster"
        Me.btnFinishMuster.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnFinishMuster.UseVisualStyleBackColor = True
        '
        'lblStopWatch
        '
        Me.lblStopWatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStopWatch.Font = New System.Drawing.Font("Microsoft Sans Serif", 23.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStopWatch.ForeColor = System.Drawing.Color.Red
        Me.lblStopWatch.Location = New System.Drawing.Point(311, 27)
        Me.lblStopWatch.Name = "lblStopWatch"
        Me.lblStopWatch.Size = New System.Drawing.Size(160, 43)
        Me.lblStopWatch.TabIndex = 1
        Me.lblStopWatch.Text = "00:00:00"
        Me.lblStopWatch.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tmrMusterTimer
        '
        Me.tmrMusterTimer.Interval = 500
        '
        'frmMapViewsDataView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(771, 450)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.dgvData)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMapViewsDataView"
        Me.Text = "Map Views Data View"
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.splitContainterZonesMusterReaders.Panel1.ResumeLayout(False)
        Me.splitContainterZonesMusterReaders.Panel2.ResumeLayout(False)
        CType(Me.splitContainterZonesMusterReaders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitContainterZonesMusterReaders.ResumeLayout(False)
        CType(Me.olvMusterReaders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.olvZones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.olvSummaries, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFinishMuster.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvData As DataGridView
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents splitContainterZonesMusterReaders As SplitContainer
    Friend WithEvents lblStopWatch As Label
    Friend WithEvents btnFinishMuster As Button
    Friend WithEvents pnlFinishMuster As Panel
    Friend WithEvents olvSummaries As BrightIdeasSoftware.ObjectListView
    Friend WithEvents colName As BrightIdeasSoftware.OLVColumn
    Friend WithEvents colValue As BrightIdeasSoftware.OLVColumn
    Friend WithEvents olvMusterReaders As BrightIdeasSoftware.ObjectListView
    Friend WithEvents olvColumnReaderName As BrightIdeasSoftware.OLVColumn
    Friend WithEvents olvColumnReaderScanCount As BrightIdeasSoftware.OLVColumn
    Friend WithEvents olvZones As BrightIdeasSoftware.ObjectListView
    Friend WithEvents olvColumnZoneName As BrightIdeasSoftware.OLVColumn
    Friend WithEvents olvColumnZonesOccupancy As BrightIdeasSoftware.OLVColumn
    Friend WithEvents olvColumnRejectedCount As BrightIdeasSoftware.OLVColumn
    Friend WithEvents olvColumnTotalScanCount As BrightIdeasSoftware.OLVColumn
    Friend WithEvents tmrMusterTimer As Timer
End Class
