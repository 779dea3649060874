<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHorizontalporEstaca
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
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.FileSelectionButton = New System.Windows.Forms.Button()
        Me.ReportFileNameEdit = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.EndStaEdit = New System.Windows.Forms.TextBox()
        Me.StartStaEdit = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.progressBarLabel = New System.Windows.Forms.GroupBox()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.ExecuteButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.HelpButton = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ListView = New System.Windows.Forms.ListView()
        Me.Frame3.SuspendLayout()
        Me.progressBarLabel.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(70, 19)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(359, 24)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Alinhamento Horizontal Por Estaca"
        '
        'Frame3
        '
        Me.Frame3.Controls.Add(Me.CheckBox1)
        Me.Frame3.Controls.Add(Me.FileSelectionButton)
        Me.Frame3.Controls.Add(Me.ReportFileNameEdit)
        Me.Frame3.Controls.Add(Me.Label7)
        Me.Frame3.Controls.Add(Me.EndStaEdit)
        Me.Frame3.Controls.Add(Me.StartStaEdit)
        Me.Frame3.Controls.Add(Me.Label13)
        Me.Frame3.Controls.Add(Me.Label12)
        Me.Frame3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.Color.Navy
        Me.Frame3.Location = New System.Drawing.Point(13, 270)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Size = New System.Drawing.Size(528, 124)
        Me.Frame3.TabIndex = 4
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Configurações do Relatório"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.ForeColor = System.Drawing.Color.Black
        Me.CheckBox1.Location = New System.Drawing.Point(14, 27)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(164, 19)
        Me.CheckBox1.TabIndex = 7
        Me.CheckBox1.Text = "Selecionar Alinhamentos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'FileSelectionButton
        '
        Me.FileSelectionButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.FileSelectionButton.Font = New System.Drawing.Font("SansSerif", 8.0!)
        Me.FileSelectionButton.ForeColor = System.Drawing.Color.Black
        Me.FileSelectionButton.Location = New System.Drawing.Point(487, 88)
        Me.FileSelectionButton.Name = "FileSelectionButton"
        Me.FileSelectionButton.Size = New System.Drawing.Size(32, 19)
        Me.FileSelectionButton.TabIndex = 6
        Me.FileSelectionButton.Text = "..."
        Me.FileSelectionButton.UseVisualStyleBackColor = False
        '
        'ReportFileNameEdit
        '
        Me.ReportFileNameEdit.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportFileNameEdit.Location = New System.Drawing.Point(100, 87)
        Me.ReportFileNameEdit.Name = "ReportFileNameEdit"
        Me.ReportFileNameEdit.Size = New System.Drawing.Size(381, 20)
        Me.ReportFileNameEdit.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(29, 90)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(65, 15)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Salvar em:"
        '
        'EndStaEdit
        '
        Me.EndStaEdit.Location = New System.Drawing.Point(381, 55)
        Me.EndStaEdit.Name = "EndStaEdit"
        Me.EndStaEdit.Size = New System.Drawing.Size(100, 21)
        Me.EndStaEdit.TabIndex = 3
        '
        'StartStaEdit
        '
        Me.StartStaEdit.Location = New System.Drawing.Point(100, 55)
        Me.StartStaEdit.Name = "StartStaEdit"
        Me.StartStaEdit.Size = New System.Drawing.Size(100, 21)
        Me.StartStaEdit.TabIndex = 2
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(297, 58)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(78, 15)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Estaca Final:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(11, 58)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(83, 15)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Estaca Inicial:"
        '
        'progressBarLabel
        '
        Me.progressBarLabel.Controls.Add(Me.ProgressBar)
        Me.progressBarLabel.Location = New System.Drawing.Point(13, 401)
        Me.progressBarLabel.Name = "progressBarLabel"
        Me.progressBarLabel.Size = New System.Drawing.Size(227, 46)
        Me.progressBarLabel.TabIndex = 5
        Me.progressBarLabel.TabStop = False
        Me.progressBarLabel.Text = "Criando Relatório..."
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(14, 20)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(202, 14)
        Me.ProgressBar.TabIndex = 0
        '
        'ExecuteButton
        '
        Me.ExecuteButton.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.ExecuteButton.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExecuteButton.Location = New System.Drawing.Point(256, 413)
        Me.ExecuteButton.Name = "ExecuteButton"
        Me.ExecuteButton.Size = New System.Drawing.Size(85, 34)
        Me.ExecuteButton.TabIndex = 6
        Me.ExecuteButton.Text = "Criar Relatório"
        Me.ExecuteButton.UseVisualStyleBackColor = False
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.CancelButton.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.Location = New System.Drawing.Point(358, 413)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(83, 34)
        Me.CancelButton.TabIndex = 7
        Me.CancelButton.Text = "Cancelar"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'HelpButton
        '
        Me.HelpButton.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.HelpButton.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton.Location = New System.Drawing.Point(458, 413)
        Me.HelpButton.Name = "HelpButton"
        Me.HelpButton.Size = New System.Drawing.Size(83, 34)
        Me.HelpButton.TabIndex = 8
        Me.HelpButton.Text = "Ajuda"
        Me.HelpButton.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ListView)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.GroupBox1.Location = New System.Drawing.Point(13, 50)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(528, 220)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Lista de Alinhamentos"
        '
        'ListView
        '
        Me.ListView.CheckBoxes = True
        Me.ListView.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView.FullRowSelect = True
        Me.ListView.GridLines = True
        Me.ListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView.Location = New System.Drawing.Point(6, 20)
        Me.ListView.MultiSelect = False
        Me.ListView.Name = "ListView"
        Me.ListView.Size = New System.Drawing.Size(513, 194)
        Me.ListView.TabIndex = 10
        Me.ListView.UseCompatibleStateImageBehavior = False
        Me.ListView.View = System.Windows.Forms.View.Details
        '
        'frmHorizontalporEstaca
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(561, 470)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.HelpButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.ExecuteButton)
        Me.Controls.Add(Me.progressBarLabel)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.Label15)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHorizontalporEstaca"
        Me.ShowInTaskbar = False
        Me.Text = "Horizontal por Estaca"
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.progressBarLabel.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ReportFileNameEdit As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents EndStaEdit As System.Windows.Forms.TextBox
    Friend WithEvents StartStaEdit As System.Windows.Forms.TextBox
    Friend WithEvents progressBarLabel As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ExecuteButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents FileSelectionButton As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ListView As System.Windows.Forms.ListView
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
End Class
