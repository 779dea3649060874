' Stand-in for the CAD host (AutoCAD Civil 3D): reads a drawing file into the stand-in's objects.
' A drawing file is plain XML. Each element names a class of this assembly and each attribute one
' of its properties; an element named after a property of its parent holds that property's value
' (its children, for a collection; itself, for a property of type XElement) or, with attributes
' only, its settings.
Imports System.Reflection
Imports System.Xml.Linq

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Called once an object and everything below it has been read.</summary>
    Public Interface IDrawingObject
        Sub Loaded(ByVal parent As Object)
    End Interface

    Public Module DrawingReader

        Public Function Read(ByVal element As XElement) As Object
            Dim t As Type = FindType(element.Name.LocalName)
            If t Is Nothing Then Throw New InvalidOperationException("Unknown drawing element " & element.Name.LocalName)
            Dim o As Object = Activator.CreateInstance(t)
            Fill(o, element)
            Return o
        End Function

        Private Function FindType(ByVal name As String) As Type
            For Each t As Type In GetType(DrawingReader).Assembly.GetTypes()
                If t.Name = name AndAlso Not t.IsAbstract Then Return t
            Next
            Return Nothing
        End Function

        Private Sub Fill(ByVal o As Object, ByVal element As XElement)
            For Each a As XAttribute In element.Attributes()
                SetValue(o, a.Name.LocalName, a.Value)
            Next
            For Each child As XElement In element.Elements()
                Dim p As PropertyInfo = o.GetType().GetProperty(child.Name.LocalName)
                If p Is Nothing Then Throw New InvalidOperationException("No property " & child.Name.LocalName & " on " & o.GetType().Name)
                Dim current As Object = p.GetValue(o, Nothing)
                If TypeOf current Is System.Collections.IList Then
                    For Each item As XElement In child.Elements()
                        Dim v As Object = Read(item)
                        CType(current, System.Collections.IList).Add(v)
                        Done(v, o)
                    Next
                ElseIf p.PropertyType Is GetType(XElement) Then
                    p.SetValue(o, child, Nothing)
                ElseIf current Is Nothing AndAlso child.HasElements AndAlso FindType(child.Elements().First().Name.LocalName) IsNot Nothing Then
                    ' A property element holding one object element.
                    current = Read(child.Elements().First())
                    p.SetValue(o, current, Nothing)
                    Done(current, o)
                Else
                    ' A property element holding the object's own attributes and elements.
                    If current Is Nothing Then
                        current = Activator.CreateInstance(p.PropertyType)
                        p.SetValue(o, current, Nothing)
                    End If
                    Fill(current, child)
                    Done(current, o)
                End If
            Next
        End Sub

        Private Sub Done(ByVal o As Object, ByVal parent As Object)
            If TypeOf o Is IDrawingObject Then CType(o, IDrawingObject).Loaded(parent)
        End Sub

        Private Sub SetValue(ByVal o As Object, ByVal name As String, ByVal text As String)
            Dim p As PropertyInfo = o.GetType().GetProperty(name)
            If p Is Nothing Then Throw New InvalidOperationException("No property " & name & " on " & o.GetType().Name)
            Dim target As Type = p.PropertyType
            Dim valueProp As PropertyInfo = target.GetProperty("Value")
            If valueProp IsNot Nothing AndAlso Not target.IsPrimitive Then
                ' A settings property: the attribute gives its Value.
                valueProp.SetValue(p.GetValue(o, Nothing), Convert(text, valueProp.PropertyType), Nothing)
            Else
                p.SetValue(o, Convert(text, target), Nothing)
            End If
        End Sub

        Private Function Convert(ByVal text As String, ByVal target As Type) As Object
            If target.IsEnum Then Return [Enum].Parse(target, text)
            If target Is GetType(Object) Then Return text
            Return System.Convert.ChangeType(text, target, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module
End Namespace
