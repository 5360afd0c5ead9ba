<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label_kolejne = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.CheckBox_Automat = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button_Eksportuj = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(44, 58)
        '
        'Label_kolejne
        '
        Me.Label_kolejne.AutoSize = True
        Me.Label_kolejne.Location = New System.Drawing.Point(8, 51)
        Me.Label_kolejne.Name = "Label_kolejne"
        Me.Label_kolejne.Size = New System.Drawing.Size(92, 13)
        Me.Label_kolejne.TabIndex = 30
        Me.Label_kolejne.Text = "kojejny eksport za"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 13)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Eksportuj co [min]"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(105, 19)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(68, 20)
        Me.NumericUpDown1.TabIndex = 28
        Me.NumericUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CheckBox_Automat
        '
        Me.CheckBox_Automat.AutoSize = True
        Me.CheckBox_Automat.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Automat.Checked = True
        Me.CheckBox_Automat.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Automat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Automat.Location = New System.Drawing.Point(19, 32)
        Me.CheckBox_Automat.Name = "CheckBox_Automat"
        Me.CheckBox_Automat.Size = New System.Drawing.Size(138, 17)
        Me.CheckBox_Automat.TabIndex = 31
        Me.CheckBox_Automat.Text = "Eksportuj automatycznie"
        Me.CheckBox_Automat.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.Label_kolejne)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Location = New System.Drawing.Point(12, 34)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(181, 80)
        Me.GroupBox1.TabIndex = 32
        Me.GroupBox1.TabStop = False
        '
        'Button_Eksportuj
        '
        Me.Button_Eksportuj.BackgroundImage = CType(resources.GetObject("Button_Eksportuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Eksportuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Eksportuj.Image = CType(resources.GetObject("Button_Eksportuj.Image"), System.Drawing.Image)
        Me.Button_Eksportuj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Eksportuj.Location = New System.Drawing.Point(208, 34)
        Me.Button_Eksportuj.Name = "Button_Eksportuj"
        Me.Button_Eksportuj.Size = New System.Drawing.Size(197, 80)
        Me.Button_Eksportuj.TabIndex = 33
        Me.Button_Eksportuj.Text = "Eksportuj teraz"
        Me.Button_Eksportuj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Eksportuj.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.Button_Eksportuj.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 60000
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "JK_XML2Evbefen"
        Me.NotifyIcon1.Visible = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(417, 161)
        Me.Controls.Add(Me.CheckBox_Automat)
        Me.Controls.Add(Me.Button_Eksportuj)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Eksport file 2 FTP"
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.Button_Eksportuj, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Automat, 0)
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_kolejne As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents NumericUpDown1 As NumericUpDown
    Friend WithEvents CheckBox_Automat As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Button_Eksportuj As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents NotifyIcon1 As NotifyIcon
End Class
