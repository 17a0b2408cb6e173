' Stand-in for Visual Studio, a whole host program that can't be had here: each EnvDTE and
' CommandBars object it hands the add-in is a Castle DynamicProxy of that interface, whose calls go
' by name to a plain class of this folder holding just the members the add-in calls.
Imports System.Collections
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Castle.DynamicProxy

''' <summary>The interfaces a plain class is handed out as.</summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class SeenAsAttribute
    Inherits Attribute

    Public ReadOnly Interfaces As Type()

    Public Sub New(ParamArray interfaces As Type())
        Me.Interfaces = interfaces
    End Sub
End Class

Public Module Proxies
    Private ReadOnly generator As New ProxyGenerator
    Private ReadOnly proxies As New ConditionalWeakTable(Of Object, Object)
    Private ReadOnly targets As New ConditionalWeakTable(Of Object, Object)

    ''' <summary>The proxy of a plain object (always the same one); anything else as it is.</summary>
    Public Function Proxy(target As Object) As Object
        If target Is Nothing Then Return Nothing
        Dim seenAs = CType(Attribute.GetCustomAttribute(target.GetType(), GetType(SeenAsAttribute)), SeenAsAttribute)
        If seenAs Is Nothing Then Return target
        SyncLock proxies
            Dim made As Object = Nothing
            If Not proxies.TryGetValue(target, made) Then
                made = generator.CreateInterfaceProxyWithoutTarget(seenAs.Interfaces(0), seenAs.Interfaces.Skip(1).ToArray(), New ByName(target))
                proxies.Add(target, made)
                targets.Add(made, target)
            End If
            Return made
        End SyncLock
    End Function

    ''' <summary>The plain object behind a proxy; anything else as it is.</summary>
    Public Function Plain(value As Object) As Object
        If value Is Nothing Then Return Nothing
        Dim target As Object = Nothing
        SyncLock proxies
            If targets.TryGetValue(value, target) Then Return target
        End SyncLock
        Return value
    End Function

    ''' <summary>Hands each call on to the plain object's member of the same name and arity.</summary>
    Private Class ByName
        Implements IInterceptor

        Private ReadOnly target As Object

        Public Sub New(target As Object)
            Me.target = target
        End Sub

        Public Sub Intercept(invocation As IInvocation) Implements IInterceptor.Intercept
            Dim called = invocation.Method
            Dim member = target.GetType().GetMethods().FirstOrDefault(
                Function(m) m.Name = called.Name AndAlso m.GetParameters().Length = called.GetParameters().Length)
            If member Is Nothing Then
                Throw New NotImplementedException("The Visual Studio stand-in has no " & target.GetType().Name & "." & called.Name)
            End If
            Dim args = invocation.Arguments.Select(Function(a) If(TypeOf a Is Missing, Nothing, Plain(a))).ToArray()
            Dim result As Object
            Try
                result = member.Invoke(target, args)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
            For i = 0 To args.Length - 1
                If called.GetParameters()(i).ParameterType.IsByRef Then invocation.SetArgumentValue(i, Proxy(args(i)))
            Next
            If TypeOf result Is IEnumerator Then result = New ProxyEnumerator(CType(result, IEnumerator))
            invocation.ReturnValue = Proxy(result)
        End Sub
    End Class

    Private Class ProxyEnumerator
        Implements IEnumerator

        Private ReadOnly items As IEnumerator

        Public Sub New(items As IEnumerator)
            Me.items = items
        End Sub

        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                Return Proxy(items.Current)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return items.MoveNext()
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            items.Reset()
        End Sub
    End Class
End Module

''' <summary>The collections' common members: Count and enumeration of a copy of the items.</summary>
Public MustInherit Class PlainCollection(Of T)
    Friend Items As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator
        Return Items.ToList().GetEnumerator()
    End Function

    ''' <summary>The item at that 1-based position, or whose key is that name; an absent one throws, as in Visual Studio.</summary>
    Protected Function Find(index As Object, key As Func(Of T, String)) As T
        If TypeOf index Is Integer Then Return Items(CInt(index) - 1)
        Dim found = Items.FirstOrDefault(Function(i) String.Equals(key(i), CStr(index), StringComparison.OrdinalIgnoreCase))
        If found Is Nothing Then Throw New ArgumentException("There is no " & GetType(T).Name.Substring("Plain".Length) & " " & CStr(index))
        Return found
    End Function
End Class
