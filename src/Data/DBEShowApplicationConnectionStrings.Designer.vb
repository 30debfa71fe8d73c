Namespace Data
Partial Class DBEShowApplicationConnectionStrings
    Inherits VelmeNex.StrataFrame.UI.Windows.Forms.ThemeWindowBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DBEShowApplicationConnectionStrings))
        Me.lvConnections = New System.Windows.Forms.ListView
        Me.colTitle = New System.Windows.Forms.ColumnHeader
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdSelect = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.txtDetail = New System.Windows.Forms.TextBox
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lvConnections
        '
        Me.lvConnections.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvConnections.BackColor = System.Drawing.Color.White
        Me.lvConnections.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colTitle})
        Me.lvConnections.FullRowSelect = True
        Me.lvConnections.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvConnections.Location = New System.Drawing.Point(19, 46)
        Me.lvConnections.MultiSelect = False
        Me.lvConnections.Name = "lvConnections"
        Me.lvConnections.Size = New System.Drawing.Size(419, 259)
        Me.lvConnections.SmallImageList = Me.imgList
        Me.lvConnections.TabIndex = 0
        Me.lvConnections.UseCompatibleStateImageBehavior = False
        Me.lvConnections.View = System.Windows.Forms.View.Details
        '
        'colTitle
        '
        Me.colTitle.Text = "Connections"
        Me.colTitle.Width = 390
        '
        'imgList
        '
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgList.Images.SetKeyName(0, "data.ico")
        Me.imgList.Images.SetKeyName(1, "data_ok.ico")
        '
        'cmdSelect
        '
        Me.cmdSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelect.Enabled = False
        Me.cmdSelect.Location = New System.Drawing.Point(461, 46)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(75, 23)
        Me.cmdSelect.TabIndex = 1
        Me.cmdSelect.Text = "&Select"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(461, 76)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(461, 255)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAdd.TabIndex = 3
        Me.cmdAdd.Text = "&Add..."
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Enabled = False
        Me.cmdEdit.Location = New System.Drawing.Point(461, 284)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(75, 23)
        Me.cmdEdit.TabIndex = 4
        Me.cmdEdit.Text = "&Edit..."
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Enabled = False
        Me.cmdDelete.Location = New System.Drawing.Point(461, 342)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(75, 23)
        Me.cmdDelete.TabIndex = 5
        Me.cmdDelete.Text = "&Delete"
        '
        'txtDetail
        '
        Me.txtDetail.AcceptsReturn = True
        Me.txtDetail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDetail.Location = New System.Drawing.Point(19, 304)
        Me.txtDetail.Multiline = True
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.ReadOnly = True
        Me.txtDetail.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDetail.Size = New System.Drawing.Size(419, 61)
        Me.txtDetail.TabIndex = 6
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.Enabled = False
        Me.cmdCopy.Location = New System.Drawing.Point(461, 313)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(75, 23)
        Me.cmdCopy.TabIndex = 7
        Me.cmdCopy.Text = "C&opy..."
        '
        'DBEShowApplicationConnectionStrings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(560, 384)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.txtDetail)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.lvConnections)
        Me.IgnoreTransparencySettings = True
        Me.Name = "DBEShowApplicationConnectionStrings"
        Me.Text = "DBEShowApplicationConnectionStrings"
        Me.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.ThemeEnabled
        Me.Title = "Application Database Connections"
        Me.TopMost = False
        Me.TransparencyKey = System.Drawing.Color.Empty
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvConnections As System.Windows.Forms.ListView
    Friend WithEvents colTitle As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdSelect As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents imgList As System.Windows.Forms.ImageList
    Friend WithEvents txtDetail As System.Windows.Forms.TextBox
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
End Class
End Namespace
