Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal dialogs that the program opens, from a timer on the test's thread. Each
''' answer goes to the next dialog: a file dialog takes a path (with "|n" for the n-th file type),
''' a ValueEntry a number (then Ok), any other dialog the text of the button to press, and ""
''' leaves a dialog that closes itself. A dialog with no answer left, or with no such button, is
''' drawn, as a user sees it, then closed. What each dialog said (a message box's text, else its
''' title) is kept in Seen.
''' </summary>
Friend NotInheritable Class Dialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly Answers As Queue(Of String)
    Private ReadOnly Open As New List(Of Form)
    Private WithEvents Poll As New Timer With {.Interval = 50}

    Public Sub New(ParamArray answers() As String)
        Me.Answers = New Queue(Of String)(answers)
        Poll.Start()
    End Sub

    ''' <summary>More answers, for the dialogs after those already answered.</summary>
    Public Sub Add(ParamArray answers() As String)
        For Each answer As String In answers
            Me.Answers.Enqueue(answer)
        Next
    End Sub

    Private Sub Poll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Poll.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible AndAlso Not Open.Contains(f)).ToList()
            Open.Add(dialog)
            AddHandler dialog.VisibleChanged, Sub() If Not dialog.Visible Then Open.Remove(dialog)
            Dim message As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Seen.Add(If(message Is Nothing, dialog.Text, CStr(message.GetValue(dialog))))
            Dim answer As String = If(Answers.Count > 0, Answers.Dequeue(), Nothing)
            If answer = String.Empty AndAlso answer IsNot Nothing Then Continue For
            Dim children As List(Of Control) = Descendants(dialog)
            Dim boxes As List(Of ComboBox) = children.OfType(Of ComboBox)().ToList()
            Dim button As String = answer
            If children.OfType(Of NumericUpDown)().Any() AndAlso IsNumeric(answer) Then
                children.OfType(Of NumericUpDown)().First().Value = CDec(answer)
                button = "Ok"
            ElseIf answer IsNot Nothing AndAlso children.OfType(Of Button)().Any(Function(b) b.Text = "Open" OrElse b.Text = "Save") AndAlso boxes.Count >= 2 Then
                Dim parts() As String = answer.Split("|"c)
                If parts.Length > 1 Then boxes(0).SelectedIndex = CInt(parts(1)) - 1
                boxes(1).Text = parts(0)
                button = If(children.OfType(Of Button)().Any(Function(b) b.Text = "Open"), "Open", "Save")
            End If
            Dim target As Button = children.OfType(Of Button)().FirstOrDefault(Function(b) String.Equals(b.Text, button, StringComparison.OrdinalIgnoreCase))
            If target IsNot Nothing Then
                target.PerformClick()
            Else
                Application.DoEvents()
                dialog.Refresh()
                dialog.Close()
            End If
        Next
    End Sub

    Private Shared Function Descendants(ByVal parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each child As Control In parent.Controls
            all.Add(child)
            all.AddRange(Descendants(child))
        Next
        Return all
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Poll.Stop()
        Poll.Dispose()
    End Sub
End Class

''' <summary>Reaches the program's own members by name, as the tests can't see them.</summary>
Friend Module Reach
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

    Function GetMember(ByVal target As Object, ByVal name As String) As Object
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, Members)
        If prop IsNot Nothing Then Return prop.GetValue(target)
        Return target.GetType().GetField(name, Members).GetValue(target)
    End Function

    Sub SetMember(ByVal target As Object, ByVal name As String, ByVal value As Object)
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, Members)
        If prop IsNot Nothing Then prop.SetValue(target, value) Else target.GetType().GetField(name, Members).SetValue(target, value)
    End Sub

    Function CallMember(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Dim type As Type = If(TypeOf target Is Type, CType(target, Type), target.GetType())
        Return type.GetMethod(name, Members).Invoke(If(TypeOf target Is Type, Nothing, target), args)
    End Function

    Function Control(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(GetMember(form, name), T)
    End Function

    ''' <summary>Raises the control's Click event, as a click would.</summary>
    Sub Click(ByVal form As Form, ByVal name As String)
        CallMember(GetMember(form, name), "OnClick", EventArgs.Empty)
    End Sub
End Module

Friend Module Program
    ''' <summary>A new path in the temporary folder, with nothing there yet.</summary>
    Function NewPath(Optional ByVal name As String = "work") As String
        Return Path.Combine(Path.GetTempPath(), "zwicker-" & Guid.NewGuid().ToString("N") & "-" & name)
    End Function

    ''' <summary>Starts the program on the given working folder, as a user starts it.</summary>
    Function Start(ByVal workingFolder As String) As Form
        Dim form As New _Zwicker.Form1
        SetMember(form, "WorkingDirectory", workingFolder)
        SetMember(form, "SetupFileName", workingFolder & "\settings.sup")
        form.Show()
        Return form
    End Function

    ''' <summary>Does the step in a culture whose decimal separator is a comma.</summary>
    Sub WithCommaDecimals(ByVal [step] As Action)
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            [step]()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>A mono PCM WAV: amplitude(s) of a 1 kHz tone, each for the given seconds.
    ''' 8-bit samples are unsigned.</summary>
    Function WriteWav(ByVal rate As Integer, ByVal bits As Integer, ByVal seconds As Double, ParamArray amplitudes() As Double) As String
        Dim file As String = NewPath("tone.wav")
        Dim count As Integer = CInt(rate * seconds)
        Dim bytes As Integer = bits \ 8
        Using writer As New BinaryWriter(System.IO.File.Create(file))
            writer.Write("RIFF".ToCharArray())
            writer.Write(36 + bytes * count * amplitudes.Length)
            writer.Write("WAVEfmt ".ToCharArray())
            writer.Write(16)
            writer.Write(CShort(1))
            writer.Write(CShort(1))
            writer.Write(rate)
            writer.Write(rate * bytes)
            writer.Write(CShort(bytes))
            writer.Write(CShort(bits))
            writer.Write("data".ToCharArray())
            writer.Write(bytes * count * amplitudes.Length)
            For Each amplitude As Double In amplitudes
                For i As Integer = 0 To count - 1
                    Dim value As Long = CLng(amplitude * Math.Sin(2 * Math.PI * 1000 * i / rate) * (2 ^ (bits - 1) - 1)) + If(bits = 8, 128, 0)
                    writer.Write(BitConverter.GetBytes(value), 0, bytes)
                Next
            Next
        End Using
        Return file
    End Function
End Module
