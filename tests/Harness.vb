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

    ''' <summary>Runs a command as RunCommand does, with the thread's culture set to culture. Util
    ''' splits Str's text on Ponto, the separator the commands read once, when first used: it is kept "."
    ''' for the run, so that only the report runs under culture.</summary>
    Public Sub RunCommandUnder(ByVal culture As String, ByVal name As String, ByVal act As Action(Of Form))
        Dim ponto As String = Global.C3DDLL.C3DDLL.DLLC3DDLLCommands.Ponto
        Dim current As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Global.C3DDLL.C3DDLL.DLLC3DDLLCommands.Ponto = "."
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
        Try
            RunCommand(name, act)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = current
            Global.C3DDLL.C3DDLL.DLLC3DDLLCommands.Ponto = ponto
        End Try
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

    ''' <summary>Selects a row of the command's list, clears the selection (as clicking an empty area
    ''' of the list does; both boxes stay enabled), then types into the end box and leaves it, and
    ''' then the start box: nothing may throw, the row keeps its stations, and with no row to check
    ''' against the box left is the one emptied.</summary>
    Public Sub AssertStationBoxesIgnoreAClearedSelection(ByVal command As String, ByVal rowIndex As Integer,
                                                          ByVal endText As String, ByVal startText As String)
        OpenDrawing("drawing.xml")
        Dim failure As Exception = Nothing
        Dim row As String() = Nothing, rowAfter As String() = Nothing
        Dim afterEnd As String() = Nothing, afterStart As String() = Nothing
        RunCommand(command, Sub(f)
                                Dim item = Control(Of ListView)(f, "ListView").Items(rowIndex)
                                Dim ini = Control(Of TextBox)(f, "StartStaEdit"), fim = Control(Of TextBox)(f, "EndStaEdit")
                                item.Selected = True
                                row = {item.SubItems(3).Text, item.SubItems(4).Text}
                                item.Selected = False
                                Try
                                    fim.Text = endText : Leave(fim)
                                    afterEnd = {ini.Text, fim.Text}
                                    ini.Text = startText : Leave(ini)
                                    afterStart = {ini.Text, fim.Text}
                                Catch ex As Exception
                                    failure = ex
                                End Try
                                rowAfter = {item.SubItems(3).Text, item.SubItems(4).Text}
                            End Sub)
        Xunit.Assert.Null(failure)
        Xunit.Assert.Equal(row, rowAfter)
        Xunit.Assert.Equal({row(0), ""}, afterEnd)
        Xunit.Assert.Equal({"", ""}, afterStart)
        Xunit.Assert.Empty(Messages)
    End Sub

    ''' <summary>The report as the Excel stand-in saved it: rows of tab-separated cells.</summary>
    Public Function ReadReport(ByVal path As String) As String()()
        Return IO.File.ReadAllLines(path).Select(Function(l) l.Split(ControlChars.Tab)).ToArray()
    End Function

End Module
