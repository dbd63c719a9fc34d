Partial Class AboutBox1
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Private TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Private LogoPictureBox As System.Windows.Forms.PictureBox
    Private ProductNameLabel As System.Windows.Forms.Label
    Private VersionLabel As System.Windows.Forms.Label
    Private OKButton As System.Windows.Forms.Button
    Private ModelLabel As System.Windows.Forms.Label
    Private LabModel As System.Windows.Forms.Label
    Private LabCopyrights As System.Windows.Forms.Label
    Private CompanyLabel As System.Windows.Forms.Button
    Private CompLabel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutBox1))
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.ProductNameLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.LabCopyrights = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CompanyLabel = New System.Windows.Forms.Button()
        Me.CompLabel = New System.Windows.Forms.Button()
        Me.ModelLabel = New System.Windows.Forms.Label()
        Me.LabModel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel
        '
        resources.ApplyResources(Me.TableLayoutPanel, "TableLayoutPanel")
        Me.TableLayoutPanel.Controls.Add(Me.LogoPictureBox, 0, 0)
        Me.TableLayoutPanel.Controls.Add(Me.ProductNameLabel, 1, 0)
        Me.TableLayoutPanel.Controls.Add(Me.VersionLabel, 1, 1)
        Me.TableLayoutPanel.Controls.Add(Me.LabCopyrights, 1, 4)
        Me.TableLayoutPanel.Controls.Add(Me.OKButton, 3, 7)
        Me.TableLayoutPanel.Controls.Add(Me.CompanyLabel, 2, 7)
        Me.TableLayoutPanel.Controls.Add(Me.CompLabel, 1, 7)
        Me.TableLayoutPanel.Controls.Add(Me.ModelLabel, 1, 2)
        Me.TableLayoutPanel.Controls.Add(Me.LabModel, 1, 3)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        '
        'LogoPictureBox
        '
        resources.ApplyResources(Me.LogoPictureBox, "LogoPictureBox")
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.TableLayoutPanel.SetRowSpan(Me.LogoPictureBox, 8)
        Me.LogoPictureBox.TabStop = False
        '
        'ProductNameLabel
        '
        resources.ApplyResources(Me.ProductNameLabel, "ProductNameLabel")
        Me.ProductNameLabel.MaximumSize = New System.Drawing.Size(0, 17)
        Me.ProductNameLabel.Name = "ProductNameLabel"
        '
        'VersionLabel
        '
        resources.ApplyResources(Me.VersionLabel, "VersionLabel")
        Me.VersionLabel.MaximumSize = New System.Drawing.Size(0, 17)
        Me.VersionLabel.Name = "VersionLabel"
        '
        'LabCopyrights
        '
        resources.ApplyResources(Me.LabCopyrights, "LabCopyrights")
        Me.LabCopyrights.Name = "LabCopyrights"
        '
        'OKButton
        '
        resources.ApplyResources(Me.OKButton, "OKButton")
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OKButton.Name = "OKButton"
        '
        'CompanyLabel
        '
        resources.ApplyResources(Me.CompanyLabel, "CompanyLabel")
        Me.CompanyLabel.Name = "CompanyLabel"
        Me.CompanyLabel.UseVisualStyleBackColor = True
        '
        'CompLabel
        '
        resources.ApplyResources(Me.CompLabel, "CompLabel")
        Me.CompLabel.Name = "CompLabel"
        Me.CompLabel.UseVisualStyleBackColor = True
        '
        'ModelLabel
        '
        resources.ApplyResources(Me.ModelLabel, "ModelLabel")
        Me.ModelLabel.Name = "ModelLabel"
        '
        'LabModel
        '
        resources.ApplyResources(Me.LabModel, "LabModel")
        Me.LabModel.Name = "LabModel"
        '
        'AboutBox1
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutBox1"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel.ResumeLayout(False)
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
