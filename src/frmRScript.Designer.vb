<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRScript
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim FontInfo1 As Sgry.Azuki.FontInfo = New Sgry.Azuki.FontInfo()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRScript))
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonRun = New System.Windows.Forms.Button()
        Me.RichTextBoxMessage = New System.Windows.Forms.RichTextBox()
        Me.TextBoxOneLine = New System.Windows.Forms.TextBox()
        Me.ButtonOneLine = New System.Windows.Forms.Button()
        Me.ButtonRestart = New System.Windows.Forms.Button()
        Me.ButtonLoad = New System.Windows.Forms.Button()
        Me.CheckBoxTopMost = New System.Windows.Forms.CheckBox()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemExecSelectedScript = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItemShowResult = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemOK = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCancel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataGridViewInput = New System.Windows.Forms.DataGridView()
        Me.DataGridViewOutput = New System.Windows.Forms.DataGridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonViewTable = New System.Windows.Forms.Button()
        Me.ComboBoxOutputFormat = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxScript = New Sgry.Azuki.WinForms.AzukiControl()
        Me.NumericUpDownNotNullFontSize = New VRPScript.NumericUpDownNotNull(Me.components)
        Me.ToolStripMenuItemComment = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemUnComment = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.DataGridViewInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridViewOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.NumericUpDownNotNullFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(547, 577)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.Location = New System.Drawing.Point(385, 577)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSave.Location = New System.Drawing.Point(466, 577)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(75, 23)
        Me.ButtonSave.TabIndex = 2
        Me.ButtonSave.Text = "保存"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonRun
        '
        Me.ButtonRun.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonRun.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonRun.Location = New System.Drawing.Point(304, 577)
        Me.ButtonRun.Name = "ButtonRun"
        Me.ButtonRun.Size = New System.Drawing.Size(75, 23)
        Me.ButtonRun.TabIndex = 5
        Me.ButtonRun.Text = "実行"
        Me.ButtonRun.UseVisualStyleBackColor = True
        '
        'RichTextBoxMessage
        '
        Me.RichTextBoxMessage.AcceptsTab = True
        Me.RichTextBoxMessage.BackColor = System.Drawing.SystemColors.Window
        Me.RichTextBoxMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBoxMessage.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RichTextBoxMessage.ForeColor = System.Drawing.Color.DarkBlue
        Me.RichTextBoxMessage.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBoxMessage.Name = "RichTextBoxMessage"
        Me.RichTextBoxMessage.ReadOnly = True
        Me.RichTextBoxMessage.Size = New System.Drawing.Size(473, 228)
        Me.RichTextBoxMessage.TabIndex = 0
        Me.RichTextBoxMessage.Text = ""
        '
        'TextBoxOneLine
        '
        Me.TextBoxOneLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOneLine.BackColor = System.Drawing.Color.White
        Me.TextBoxOneLine.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxOneLine.Location = New System.Drawing.Point(12, 542)
        Me.TextBoxOneLine.Margin = New System.Windows.Forms.Padding(1)
        Me.TextBoxOneLine.Name = "TextBoxOneLine"
        Me.TextBoxOneLine.Size = New System.Drawing.Size(392, 20)
        Me.TextBoxOneLine.TabIndex = 0
        '
        'ButtonOneLine
        '
        Me.ButtonOneLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOneLine.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonOneLine.Location = New System.Drawing.Point(408, 541)
        Me.ButtonOneLine.Name = "ButtonOneLine"
        Me.ButtonOneLine.Size = New System.Drawing.Size(74, 23)
        Me.ButtonOneLine.TabIndex = 1
        Me.ButtonOneLine.Text = "1行実行"
        Me.ButtonOneLine.UseVisualStyleBackColor = True
        '
        'ButtonRestart
        '
        Me.ButtonRestart.Location = New System.Drawing.Point(93, 12)
        Me.ButtonRestart.Name = "ButtonRestart"
        Me.ButtonRestart.Size = New System.Drawing.Size(75, 23)
        Me.ButtonRestart.TabIndex = 6
        Me.ButtonRestart.Text = "R再起動"
        Me.ButtonRestart.UseVisualStyleBackColor = True
        '
        'ButtonLoad
        '
        Me.ButtonLoad.Location = New System.Drawing.Point(12, 12)
        Me.ButtonLoad.Name = "ButtonLoad"
        Me.ButtonLoad.Size = New System.Drawing.Size(75, 23)
        Me.ButtonLoad.TabIndex = 5
        Me.ButtonLoad.Text = "データ読込"
        Me.ButtonLoad.UseVisualStyleBackColor = True
        '
        'CheckBoxTopMost
        '
        Me.CheckBoxTopMost.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxTopMost.AutoSize = True
        Me.CheckBoxTopMost.Location = New System.Drawing.Point(448, 16)
        Me.CheckBoxTopMost.Name = "CheckBoxTopMost"
        Me.CheckBoxTopMost.Size = New System.Drawing.Size(93, 16)
        Me.CheckBoxTopMost.TabIndex = 2
        Me.CheckBoxTopMost.Text = "最前面に表示"
        Me.CheckBoxTopMost.UseVisualStyleBackColor = True
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonHelp.Location = New System.Drawing.Point(547, 12)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(75, 23)
        Me.ButtonHelp.TabIndex = 0
        Me.ButtonHelp.Text = "HELP"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemCopy, Me.ToolStripMenuItemPaste, Me.ToolStripSeparator1, Me.ToolStripMenuItemExecSelectedScript, Me.ToolStripMenuItemComment, Me.ToolStripMenuItemUnComment, Me.ToolStripMenuItemHelp, Me.ToolStripSeparator2, Me.ToolStripMenuItemShowResult, Me.ToolStripMenuItemRun, Me.ToolStripMenuItemOK, Me.ToolStripMenuItemSave, Me.ToolStripMenuItemCancel, Me.ToolStripMenuItemSearch})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(242, 302)
        '
        'ToolStripMenuItemCopy
        '
        Me.ToolStripMenuItemCopy.Name = "ToolStripMenuItemCopy"
        Me.ToolStripMenuItemCopy.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemCopy.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemCopy.Text = "コピー"
        '
        'ToolStripMenuItemPaste
        '
        Me.ToolStripMenuItemPaste.Name = "ToolStripMenuItemPaste"
        Me.ToolStripMenuItemPaste.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemPaste.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemPaste.Text = "貼り付け"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(238, 6)
        '
        'ToolStripMenuItemExecSelectedScript
        '
        Me.ToolStripMenuItemExecSelectedScript.Name = "ToolStripMenuItemExecSelectedScript"
        Me.ToolStripMenuItemExecSelectedScript.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemExecSelectedScript.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemExecSelectedScript.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemExecSelectedScript.Text = "選択範囲実行"
        '
        'ToolStripMenuItemHelp
        '
        Me.ToolStripMenuItemHelp.Name = "ToolStripMenuItemHelp"
        Me.ToolStripMenuItemHelp.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemHelp.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.ToolStripMenuItemHelp.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemHelp.Text = "HELP"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(238, 6)
        '
        'ToolStripMenuItemShowResult
        '
        Me.ToolStripMenuItemShowResult.Name = "ToolStripMenuItemShowResult"
        Me.ToolStripMenuItemShowResult.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemShowResult.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.ToolStripMenuItemShowResult.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemShowResult.Text = "結果表示"
        '
        'ToolStripMenuItemRun
        '
        Me.ToolStripMenuItemRun.Name = "ToolStripMenuItemRun"
        Me.ToolStripMenuItemRun.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemRun.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.ToolStripMenuItemRun.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemRun.Text = "実行＆結果保存(実行)"
        '
        'ToolStripMenuItemOK
        '
        Me.ToolStripMenuItemOK.Name = "ToolStripMenuItemOK"
        Me.ToolStripMenuItemOK.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemOK.ShortcutKeys = System.Windows.Forms.Keys.F12
        Me.ToolStripMenuItemOK.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemOK.Text = "保存＆閉じる(OK)"
        '
        'ToolStripMenuItemSave
        '
        Me.ToolStripMenuItemSave.Name = "ToolStripMenuItemSave"
        Me.ToolStripMenuItemSave.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemSave.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemSave.Text = "スクリプト保存(保存)"
        '
        'ToolStripMenuItemCancel
        '
        Me.ToolStripMenuItemCancel.Name = "ToolStripMenuItemCancel"
        Me.ToolStripMenuItemCancel.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemCancel.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemCancel.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemCancel.Text = "閉じる(Cancel)"
        '
        'ToolStripMenuItemSearch
        '
        Me.ToolStripMenuItemSearch.Name = "ToolStripMenuItemSearch"
        Me.ToolStripMenuItemSearch.ShortcutKeyDisplayString = ""
        Me.ToolStripMenuItemSearch.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.ToolStripMenuItemSearch.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemSearch.Text = "検索＆置換"
        '
        'DataGridViewInput
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewInput.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewInput.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewInput.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewInput.Location = New System.Drawing.Point(3, 3)
        Me.DataGridViewInput.Name = "DataGridViewInput"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewInput.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewInput.RowHeadersVisible = False
        Me.DataGridViewInput.RowTemplate.Height = 21
        Me.DataGridViewInput.Size = New System.Drawing.Size(128, 255)
        Me.DataGridViewInput.TabIndex = 0
        '
        'DataGridViewOutput
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewOutput.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridViewOutput.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewOutput.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridViewOutput.Location = New System.Drawing.Point(3, 264)
        Me.DataGridViewOutput.Name = "DataGridViewOutput"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewOutput.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridViewOutput.RowHeadersVisible = False
        Me.DataGridViewOutput.RowTemplate.Height = 21
        Me.DataGridViewOutput.Size = New System.Drawing.Size(128, 256)
        Me.DataGridViewOutput.TabIndex = 6
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 41)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TextBoxScript)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.RichTextBoxMessage)
        Me.SplitContainer1.Size = New System.Drawing.Size(473, 493)
        Me.SplitContainer1.SplitterDistance = 261
        Me.SplitContainer1.TabIndex = 7
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.DataGridViewInput, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DataGridViewOutput, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(488, 41)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(134, 523)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'ButtonViewTable
        '
        Me.ButtonViewTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonViewTable.Location = New System.Drawing.Point(223, 577)
        Me.ButtonViewTable.Name = "ButtonViewTable"
        Me.ButtonViewTable.Size = New System.Drawing.Size(75, 23)
        Me.ButtonViewTable.TabIndex = 9
        Me.ButtonViewTable.Text = "結果表示"
        Me.ButtonViewTable.UseVisualStyleBackColor = True
        '
        'ComboBoxOutputFormat
        '
        Me.ComboBoxOutputFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOutputFormat.FormattingEnabled = True
        Me.ComboBoxOutputFormat.Location = New System.Drawing.Point(319, 15)
        Me.ComboBoxOutputFormat.Name = "ComboBoxOutputFormat"
        Me.ComboBoxOutputFormat.Size = New System.Drawing.Size(121, 20)
        Me.ComboBoxOutputFormat.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(232, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 12)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "出力データ形式"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 582)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 12)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "フォントサイズ"
        '
        'TextBoxScript
        '
        Me.TextBoxScript.BackColor = System.Drawing.Color.White
        Me.TextBoxScript.ContextMenuStrip = Me.ContextMenuStrip1
        Me.TextBoxScript.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextBoxScript.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxScript.DrawingOption = CType(574, Sgry.Azuki.DrawingOption)
        Me.TextBoxScript.FirstVisibleLine = 0
        Me.TextBoxScript.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.0!)
        FontInfo1.Name = "ＭＳ ゴシック"
        FontInfo1.Size = 14
        FontInfo1.Style = System.Drawing.FontStyle.Regular
        Me.TextBoxScript.FontInfo = FontInfo1
        Me.TextBoxScript.ForeColor = System.Drawing.Color.Black
        Me.TextBoxScript.HRulerIndicatorType = CType(2, Sgry.Azuki.HRulerIndicatorType)
        Me.TextBoxScript.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxScript.Name = "TextBoxScript"
        Me.TextBoxScript.ScrollPos = New System.Drawing.Point(0, 0)
        Me.TextBoxScript.ScrollsBeyondLastLine = False
        Me.TextBoxScript.ShowsDirtBar = False
        Me.TextBoxScript.Size = New System.Drawing.Size(473, 261)
        Me.TextBoxScript.TabIndex = 0
        Me.TextBoxScript.ViewWidth = 4143
        '
        'NumericUpDownNotNullFontSize
        '
        Me.NumericUpDownNotNullFontSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownNotNullFontSize.AutoChangeIncrement = False
        Me.NumericUpDownNotNullFontSize.DecimalPlaces = 1
        Me.NumericUpDownNotNullFontSize.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.NumericUpDownNotNullFontSize.Location = New System.Drawing.Point(82, 577)
        Me.NumericUpDownNotNullFontSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownNotNullFontSize.Name = "NumericUpDownNotNullFontSize"
        Me.NumericUpDownNotNullFontSize.PositiveNumber = False
        Me.NumericUpDownNotNullFontSize.Size = New System.Drawing.Size(55, 19)
        Me.NumericUpDownNotNullFontSize.TabIndex = 12
        Me.NumericUpDownNotNullFontSize.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'ToolStripMenuItemComment
        '
        Me.ToolStripMenuItemComment.Name = "ToolStripMenuItemComment"
        Me.ToolStripMenuItemComment.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.ToolStripMenuItemComment.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemComment.Text = "選択範囲コメントアウト"
        '
        'ToolStripMenuItemUnComment
        '
        Me.ToolStripMenuItemUnComment.Name = "ToolStripMenuItemUnComment"
        Me.ToolStripMenuItemUnComment.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.ToolStripMenuItemUnComment.Size = New System.Drawing.Size(241, 22)
        Me.ToolStripMenuItemUnComment.Text = "選択範囲コメント解除"
        '
        'frmRScript
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 612)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ComboBoxOutputFormat)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ButtonViewTable)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonRestart)
        Me.Controls.Add(Me.ButtonOneLine)
        Me.Controls.Add(Me.ButtonLoad)
        Me.Controls.Add(Me.TextBoxOneLine)
        Me.Controls.Add(Me.NumericUpDownNotNullFontSize)
        Me.Controls.Add(Me.CheckBoxTopMost)
        Me.Controls.Add(Me.ButtonRun)
        Me.Controls.Add(Me.ButtonHelp)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(650, 400)
        Me.Name = "frmRScript"
        Me.Text = "Rスクリプト"
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.DataGridViewInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridViewOutput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.NumericUpDownNotNullFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents RichTextBoxMessage As System.Windows.Forms.RichTextBox
    Friend WithEvents TextBoxOneLine As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOneLine As System.Windows.Forms.Button
    Friend WithEvents ButtonRun As System.Windows.Forms.Button
    Friend WithEvents ButtonRestart As System.Windows.Forms.Button
    Friend WithEvents ButtonLoad As System.Windows.Forms.Button
    Friend WithEvents CheckBoxTopMost As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItemExecSelectedScript As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemRun As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemOK As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCancel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents DataGridViewInput As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewOutput As System.Windows.Forms.DataGridView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStripMenuItemHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonViewTable As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItemShowResult As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextBoxScript As Sgry.Azuki.WinForms.AzukiControl
    Friend WithEvents ComboBoxOutputFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItemSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NumericUpDownNotNullFontSize As VRPScript.NumericUpDownNotNull
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolStripMenuItemComment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemUnComment As System.Windows.Forms.ToolStripMenuItem
End Class
