' Stand-in for the Silverlight plug-in's XAML parser: builds a XAML resource's element tree onto the
' instance that loads it. Elements come from this runtime's types or from clr-namespace types,
' attribute text is converted by the property's type, and events are wired to the root's methods.
Imports System.Collections
Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml.Linq

Namespace System.Windows
    Friend Module XamlLoader
        Private ReadOnly XamlNamespace As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"

        Sub Load(root As Object, element As XElement)
            Fill(root, element, root)
        End Sub

        Private Function FindType(name As XName, root As Object) As Type
            If name.NamespaceName.StartsWith("clr-namespace:") Then
                Dim clrNamespace = name.NamespaceName.Substring(14).Split(";"c)(0)
                Return root.GetType().Assembly.GetType(clrNamespace & "." & name.LocalName, True)
            End If
            Return GetType(XamlLoader).Assembly.GetTypes().First(Function(t) t.IsPublic AndAlso t.Name = name.LocalName)
        End Function

        Private Sub Fill(target As Object, element As XElement, root As Object)
            For Each attribute In element.Attributes().Where(Function(a) Not a.IsNamespaceDeclaration)
                Dim name = attribute.Name.LocalName, text = attribute.Value
                Dim ev = target.GetType().GetEvent(name)
                If attribute.Name.Namespace = XamlNamespace Then
                    If name = "Name" Then target.Name = text
                ElseIf name.Contains(".") Then
                    ' Attached property Owner.Property: Owner.SetProperty(target, value).
                    Dim setter = FindType(element.Name.Namespace + name.Split("."c)(0), root).GetMethod("Set" & name.Split("."c)(1))
                    setter.Invoke(Nothing, {target, Convert(text, setter.GetParameters()(1).ParameterType)})
                ElseIf ev IsNot Nothing Then
                    Dim handler = root.GetType().GetMethod(text, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    ev.AddEventHandler(target, [Delegate].CreateDelegate(ev.EventHandlerType, root, handler))
                ElseIf text = "{Binding}" Then
                    DirectCast(target, FrameworkElement).Bind(name)
                Else
                    Dim prop = target.GetType().GetProperty(name)
                    prop.SetValue(target, Convert(text, prop.PropertyType))
                End If
            Next
            For Each child In element.Elements()
                If child.Name.LocalName.Contains(".") Then
                    ' Property element <Owner.Property>: its children go into that property.
                    Dim prop = target.GetType().GetProperty(child.Name.LocalName.Split("."c)(1))
                    For Each item In child.Elements()
                        Add(target, prop, Create(item, root))
                    Next
                Else
                    ' Child elements go into the first of Children, Content or Child that the type
                    ' declares. Silverlight instead uses the type's ContentProperty attribute,
                    ' which gives an ItemsControl's Items, for example.
                    Dim content = {"Children", "Content", "Child"}.Select(Function(n) target.GetType().GetProperty(n)).First(Function(p) p IsNot Nothing)
                    Add(target, content, Create(child, root))
                End If
            Next
        End Sub

        Private Function Create(element As XElement, root As Object) As Object
            Dim created = Activator.CreateInstance(FindType(element.Name, root))
            Fill(created, element, root)
            Return created
        End Function

        Private Sub Add(target As Object, prop As PropertyInfo, value As Object)
            Dim list = TryCast(prop.GetValue(target), IList)
            If list IsNot Nothing Then list.Add(value) Else prop.SetValue(target, value)
        End Sub

        Private Function Convert(text As String, type As Type) As Object
            If type.IsAssignableFrom(GetType(String)) Then Return text
            Return TypeDescriptor.GetConverter(type).ConvertFromInvariantString(text)
        End Function
    End Module
End Namespace
