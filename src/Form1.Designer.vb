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
        components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "Form1"
    End Sub

    Private LabelApp As New Label
    Private Label4 As New Label
    Private TextBox4 As New TextBox
    Private LabelReq4 As New Label
    Private Label5 As New Label
    Private TextBox5 As New TextBox
    Private LabelReq5 As New Label
    Private Label6 As New Label
    Private TextBox6 As New TextBox
    Private LabelReq6 As New Label
    Private Label7 As New Label
    Private TextBox7 As New TextBox
    Private Label8 As New Label
    Private TextBox8 As New TextBox
    Private Label9 As New Label
    Private TextBox9 As New TextBox
    Private Label10 As New Label
    Private TextBox10 As New TextBox
    Private Label11 As New Label
    Private TextBox11 As New TextBox
    Private Label12 As New Label
    Private TextBox12 As New TextBox
    Private Label13 As New Label
    Private TextBox13 As New TextBox
    Private Label14 As New Label
    Private TextBox14 As New TextBox
    Private Label15 As New Label
    Private TextBox15 As New TextBox
    Private LabelErr As New Label
    Private labelH As New Label
    Private labelcopy As New Label
    Private linkl As New LinkLabel
    Private panel1 As New FlowLayoutPanel

End Class
