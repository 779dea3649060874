Imports System.Reflection
Imports System.Windows.Forms

' One pending form, one message list and WinForms' single UI thread: tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>


''' <summary>
''' Runs a command's form as the host example does: opens a test drawing, shows the form, presses
''' its buttons, and answers message boxes, keeping their texts.
''' </summary>
Public Module Harness

    Public ReadOnly Messages As New List(Of String)()
    Private WithEvents Closer As Timer

    ''' <summary>Opens a copy of a test drawing in a fresh folder, so reports are written beside it.</summary>
    Public Function OpenDrawing(ByVal name As String) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "c3d-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim path As String = IO.Path.Combine(folder, name)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), path)
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Control Panel\International").SetValue("sDecimal", ".")
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Open(path)
        Messages.Clear()
        If Closer Is Nothing Then
            Closer = New Timer With {.Interval = 50}
            Closer.Start()
        End If
        Return folder
    End Function

    ''' <summary>Runs a command method by its CommandMethod name (of C3DDLL's commands unless another
    ''' class is given); a form it opens is handed to act.</summary>
    Public Sub RunCommand(ByVal name As String, ByVal act As Action(Of Form), Optional ByVal commands As Type = Nothing)
        Pending = act
        Dim m As MethodInfo = If(commands, GetType(Global.C3DDLL.C3DDLL.DLLC3DDLLCommands)).GetMethods().First(
            Function(x) x.GetCustomAttribute(Of Autodesk.AutoCAD.Runtime.CommandMethodAttribute)()?.GlobalName = name)
        m.Invoke(Nothing, Nothing)
    End Sub

    Private Pending As Action(Of Form)

    ''' <summary>Closes message boxes, keeping their text, and acts once on the command's form.</summary>
    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            ElseIf Pending IsNot Nothing AndAlso f.Visible Then
                Dim act As Action(Of Form) = Pending
                Pending = Nothing
                ' Run after this tick returns, so that ticks go on closing message boxes meanwhile.
                f.BeginInvoke(Sub()
                                  Try
                                      act(f)
                                  Finally
                                      f.Close()
                                  End Try
                              End Sub)
            End If
        Next
    End Sub

    Public Function Control(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return f.Controls.Find(name, True).Cast(Of T)().First()
    End Function

    Public Sub Click(ByVal f As Form, ByVal name As String)
        Control(Of Button)(f, name).PerformClick()
    End Sub

    ''' <summary>Raises a control's LostFocus, as moving the focus away from it does.</summary>
    Public Sub Leave(ByVal c As Control)
        GetType(Control).GetMethod("OnLostFocus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>The report as the Excel stand-in saved it: rows of tab-separated cells.</summary>
    Public Function ReadReport(ByVal path As String) As String()()
        Return IO.File.ReadAllLines(path).Select(Function(l) l.Split(ControlChars.Tab)).ToArray()
    End Function

End Module
