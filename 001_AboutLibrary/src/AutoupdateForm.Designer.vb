<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoupdateForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AutoupdateForm))
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ButtonDownload = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.CheckBoxAutomatically = New System.Windows.Forms.CheckBox()
        Me.NoneLabel = New System.Windows.Forms.Label()
        Me.ButtonNews = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.InfoLabel.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.InfoLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.InfoLabel, "lblInfo")
        Me.InfoLabel.Name = "lblInfo"
        '
        'ButtonDownload
        '
        resources.ApplyResources(Me.ButtonDownload, "ButtonDownload")
        Me.ButtonDownload.Name = "ButtonDownload"
        Me.ButtonDownload.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'CheckBoxAutomatically
        '
        resources.ApplyResources(Me.CheckBoxAutomatically, "CheckBoxAutomatically")
        Me.CheckBoxAutomatically.Checked = True
        Me.CheckBoxAutomatically.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAutomatically.Name = "CheckBoxAutomatically"
        Me.CheckBoxAutomatically.UseVisualStyleBackColor = True
        '
        'lblNone
        '
        resources.ApplyResources(Me.NoneLabel, "lblNone")
        Me.NoneLabel.Name = "lblNone"
        '
        'ButtonNews
        '
        resources.ApplyResources(Me.ButtonNews, "ButtonNews")
        Me.ButtonNews.Name = "ButtonNews"
        Me.ButtonNews.UseVisualStyleBackColor = True
        '
        'AutoupdateForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonNews)
        Me.Controls.Add(Me.NoneLabel)
        Me.Controls.Add(Me.CheckBoxAutomatically)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonDownload)
        Me.Controls.Add(Me.InfoLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoupdateForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ButtonDownload As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents CheckBoxAutomatically As System.Windows.Forms.CheckBox
    Friend WithEvents NoneLabel As System.Windows.Forms.Label
    Friend WithEvents ButtonNews As System.Windows.Forms.Button


End Class
