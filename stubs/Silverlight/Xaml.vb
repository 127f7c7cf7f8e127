' Stand-in for the Silverlight runtime: the small XAML reader behind Application.LoadComponent (embedded <ClassName>.xaml).
Imports System.Collections
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Xml
Imports System.Xml.Linq

Namespace System.Windows
    Friend NotInheritable Class XamlReader
        Private Const Presentation = "http://schemas.microsoft.com/winfx/2006/xaml/presentation"
        Private Const XamlNs = "http://schemas.microsoft.com/winfx/2006/xaml"
        Private Shared ReadOnly Spaces() As String = {"System.Windows.Controls.", "System.Windows.", "System.Windows.Media.", "System.Windows.Media.Imaging."}
        Private ReadOnly _root As Object
        Private ReadOnly _file As String
        Private ReadOnly _names As New Dictionary(Of String, Object)

        Private Sub New(root As Object, file As String)
            _root = root
            _file = file
        End Sub

        Friend Shared Sub Load(component As Object)
            Dim type = component.GetType()
            Dim reader As New XamlReader(component, type.Name & ".xaml")
            Dim doc As XDocument
            Using s = type.Assembly.GetManifestResourceStream(reader._file)
                If s Is Nothing Then Throw reader.Fail("no embedded resource of that name in " & type.Assembly.GetName().Name)
                Using x = XmlReader.Create(s, New XmlReaderSettings With {.CheckCharacters = False, .IgnoreWhitespace = True})
                    doc = XDocument.Load(x)
                End Using
            End Using
            If TypeOf component Is FrameworkElement Then CType(component, FrameworkElement)._names = reader._names
            reader.Apply(component, doc.Root)
        End Sub

        Private Function Fail(message As String, Optional inner As Exception = Nothing) As Exception
            Return New InvalidOperationException("XAML " & _file & ": " & message, inner)
        End Function

        Private Function Create(el As XElement) As Object
            Dim ns = el.Name.NamespaceName, type As Type = Nothing
            If ns = Presentation Then
                type = Spaces.Select(Function(p) GetType(XamlReader).Assembly.GetType(p & el.Name.LocalName)).FirstOrDefault(Function(t) t IsNot Nothing)
            ElseIf ns.StartsWith("clr-namespace:") Then
                type = _root.GetType().Assembly.GetType(ns.Substring(14).Split(";"c)(0) & "." & el.Name.LocalName)
            End If
            If type Is Nothing Then Throw Fail("unknown element " & el.Name.ToString())
            Dim o As Object
            Try
                o = Activator.CreateInstance(type)
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
            Apply(o, el)
            Return o
        End Function

        Private Sub Apply(o As Object, el As XElement)
            Dim type = o.GetType()
            For Each a In el.Attributes().Where(AddressOf IsName)
                Register(o, a.Value)
            Next
            For Each node In el.Nodes()
                Dim child = TryCast(node, XElement)
                If TypeOf node Is XText Then
                    Put(o, {"Text", "Content"}, CType(node, XText).Value.Trim())
                ElseIf child Is Nothing Then
                ElseIf child.Name.LocalName.Contains("."c) Then
                    Dim p = Prop(type, child.Name.LocalName.Split("."c)(1))
                    Dim list = TryCast(p.GetValue(o), IList)
                    For Each item In child.Elements()
                        If list IsNot Nothing Then list.Add(Create(item)) Else p.SetValue(o, Create(item))
                    Next
                Else
                    Put(o, {"Children", "Items", "Content", "Child"}, Create(child))
                End If
            Next
            For Each events In {False, True}
                For Each a In el.Attributes()
                    Dim name = a.Name.LocalName, ev = type.GetEvent(name)
                    If a.IsNamespaceDeclaration OrElse (ev IsNot Nothing) <> events Then Continue For
                    If IsName(a) OrElse (a.Name.NamespaceName = XamlNs AndAlso name = "Class") Then Continue For
                    If a.Name.NamespaceName <> "" Then
                        Throw Fail("unknown attribute " & a.Name.ToString())
                    ElseIf ev IsNot Nothing Then
                        Dim m = _root.GetType().GetMethod(a.Value, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                        If m Is Nothing Then Throw Fail(_root.GetType().Name & " has no method " & a.Value & " for " & type.Name & "." & name)
                        ev.AddEventHandler(o, [Delegate].CreateDelegate(ev.EventHandlerType, _root, m))
                    Else
                        ' Attributes are set only on plain properties. A dotted name such as an
                        ' attached Grid.Row finds no property and throws here, whereas Silverlight
                        ' sets attached properties.
                        SetValue(o, Prop(type, name), a.Value)
                    End If
                Next
            Next
        End Sub

        Private Shared Function IsName(a As XAttribute) As Boolean
            Return a.Name.LocalName = "Name" AndAlso (a.Name.NamespaceName = XamlNs OrElse a.Name.NamespaceName = "")
        End Function

        Private Function Prop(type As Type, name As String) As PropertyInfo
            Dim p = type.GetProperty(name)
            If p Is Nothing Then Throw Fail(type.Name & " has no property " & name)
            Return p
        End Function

        ''' <summary>
        ''' Text becomes a value only for string, Object, enum and primitive properties, and any
        ''' other type throws. Silverlight also converts through type converters (a Brush from
        ''' "Red", a Thickness from "1,2") and evaluates markup extensions such as {Binding}; here
        ''' such text is stored as a plain string on string or Object properties.
        ''' </summary>
        Private Sub SetValue(o As Object, p As PropertyInfo, text As String)
            Dim type = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            Try
                If type Is GetType(String) OrElse type Is GetType(Object) Then
                    p.SetValue(o, text)
                ElseIf type.IsEnum Then
                    p.SetValue(o, [Enum].Parse(type, text))
                ElseIf type.IsPrimitive Then
                    p.SetValue(o, Convert.ChangeType(text, type, Globalization.CultureInfo.InvariantCulture))
                Else
                    Throw New FormatException(type.Name & " is not set from text")
                End If
            Catch ex As Exception
                Throw Fail("cannot set " & p.DeclaringType.Name & "." & p.Name & " to """ & text & """", ex)
            End Try
        End Sub

        Private Sub Register(o As Object, name As String)
            If name = "" OrElse _names.ContainsKey(name) Then Throw Fail("empty or repeated x:Name """ & name & """")
            _names.Add(name, o)
            If TypeOf o Is FrameworkElement Then CType(o, FrameworkElement).Name = name
        End Sub

        ''' <summary>
        ''' Content goes into the first property from this fixed name list that the type has.
        ''' Silverlight instead uses the property named by the type's ContentProperty attribute.
        ''' </summary>
        Private Sub Put(o As Object, names() As String, value As Object)
            For Each name In names
                Dim p = o.GetType().GetProperty(name)
                If p Is Nothing Then Continue For
                If TypeOf p.GetValue(o) Is IList Then CType(p.GetValue(o), IList).Add(value) Else p.SetValue(o, value)
                Return
            Next
            Throw Fail(o.GetType().Name & " cannot hold " & If(TypeOf value Is String, "text", value.GetType().Name))
        End Sub
    End Class
End Namespace
