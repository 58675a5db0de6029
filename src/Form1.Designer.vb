<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pbox_Graph = New System.Windows.Forms.PictureBox
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ListView1 = New PrinoLor.ListViewFlickerFree
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btn_Channels = New System.Windows.Forms.Button
        Me.btn_EditSlots = New System.Windows.Forms.Button
        Me.btn_ChangeMode = New System.Windows.Forms.Button
        Me.tkbar_Zoom = New PrinoLor.MyTrackBar
        Me.rb_QualityAndDetect = New System.Windows.Forms.RadioButton
        Me.rb_Signal = New System.Windows.Forms.RadioButton
        Me.rb_Quality = New System.Windows.Forms.RadioButton
        Me.rb_Detect = New System.Windows.Forms.RadioButton
        CType(Me.pbox_Graph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbox_Graph
        '
        Me.pbox_Graph.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pbox_Graph.BackColor = System.Drawing.Color.White
        Me.pbox_Graph.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbox_Graph.Location = New System.Drawing.Point(0, 0)
        Me.pbox_Graph.Name = "pbox_Graph"
        Me.pbox_Graph.Size = New System.Drawing.Size(547, 227)
        Me.pbox_Graph.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbox_Graph.TabIndex = 5
        Me.pbox_Graph.TabStop = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.Color.Silver
        Me.SplitContainer1.Location = New System.Drawing.Point(8, 8)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListView1)
        Me.SplitContainer1.Panel1MinSize = 80
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.pbox_Graph)
        Me.SplitContainer1.Panel2MinSize = 100
        Me.SplitContainer1.Size = New System.Drawing.Size(647, 400)
        Me.SplitContainer1.SplitterDistance = 160
        Me.SplitContainer1.SplitterWidth = 10
        Me.SplitContainer1.TabIndex = 0
        Me.SplitContainer1.TabStop = False
        '
        'ListView1
        '
        Me.ListView1.BackColor = System.Drawing.Color.White
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(647, 160)
        Me.ListView1.TabIndex = 1
        Me.ListView1.TabStop = False
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.LightGray
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.btn_Channels)
        Me.Panel1.Controls.Add(Me.btn_EditSlots)
        Me.Panel1.Controls.Add(Me.btn_ChangeMode)
        Me.Panel1.Controls.Add(Me.tkbar_Zoom)
        Me.Panel1.Controls.Add(Me.rb_QualityAndDetect)
        Me.Panel1.Controls.Add(Me.rb_Signal)
        Me.Panel1.Controls.Add(Me.rb_Quality)
        Me.Panel1.Controls.Add(Me.rb_Detect)
        Me.Panel1.Location = New System.Drawing.Point(554, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(93, 227)
        Me.Panel1.TabIndex = 6
        '
        'btn_Channels
        '
        Me.btn_Channels.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Channels.ForeColor = System.Drawing.Color.Black
        Me.btn_Channels.Location = New System.Drawing.Point(5, 85)
        Me.btn_Channels.Name = "btn_Channels"
        Me.btn_Channels.Size = New System.Drawing.Size(82, 36)
        Me.btn_Channels.TabIndex = 12
        Me.btn_Channels.TabStop = False
        Me.btn_Channels.Text = "Channels"
        Me.btn_Channels.UseVisualStyleBackColor = True
        '
        'btn_EditSlots
        '
        Me.btn_EditSlots.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_EditSlots.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_EditSlots.ForeColor = System.Drawing.Color.Black
        Me.btn_EditSlots.Location = New System.Drawing.Point(4, 4)
        Me.btn_EditSlots.Name = "btn_EditSlots"
        Me.btn_EditSlots.Size = New System.Drawing.Size(82, 23)
        Me.btn_EditSlots.TabIndex = 5
        Me.btn_EditSlots.TabStop = False
        Me.btn_EditSlots.Text = "Edit Slots"
        Me.btn_EditSlots.UseVisualStyleBackColor = True
        '
        'btn_ChangeMode
        '
        Me.btn_ChangeMode.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_ChangeMode.ForeColor = System.Drawing.Color.Black
        Me.btn_ChangeMode.Location = New System.Drawing.Point(4, 60)
        Me.btn_ChangeMode.Name = "btn_ChangeMode"
        Me.btn_ChangeMode.Size = New System.Drawing.Size(82, 23)
        Me.btn_ChangeMode.TabIndex = 7
        Me.btn_ChangeMode.TabStop = False
        Me.btn_ChangeMode.Text = "Change mode"
        Me.btn_ChangeMode.UseVisualStyleBackColor = True
        '
        'tkbar_Zoom
        '
        Me.tkbar_Zoom.BackColor = System.Drawing.Color.Transparent
        Me.tkbar_Zoom.BorderRoundRectSize = New System.Drawing.Size(8, 8)
        Me.tkbar_Zoom.DefaultValue = 2
        Me.tkbar_Zoom.LargeChange = CType(5, UInteger)
        Me.tkbar_Zoom.Location = New System.Drawing.Point(4, 31)
        Me.tkbar_Zoom.Logaritmicity = 1.0!
        Me.tkbar_Zoom.Maximum = 6
        Me.tkbar_Zoom.Minimum = 1
        Me.tkbar_Zoom.Name = "tkbar_Zoom"
        Me.tkbar_Zoom.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.tkbar_Zoom.Size = New System.Drawing.Size(80, 25)
        Me.tkbar_Zoom.SmallChange = CType(1, UInteger)
        Me.tkbar_Zoom.TabIndex = 6
        Me.tkbar_Zoom.TabStop = False
        Me.tkbar_Zoom.TextColor = System.Drawing.Color.Transparent
        Me.tkbar_Zoom.ThumbRoundRectSize = New System.Drawing.Size(12, 12)
        Me.tkbar_Zoom.TickCount = 5
        Me.tkbar_Zoom.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tkbar_Zoom.Value = 5
        '
        'rb_QualityAndDetect
        '
        Me.rb_QualityAndDetect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rb_QualityAndDetect.Appearance = System.Windows.Forms.Appearance.Button
        Me.rb_QualityAndDetect.BackColor = System.Drawing.Color.LightGray
        Me.rb_QualityAndDetect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb_QualityAndDetect.ForeColor = System.Drawing.Color.Black
        Me.rb_QualityAndDetect.Location = New System.Drawing.Point(4, 198)
        Me.rb_QualityAndDetect.Name = "rb_QualityAndDetect"
        Me.rb_QualityAndDetect.Size = New System.Drawing.Size(82, 23)
        Me.rb_QualityAndDetect.TabIndex = 11
        Me.rb_QualityAndDetect.Text = "Qual.+ Detec."
        Me.rb_QualityAndDetect.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rb_QualityAndDetect.UseVisualStyleBackColor = False
        '
        'rb_Signal
        '
        Me.rb_Signal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rb_Signal.Appearance = System.Windows.Forms.Appearance.Button
        Me.rb_Signal.BackColor = System.Drawing.Color.LightGray
        Me.rb_Signal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb_Signal.ForeColor = System.Drawing.Color.Black
        Me.rb_Signal.Location = New System.Drawing.Point(4, 148)
        Me.rb_Signal.Name = "rb_Signal"
        Me.rb_Signal.Size = New System.Drawing.Size(82, 23)
        Me.rb_Signal.TabIndex = 9
        Me.rb_Signal.Text = "Signal"
        Me.rb_Signal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rb_Signal.UseVisualStyleBackColor = False
        '
        'rb_Quality
        '
        Me.rb_Quality.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rb_Quality.Appearance = System.Windows.Forms.Appearance.Button
        Me.rb_Quality.BackColor = System.Drawing.Color.LightGray
        Me.rb_Quality.Checked = True
        Me.rb_Quality.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb_Quality.ForeColor = System.Drawing.Color.Black
        Me.rb_Quality.Location = New System.Drawing.Point(4, 123)
        Me.rb_Quality.Name = "rb_Quality"
        Me.rb_Quality.Size = New System.Drawing.Size(82, 23)
        Me.rb_Quality.TabIndex = 8
        Me.rb_Quality.TabStop = True
        Me.rb_Quality.Text = "Quality"
        Me.rb_Quality.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rb_Quality.UseVisualStyleBackColor = False
        '
        'rb_Detect
        '
        Me.rb_Detect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rb_Detect.Appearance = System.Windows.Forms.Appearance.Button
        Me.rb_Detect.BackColor = System.Drawing.Color.LightGray
        Me.rb_Detect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb_Detect.ForeColor = System.Drawing.Color.Black
        Me.rb_Detect.Location = New System.Drawing.Point(4, 173)
        Me.rb_Detect.Name = "rb_Detect"
        Me.rb_Detect.Size = New System.Drawing.Size(82, 23)
        Me.rb_Detect.TabIndex = 10
        Me.rb_Detect.Text = "Detections"
        Me.rb_Detect.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rb_Detect.UseVisualStyleBackColor = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(664, 417)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(680, 414)
        Me.Name = "Form1"
        Me.Opacity = 0
        Me.Text = "WiFi"
        CType(Me.pbox_Graph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ListView1 As PrinoLor.ListViewFlickerFree
    Friend WithEvents pbox_Graph As System.Windows.Forms.PictureBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rb_Signal As System.Windows.Forms.RadioButton
    Friend WithEvents rb_Quality As System.Windows.Forms.RadioButton
    Friend WithEvents rb_Detect As System.Windows.Forms.RadioButton
    Friend WithEvents rb_QualityAndDetect As System.Windows.Forms.RadioButton
    Friend WithEvents tkbar_Zoom As PrinoLor.MyTrackBar
    Friend WithEvents btn_ChangeMode As System.Windows.Forms.Button
    Friend WithEvents btn_EditSlots As System.Windows.Forms.Button
    Friend WithEvents btn_Channels As System.Windows.Forms.Button

End Class
