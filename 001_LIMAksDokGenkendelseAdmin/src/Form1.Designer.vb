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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnVaelgSti4 = New System.Windows.Forms.Button()
        Me.tbMIA3CommonFolder = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnVaelgSti3 = New System.Windows.Forms.Button()
        Me.tbLogfilsti = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnVaelgSti2 = New System.Windows.Forms.Button()
        Me.tbEjstregkodemappe = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnVaelgSti = New System.Windows.Forms.Button()
        Me.tbScandoksti = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.linkLabelServiceAdmin = New System.Windows.Forms.LinkLabel()
        Me.labelStatus = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnAfslut = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnVaelgSti4)
        Me.GroupBox1.Controls.Add(Me.tbMIA3CommonFolder)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.btnVaelgSti3)
        Me.GroupBox1.Controls.Add(Me.tbLogfilsti)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.btnVaelgSti2)
        Me.GroupBox1.Controls.Add(Me.tbEjstregkodemappe)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.btnVaelgSti)
        Me.GroupBox1.Controls.Add(Me.tbScandoksti)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 163)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(585, 133)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mappeangivelser"
        '
        'btnVaelgSti4
        '
        Me.btnVaelgSti4.Image = CType(resources.GetObject("btnVaelgSti4.Image"), System.Drawing.Image)
        Me.btnVaelgSti4.Location = New System.Drawing.Point(553, 98)
        Me.btnVaelgSti4.Name = "btnVaelgSti4"
        Me.btnVaelgSti4.Size = New System.Drawing.Size(26, 23)
        Me.btnVaelgSti4.TabIndex = 15
        Me.btnVaelgSti4.UseVisualStyleBackColor = True
        '
        'tbMIA3CommonFolder
        '
        Me.tbMIA3CommonFolder.Location = New System.Drawing.Point(214, 100)
        Me.tbMIA3CommonFolder.Name = "tbMIA3CommonFolder"
        Me.tbMIA3CommonFolder.Size = New System.Drawing.Size(333, 20)
        Me.tbMIA3CommonFolder.TabIndex = 14
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 103)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 13)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "MIA3 Common-folder:"
        '
        'btnVaelgSti3
        '
        Me.btnVaelgSti3.Image = CType(resources.GetObject("btnVaelgSti3.Image"), System.Drawing.Image)
        Me.btnVaelgSti3.Location = New System.Drawing.Point(553, 72)
        Me.btnVaelgSti3.Name = "btnVaelgSti3"
        Me.btnVaelgSti3.Size = New System.Drawing.Size(26, 23)
        Me.btnVaelgSti3.TabIndex = 12
        Me.btnVaelgSti3.UseVisualStyleBackColor = True
        '
        'tbLogfilsti
        '
        Me.tbLogfilsti.Location = New System.Drawing.Point(214, 74)
        Me.tbLogfilsti.Name = "tbLogfilsti"
        Me.tbLogfilsti.Size = New System.Drawing.Size(333, 20)
        Me.tbLogfilsti.TabIndex = 11
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 77)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Log-fil gemmes i:"
        '
        'btnVaelgSti2
        '
        Me.btnVaelgSti2.Image = CType(resources.GetObject("btnVaelgSti2.Image"), System.Drawing.Image)
        Me.btnVaelgSti2.Location = New System.Drawing.Point(553, 46)
        Me.btnVaelgSti2.Name = "btnVaelgSti2"
        Me.btnVaelgSti2.Size = New System.Drawing.Size(26, 23)
        Me.btnVaelgSti2.TabIndex = 9
        Me.btnVaelgSti2.UseVisualStyleBackColor = True
        '
        'tbEjstregkodemappe
        '
        Me.tbEjstregkodemappe.Location = New System.Drawing.Point(214, 48)
        Me.tbEjstregkodemappe.Name = "tbEjstregkodemappe"
        Me.tbEjstregkodemappe.Size = New System.Drawing.Size(333, 20)
        Me.tbEjstregkodemappe.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(202, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Dokumenter uden stregkode overføres til:"
        '
        'btnVaelgSti
        '
        Me.btnVaelgSti.Image = CType(resources.GetObject("btnVaelgSti.Image"), System.Drawing.Image)
        Me.btnVaelgSti.Location = New System.Drawing.Point(553, 20)
        Me.btnVaelgSti.Name = "btnVaelgSti"
        Me.btnVaelgSti.Size = New System.Drawing.Size(26, 23)
        Me.btnVaelgSti.TabIndex = 6
        Me.btnVaelgSti.UseVisualStyleBackColor = True
        '
        'tbScandoksti
        '
        Me.tbScandoksti.Location = New System.Drawing.Point(214, 22)
        Me.tbScandoksti.Name = "tbScandoksti"
        Me.tbScandoksti.Size = New System.Drawing.Size(333, 20)
        Me.tbScandoksti.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Overvåg følgende mappe:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(279, 391)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(53, 13)
        Me.LinkLabel1.TabIndex = 14
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Åbn log-fil"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.linkLabelServiceAdmin)
        Me.GroupBox2.Controls.Add(Me.labelStatus)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 302)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(585, 84)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Servicen LIMAksDokGenkendelse"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(107, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(184, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "(find LIMAksDokGenkendelse i listen)"
        '
        'linkLabelServiceAdmin
        '
        Me.linkLabelServiceAdmin.AutoSize = True
        Me.linkLabelServiceAdmin.Location = New System.Drawing.Point(6, 51)
        Me.linkLabelServiceAdmin.Name = "linkLabelServiceAdmin"
        Me.linkLabelServiceAdmin.Size = New System.Drawing.Size(95, 13)
        Me.linkLabelServiceAdmin.TabIndex = 1
        Me.linkLabelServiceAdmin.TabStop = True
        Me.linkLabelServiceAdmin.Text = "Administrer service"
        '
        'labelStatus
        '
        Me.labelStatus.AutoSize = True
        Me.labelStatus.Location = New System.Drawing.Point(6, 29)
        Me.labelStatus.Name = "labelStatus"
        Me.labelStatus.Size = New System.Drawing.Size(98, 13)
        Me.labelStatus.TabIndex = 0
        Me.labelStatus.Text = "Status på servicen:"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'btnAfslut
        '
        Me.btnAfslut.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAfslut.Location = New System.Drawing.Point(270, 407)
        Me.btnAfslut.Name = "btnAfslut"
        Me.btnAfslut.Size = New System.Drawing.Size(75, 23)
        Me.btnAfslut.TabIndex = 16
        Me.btnAfslut.Text = "Afslut"
        Me.btnAfslut.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 12)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(585, 136)
        Me.TextBox1.TabIndex = 19
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(609, 440)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.btnAfslut)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Administration af servicen LIMAksDokGenkendelse - v. 20100208"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnVaelgSti As System.Windows.Forms.Button
    Friend WithEvents tbScandoksti As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents labelStatus As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents linkLabelServiceAdmin As System.Windows.Forms.LinkLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnAfslut As System.Windows.Forms.Button
    Friend WithEvents btnVaelgSti2 As System.Windows.Forms.Button
    Friend WithEvents tbEjstregkodemappe As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnVaelgSti3 As System.Windows.Forms.Button
    Friend WithEvents tbLogfilsti As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tbMIA3CommonFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnVaelgSti4 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

End Class
