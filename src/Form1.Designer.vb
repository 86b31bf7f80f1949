<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.WebClient1 = New System.Net.WebClient
        Me.SuspendLayout()
        '
        'WebClient1
        '
        Me.WebClient1.BaseAddress = ""
        Me.WebClient1.CachePolicy = Nothing
        Me.WebClient1.Credentials = Nothing
        Me.WebClient1.Encoding = CType(resources.GetObject("WebClient1.Encoding"), System.Text.Encoding)
        Me.WebClient1.Headers = CType(resources.GetObject("WebClient1.Headers"), System.Net.WebHeaderCollection)
        Me.WebClient1.QueryString = CType(resources.GetObject("WebClient1.QueryString"), System.Collections.Specialized.NameValueCollection)
        Me.WebClient1.UseDefaultCredentials = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 270)
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.Text = "Form1"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WebClient1 As System.Net.WebClient
End Class
