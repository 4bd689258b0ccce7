Partial Class formMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtHyperlink As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents txtShortcut As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents lblHL As System.Windows.Forms.Label
    Friend WithEvents chkHLContactCompany As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents chkSCContactCompany As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents chkSCName As Janus.Windows.EditControls.UICheckBox
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lblSC As System.Windows.Forms.Label
    Friend WithEvents lblNFR As System.Windows.Forms.Label
    Friend WithEvents txtLink As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents txtDisplay As Janus.Windows.GridEX.EditControls.EditBox
    Friend WithEvents lblLink As System.Windows.Forms.Label
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents lblHTML As System.Windows.Forms.Label
    Friend WithEvents lblClipboard As System.Windows.Forms.Label
    Friend WithEvents lblShortcut As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(formMain))
        Me.txtHyperlink = New Janus.Windows.GridEX.EditControls.EditBox
        Me.txtShortcut = New Janus.Windows.GridEX.EditControls.EditBox
        Me.lblHL = New System.Windows.Forms.Label
        Me.chkHLContactCompany = New Janus.Windows.EditControls.UICheckBox
        Me.chkSCContactCompany = New Janus.Windows.EditControls.UICheckBox
        Me.chkSCName = New Janus.Windows.EditControls.UICheckBox
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.lblSC = New System.Windows.Forms.Label
        Me.lblNFR = New System.Windows.Forms.Label
        Me.txtLink = New Janus.Windows.GridEX.EditControls.EditBox
        Me.txtDisplay = New Janus.Windows.GridEX.EditControls.EditBox
        Me.lblLink = New System.Windows.Forms.Label
        Me.lblDisplay = New System.Windows.Forms.Label
        Me.lblHTML = New System.Windows.Forms.Label
        Me.lblClipboard = New System.Windows.Forms.Label
        Me.lblShortcut = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtHyperlink
        '
        Me.txtHyperlink.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.txtHyperlink.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.txtHyperlink.ButtonFont = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHyperlink.ButtonImage = CType(resources.GetObject("txtHyperlink.ButtonImage"), System.Drawing.Image)
        Me.txtHyperlink.ButtonImageSize = New System.Drawing.Size(16, 16)
        Me.txtHyperlink.ButtonStyle = Janus.Windows.GridEX.EditControls.EditButtonStyle.Image
        Me.txtHyperlink.ControlThemedAreas = CType(0, Janus.Windows.GridEX.ControlThemedAreas)
        Me.txtHyperlink.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHyperlink.Location = New System.Drawing.Point(8, 88)
        Me.txtHyperlink.Name = "txtHyperlink"
        Me.txtHyperlink.Size = New System.Drawing.Size(704, 22)
        Me.txtHyperlink.TabIndex = 1
        Me.txtHyperlink.TextAlignment = Janus.Windows.GridEX.TextAlignment.Near
        Me.txtHyperlink.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2003
        '
        'txtShortcut
        '
        Me.txtShortcut.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.txtShortcut.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.txtShortcut.ButtonFont = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShortcut.ButtonImage = CType(resources.GetObject("txtShortcut.ButtonImage"), System.Drawing.Image)
        Me.txtShortcut.ButtonImageSize = New System.Drawing.Size(16, 16)
        Me.txtShortcut.ButtonStyle = Janus.Windows.GridEX.EditControls.EditButtonStyle.Image
        Me.txtShortcut.ControlThemedAreas = CType(0, Janus.Windows.GridEX.ControlThemedAreas)
        Me.txtShortcut.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShortcut.Location = New System.Drawing.Point(8, 166)
        Me.txtShortcut.Multiline = True
        Me.txtShortcut.Name = "txtShortcut"
        Me.txtShortcut.Size = New System.Drawing.Size(703, 22)
        Me.txtShortcut.TabIndex = 2
        Me.txtShortcut.TextAlignment = Janus.Windows.GridEX.TextAlignment.Near
        Me.txtShortcut.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2003
        '
        'lblHL
        '
        Me.lblHL.BackColor = System.Drawing.Color.Transparent
        Me.lblHL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHL.Location = New System.Drawing.Point(8, 7)
        Me.lblHL.Name = "lblHL"
        Me.lblHL.Size = New System.Drawing.Size(100, 15)
        Me.lblHL.TabIndex = 4
        Me.lblHL.Text = "Hyperlink :"
        '
        'chkHLContactCompany
        '
        Me.chkHLContactCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHLContactCompany.Location = New System.Drawing.Point(8, 112)
        Me.chkHLContactCompany.Name = "chkHLContactCompany"
        Me.chkHLContactCompany.Size = New System.Drawing.Size(176, 16)
        Me.chkHLContactCompany.TabIndex = 6
        Me.chkHLContactCompany.Text = "Firmenname anhängen"
        Me.chkHLContactCompany.UseThemes = False
        Me.chkHLContactCompany.VisualStyle = Janus.Windows.UI.VisualStyle.Office2003
        '
        'chkSCContactCompany
        '
        Me.chkSCContactCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSCContactCompany.Location = New System.Drawing.Point(160, 190)
        Me.chkSCContactCompany.Name = "chkSCContactCompany"
        Me.chkSCContactCompany.Size = New System.Drawing.Size(192, 16)
        Me.chkSCContactCompany.TabIndex = 7
        Me.chkSCContactCompany.Text = "Firmenname anhängen"
        Me.chkSCContactCompany.UseThemes = False
        Me.chkSCContactCompany.VisualStyle = Janus.Windows.UI.VisualStyle.Office2003
        '
        'chkSCName
        '
        Me.chkSCName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSCName.Location = New System.Drawing.Point(8, 190)
        Me.chkSCName.Name = "chkSCName"
        Me.chkSCName.Size = New System.Drawing.Size(136, 16)
        Me.chkSCName.TabIndex = 8
        Me.chkSCName.Text = "Inklusive Name"
        Me.chkSCName.UseThemes = False
        Me.chkSCName.VisualStyle = Janus.Windows.UI.VisualStyle.Office2003
        '
        'lblSC
        '
        Me.lblSC.BackColor = System.Drawing.Color.Transparent
        Me.lblSC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSC.Location = New System.Drawing.Point(8, 144)
        Me.lblSC.Name = "lblSC"
        Me.lblSC.Size = New System.Drawing.Size(144, 20)
        Me.lblSC.TabIndex = 5
        Me.lblSC.Text = "Verknüpfungs-Datei :"
        '
        'lblNFR
        '
        Me.lblNFR.BackColor = System.Drawing.Color.Transparent
        Me.lblNFR.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNFR.ForeColor = System.Drawing.Color.Red
        Me.lblNFR.Location = New System.Drawing.Point(296, 8)
        Me.lblNFR.Name = "lblNFR"
        Me.lblNFR.Size = New System.Drawing.Size(416, 20)
        Me.lblNFR.TabIndex = 9
        Me.lblNFR.Text = "NFR Lizenzen sind nicht für den Wiederverkauf bestimmt"
        Me.lblNFR.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblNFR.Visible = False
        '
        'txtLink
        '
        Me.txtLink.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.txtLink.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.txtLink.ButtonFont = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLink.ButtonImage = CType(resources.GetObject("txtLink.ButtonImage"), System.Drawing.Image)
        Me.txtLink.ButtonImageSize = New System.Drawing.Size(16, 16)
        Me.txtLink.ButtonStyle = Janus.Windows.GridEX.EditControls.EditButtonStyle.Image
        Me.txtLink.ControlThemedAreas = CType(0, Janus.Windows.GridEX.ControlThemedAreas)
        Me.txtLink.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLink.Location = New System.Drawing.Point(8, 42)
        Me.txtLink.Name = "txtLink"
        Me.txtLink.ReadOnly = True
        Me.txtLink.Size = New System.Drawing.Size(344, 22)
        Me.txtLink.TabIndex = 10
        Me.txtLink.TextAlignment = Janus.Windows.GridEX.TextAlignment.Near
        Me.txtLink.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2003
        '
        'txtDisplay
        '
        Me.txtDisplay.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.txtDisplay.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.txtDisplay.ButtonFont = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDisplay.ButtonImage = CType(resources.GetObject("txtDisplay.ButtonImage"), System.Drawing.Image)
        Me.txtDisplay.ButtonImageSize = New System.Drawing.Size(16, 16)
        Me.txtDisplay.ButtonStyle = Janus.Windows.GridEX.EditControls.EditButtonStyle.Image
        Me.txtDisplay.ControlThemedAreas = CType(0, Janus.Windows.GridEX.ControlThemedAreas)
        Me.txtDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDisplay.Location = New System.Drawing.Point(368, 42)
        Me.txtDisplay.Name = "txtDisplay"
        Me.txtDisplay.Size = New System.Drawing.Size(344, 22)
        Me.txtDisplay.TabIndex = 11
        Me.txtDisplay.TextAlignment = Janus.Windows.GridEX.TextAlignment.Near
        Me.txtDisplay.VisualStyle = Janus.Windows.GridEX.VisualStyle.Office2003
        '
        'lblLink
        '
        Me.lblLink.BackColor = System.Drawing.Color.Transparent
        Me.lblLink.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLink.Location = New System.Drawing.Point(8, 27)
        Me.lblLink.Name = "lblLink"
        Me.lblLink.Size = New System.Drawing.Size(65, 15)
        Me.lblLink.TabIndex = 12
        Me.lblLink.Text = "Link :"
        '
        'lblDisplay
        '
        Me.lblDisplay.BackColor = System.Drawing.Color.Transparent
        Me.lblDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplay.Location = New System.Drawing.Point(368, 27)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(168, 15)
        Me.lblDisplay.TabIndex = 13
        Me.lblDisplay.Text = "Anzeige :"
        '
        'lblHTML
        '
        Me.lblHTML.BackColor = System.Drawing.Color.Transparent
        Me.lblHTML.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHTML.Location = New System.Drawing.Point(8, 73)
        Me.lblHTML.Name = "lblHTML"
        Me.lblHTML.Size = New System.Drawing.Size(168, 15)
        Me.lblHTML.TabIndex = 14
        Me.lblHTML.Text = "HTML :"
        '
        'lblClipboard
        '
        Me.lblClipboard.BackColor = System.Drawing.Color.Transparent
        Me.lblClipboard.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClipboard.Location = New System.Drawing.Point(336, 112)
        Me.lblClipboard.Name = "lblClipboard"
        Me.lblClipboard.Size = New System.Drawing.Size(376, 15)
        Me.lblClipboard.TabIndex = 15
        Me.lblClipboard.Text = "Icon anklicken um den Link in die Zwischenablage zu kopieren."
        Me.lblClipboard.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblShortcut
        '
        Me.lblShortcut.BackColor = System.Drawing.Color.Transparent
        Me.lblShortcut.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShortcut.Location = New System.Drawing.Point(336, 190)
        Me.lblShortcut.Name = "lblShortcut"
        Me.lblShortcut.Size = New System.Drawing.Size(376, 15)
        Me.lblShortcut.TabIndex = 16
        Me.lblShortcut.Text = "Icon anklicken um die Verknüpfung zu speichern."
        Me.lblShortcut.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'formMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(722, 216)
        Me.Controls.Add(Me.lblShortcut)
        Me.Controls.Add(Me.lblClipboard)
        Me.Controls.Add(Me.lblHTML)
        Me.Controls.Add(Me.lblDisplay)
        Me.Controls.Add(Me.lblLink)
        Me.Controls.Add(Me.txtDisplay)
        Me.Controls.Add(Me.txtLink)
        Me.Controls.Add(Me.lblNFR)
        Me.Controls.Add(Me.chkSCName)
        Me.Controls.Add(Me.chkSCContactCompany)
        Me.Controls.Add(Me.chkHLContactCompany)
        Me.Controls.Add(Me.lblSC)
        Me.Controls.Add(Me.lblHL)
        Me.Controls.Add(Me.txtShortcut)
        Me.Controls.Add(Me.txtHyperlink)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "formMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Link to ACT! 1.04"
        Me.ResumeLayout(False)

    End Sub

End Class
