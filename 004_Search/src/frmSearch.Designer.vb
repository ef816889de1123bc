<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearch))
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.lblSearchPart_Desc = New System.Windows.Forms.Label()
        Me.btnSearchPart = New System.Windows.Forms.Button()
        Me.txtSearchPart = New System.Windows.Forms.TextBox()
        Me.ofdFile = New System.Windows.Forms.OpenFileDialog()
        Me.btnSearchFile = New System.Windows.Forms.Button()
        Me.lblSearchFile_Desc = New System.Windows.Forms.Label()
        Me.lblSearching = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.sfdRestore = New System.Windows.Forms.SaveFileDialog()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.fbdDir = New System.Windows.Forms.FolderBrowserDialog()
        Me.trvFound = New System.Windows.Forms.TreeView()
        Me.cmsOpen = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tmiOpenDefault = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmiOpenText = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmiSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.tmiSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmiSaveOriginal = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsOpen.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCaption
        '
        Me.lblCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(93, 9)
        Me.lblCaption.Margin = New System.Windows.Forms.Padding(3, 0, 3, 10)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(505, 32)
        Me.lblCaption.TabIndex = 0
        Me.lblCaption.Text = "Sie können alle Sicherungen durchsuchen."
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSearchPart_Desc
        '
        Me.lblSearchPart_Desc.AutoSize = True
        Me.lblSearchPart_Desc.Location = New System.Drawing.Point(12, 93)
        Me.lblSearchPart_Desc.Name = "lblSearchPart_Desc"
        Me.lblSearchPart_Desc.Size = New System.Drawing.Size(141, 14)
        Me.lblSearchPart_Desc.TabIndex = 1
        Me.lblSearchPart_Desc.Text = "Nach einem Suchbegriff:"
        '
        'btnSearchPart
        '
        Me.btnSearchPart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearchPart.Location = New System.Drawing.Point(506, 90)
        Me.btnSearchPart.Name = "btnSearchPart"
        Me.btnSearchPart.Size = New System.Drawing.Size(92, 22)
        Me.btnSearchPart.TabIndex = 1
        Me.btnSearchPart.Text = "Suchen"
        Me.btnSearchPart.UseVisualStyleBackColor = True
        '
        'txtSearchPart
        '
        Me.txtSearchPart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearchPart.Location = New System.Drawing.Point(171, 90)
        Me.txtSearchPart.Name = "txtSearchPart"
        Me.txtSearchPart.Size = New System.Drawing.Size(329, 22)
        Me.txtSearchPart.TabIndex = 0
        '
        'ofdFile
        '
        Me.ofdFile.SupportMultiDottedExtensions = True
        Me.ofdFile.Title = "Geben Sie das Original an, dessen Sicherungen Sie suchen"
        '
        'btnSearchFile
        '
        Me.btnSearchFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearchFile.Location = New System.Drawing.Point(506, 63)
        Me.btnSearchFile.Name = "btnSearchFile"
        Me.btnSearchFile.Size = New System.Drawing.Size(91, 22)
        Me.btnSearchFile.TabIndex = 1
        Me.btnSearchFile.Text = "Wählen"
        Me.btnSearchFile.UseVisualStyleBackColor = True
        '
        'lblSearchFile_Desc
        '
        Me.lblSearchFile_Desc.AutoSize = True
        Me.lblSearchFile_Desc.Location = New System.Drawing.Point(12, 67)
        Me.lblSearchFile_Desc.Name = "lblSearchFile_Desc"
        Me.lblSearchFile_Desc.Size = New System.Drawing.Size(318, 14)
        Me.lblSearchFile_Desc.TabIndex = 4
        Me.lblSearchFile_Desc.Text = "Nach allen verfügbaren Ständen einer bestimmten Datei:"
        '
        'lblSearching
        '
        Me.lblSearching.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSearching.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearching.ForeColor = System.Drawing.Color.Green
        Me.lblSearching.Location = New System.Drawing.Point(12, 118)
        Me.lblSearching.Name = "lblSearching"
        Me.lblSearching.Size = New System.Drawing.Size(585, 33)
        Me.lblSearching.TabIndex = 5
        Me.lblSearching.Text = "Suche nach..."
        Me.lblSearching.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.Search.My.Resources.Resources.HDD_Search_481
        Me.PictureBox1.Location = New System.Drawing.Point(11, 9)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(58, 55)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'sfdRestore
        '
        Me.sfdRestore.Title = "Datei wiederherstellen"
        '
        'btnRestore
        '
        Me.btnRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestore.Location = New System.Drawing.Point(368, 375)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(229, 22)
        Me.btnRestore.TabIndex = 7
        Me.btnRestore.Text = "Datei wiederherstellen"
        Me.btnRestore.UseVisualStyleBackColor = True
        '
        'trvFound
        '
        Me.trvFound.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trvFound.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trvFound.FullRowSelect = True
        Me.trvFound.HideSelection = False
        Me.trvFound.Location = New System.Drawing.Point(12, 161)
        Me.trvFound.Name = "trvFound"
        Me.trvFound.ShowRootLines = False
        Me.trvFound.Size = New System.Drawing.Size(585, 201)
        Me.trvFound.TabIndex = 8
        '
        'cmsOpen
        '
        Me.cmsOpen.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tmiOpenDefault, Me.tmiOpenText, Me.tmiSeparator, Me.tmiSaveAs, Me.tmiSaveOriginal})
        Me.cmsOpen.Name = "cmsOpen"
        Me.cmsOpen.Size = New System.Drawing.Size(422, 98)
        '
        'tmiOpenDefault
        '
        Me.tmiOpenDefault.Name = "tmiOpenDefault"
        Me.tmiOpenDefault.Size = New System.Drawing.Size(421, 22)
        Me.tmiOpenDefault.Text = "Mit Standardprogramm öffnen"
        '
        'tmiOpenText
        '
        Me.tmiOpenText.Name = "tmiOpenText"
        Me.tmiOpenText.Size = New System.Drawing.Size(421, 22)
        Me.tmiOpenText.Text = "Mit internem Texteditor öffnen"
        '
        'tmiSeparator
        '
        Me.tmiSeparator.Name = "tmiSeparator"
        Me.tmiSeparator.Size = New System.Drawing.Size(418, 6)
        '
        'tmiSaveAs
        '
        Me.tmiSaveAs.Name = "tmiSaveAs"
        Me.tmiSaveAs.Size = New System.Drawing.Size(421, 22)
        Me.tmiSaveAs.Text = "Speichern unter..."
        '
        'tmiSaveOriginal
        '
        Me.tmiSaveOriginal.Name = "tmiSaveOriginal"
        Me.tmiSaveOriginal.Size = New System.Drawing.Size(421, 22)
        Me.tmiSaveOriginal.Text = "Am Ursprungsort wiederherstellen, aktuelle Version überschreiben"
        '
        'frmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(610, 409)
        Me.Controls.Add(Me.trvFound)
        Me.Controls.Add(Me.btnRestore)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblSearching)
        Me.Controls.Add(Me.lblSearchFile_Desc)
        Me.Controls.Add(Me.txtSearchPart)
        Me.Controls.Add(Me.btnSearchFile)
        Me.Controls.Add(Me.btnSearchPart)
        Me.Controls.Add(Me.lblSearchPart_Desc)
        Me.Controls.Add(Me.lblCaption)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSearch"
        Me.Text = "Sicherungen durchsuchen"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsOpen.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents lblSearchPart_Desc As System.Windows.Forms.Label
    Friend WithEvents btnSearchPart As System.Windows.Forms.Button
    Friend WithEvents txtSearchPart As System.Windows.Forms.TextBox
    Friend WithEvents ofdFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnSearchFile As System.Windows.Forms.Button
    Friend WithEvents lblSearchFile_Desc As System.Windows.Forms.Label
    Friend WithEvents lblSearching As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents sfdRestore As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnRestore As System.Windows.Forms.Button
    Friend WithEvents fbdDir As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents trvFound As System.Windows.Forms.TreeView
    Friend WithEvents cmsOpen As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tmiOpenDefault As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmiOpenText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmiSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmiSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tmiSaveOriginal As System.Windows.Forms.ToolStripMenuItem
End Class
