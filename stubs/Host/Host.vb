' The host example: stands in for the CAD host program (AutoCAD) and does its part and no more.
' It opens a drawing file, loads the plug-in assemblies named after it, calls each one's
' IExtensionApplication.Initialize, then reads command names from standard input and runs the
' method whose CommandMethod attribute carries that name. SAVE writes the drawing back; QUIT or
' the end of input ends it.
'   mono Host.exe drawing.xml C3DDLL.dll [more plug-ins]
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Microsoft.Win32

Module Host

    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: Host.exe drawing.xml plugin.dll ...")
            Return 2
        End If
        ' Windows keeps the user's number separators here, and the plug-ins read them.
        Dim intl As RegistryKey = Registry.CurrentUser.CreateSubKey("Control Panel\International")
        intl.SetValue("sDecimal", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        intl.SetValue("sThousand", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator)
        ' An installed AutoCAD keeps its all-users folder (the toolbox configuration is under it) here,
        ' with a trailing separator; the host example's own folder ships beside it.
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Autodesk\AutoCAD\R17.2\ACAD-7000:409").SetValue("AllUsersRootFolder",
            IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AllUsers") & IO.Path.DirectorySeparatorChar)

        Dim doc As Document = Application.DocumentManager.Open(args(0))
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each path As String In args.Skip(1)
            Dim asm As Assembly = Assembly.LoadFrom(path)
            For Each t As Type In asm.GetTypes()
                If GetType(IExtensionApplication).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then
                    CType(Activator.CreateInstance(t), IExtensionApplication).Initialize()
                End If
                For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance)
                    Dim cmd As CommandMethodAttribute = m.GetCustomAttribute(Of CommandMethodAttribute)()
                    If cmd IsNot Nothing Then commands(cmd.GlobalName) = m
                Next
            Next
        Next

        Do
            Console.Write("Command: ")
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            line = line.Trim()
            If line = "" Then Continue Do
            If line.Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
            If line.Equals("SAVE", StringComparison.OrdinalIgnoreCase) Then
                doc.Database.SaveAs(doc.Database.Filename)
                Console.WriteLine("Saved " & doc.Database.Filename)
                Continue Do
            End If
            Dim m As MethodInfo = Nothing
            If Not commands.TryGetValue(line, m) Then
                Console.WriteLine("Unknown command """ & line.ToUpper() & """.")
                Continue Do
            End If
            Try
                m.Invoke(If(m.IsStatic, Nothing, Activator.CreateInstance(m.DeclaringType)), Nothing)
            Catch ex As TargetInvocationException
                Console.WriteLine("Error: " & ex.InnerException.Message)
            End Try
        Loop
        Return 0
    End Function

End Module
