''' <summary>
''' Returns Yes or No through the buttons' DialogResult. Without a control box, no other answer is
''' possible.
''' </summary>
Public Class RepairFile
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Sets the name of the modified file
    ''' </summary>
    ''' <value>FileName</value>
    Public WriteOnly Property FileName() As String
        Set(ByVal Value As String)
            ' Write-only property that only sets the prompt text.
            Me.Label1.Text = "The file" & ControlChars.CrLf & "'" & Value & "'" & ControlChars.CrLf & "has been modified in the working directory. Do you want to restore the original content?"
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether the user's answer should be applied to all modified files
    ''' </summary>
    ''' <value>True if the answer has to be applied to all questions; otherwise false.</value>
    ''' <returns>True if the answer has to be applied to all questions; otherwise false.</returns>
    Public Property ApplyToAll() As Boolean
        Get
            ' Read this after ShowDialog so the caller can reuse the answer for the remaining
            ' files.
            Return Me.ApplyToAllCheckBox.Checked
        End Get
        Set(ByVal Value As Boolean)
            Me.ApplyToAllCheckBox.Checked = Value
        End Set
    End Property
End Class
