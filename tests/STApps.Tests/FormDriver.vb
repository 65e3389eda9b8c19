<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs frmInstaller as a user would, in a new empty current folder: answers its message boxes
''' from a timer, in the order given, and reads and presses its controls by name.
''' </summary>
Public Class FormDriver
    Implements IDisposable

    'Where frmInstaller installs: under Mono, ProgramFiles is "" and this is relative to the current folder
    Public Shared ReadOnly InstallDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "TaldabexNet", "STApps")

    Public ReadOnly Form As frmInstaller
    Public ReadOnly Captions As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    Private ReadOnly answered As New List(Of Form)
    Private WithEvents tmrAnswer As New Timer With {.Interval = 50}

    Sub New(ParamArray answers() As DialogResult)
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Me.answers = New Queue(Of DialogResult)(answers)
        Form = New frmInstaller()
        tmrAnswer.Start()
    End Sub

    Function Ctl(strName As String) As Control
        Return Form.Controls(strName)
    End Function

    Sub Click(strName As String)
        CType(Ctl(strName), Button).PerformClick()
    End Sub

    Private Sub tmrAnswer_Tick(sender As Object, e As EventArgs) Handles tmrAnswer.Tick
        For Each frmBox As Form In Application.OpenForms.Cast(Of Form).ToList()
            If frmBox.GetType().Name = "MessageBoxForm" AndAlso Not answered.Contains(frmBox) Then
                answered.Add(frmBox)
                Captions.Add(frmBox.Text)
                frmBox.DialogResult = answers.Dequeue()
            End If
        Next
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        tmrAnswer.Stop()
        Form.Dispose()
    End Sub
End Class
