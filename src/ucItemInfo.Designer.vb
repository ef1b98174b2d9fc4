<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucItemInfo
    Inherits J2.myUserControl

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
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.UcShowHideLine1 = New J2.ucShowHideLine()
        Me.lbLocQtys = New J2.myListBox(Me.components)
        Me.ItemBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tlpMain.SuspendLayout()
        CType(Me.ItemBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMain.BackColor = System.Drawing.Color.Transparent
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.UcShowHideLine1, 0, 0)
        Me.tlpMain.Controls.Add(Me.lbLocQtys, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Size = New System.Drawing.Size(126, 112)
        Me.tlpMain.TabIndex = 4
        '
        'UcShowHideLine1
        '
        Me.UcShowHideLine1.AutoSize = True
        Me.UcShowHideLine1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.UcShowHideLine1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcShowHideLine1.HeaderText = "Item Info Plugin"
        Me.UcShowHideLine1.Location = New System.Drawing.Point(0, 0)
        Me.UcShowHideLine1.Name = "UcShowHideLine1"
        Me.UcShowHideLine1.Size = New System.Drawing.Size(126, 10)
        Me.UcShowHideLine1.TabIndex = 0
        '
        'lbLocQtys
        '
        Me.lbLocQtys.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbLocQtys.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lbLocQtys.FormattingEnabled = True
        Me.lbLocQtys.Location = New System.Drawing.Point(3, 13)
        Me.lbLocQtys.Name = "lbLocQtys"
        Me.lbLocQtys.Size = New System.Drawing.Size(120, 96)
        Me.lbLocQtys.TabIndex = 1
        '
        'ItemBindingSource
        '
        Me.ItemBindingSource.DataSource = GetType(IBS_DAL.IItem)
        '
        'ucItemInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.tlpMain)
        MyBase.Name = "ucItemInfo"
        Me.Size = New System.Drawing.Size(126, 112)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        CType(Me.ItemBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents spnPersons As J2.myNumericUpDown
    Friend WithEvents lblIcon As J2.myLabel
    Friend WithEvents flpPricePerPerson As J2.myFlowLayoutPanel
    Friend WithEvents pbFootNote As J2.myPictureButton
    Friend WithEvents pbOtherDetails As J2.myPictureButton
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ItemBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents UcShowHideLine1 As J2.ucShowHideLine
    Friend WithEvents lbLocQtys As J2.myListBox

End Class
