' Wraps a Visual Basic Collection of controls and exposes it for For Each loops and through Items,
' which callers iterate directly.
Option Strict Off
Option Explicit On

Friend Class CControlsCollection
	Implements System.Collections.IEnumerable
	
	Private mcolControls As Collection
	
	Public ReadOnly Property Items() As Collection
		Get
			Items = mcolControls
		End Get
	End Property
	
	Public ReadOnly Property Count() As Integer
		Get
			Count = mcolControls.Count
		End Get
	End Property
	
	''' <summary>
	''' When the collection is not empty, the loop inserts the new control before item 1 and exits
	''' at once, so x stays 1 and the append below never runs. Controls therefore end up in reverse
	''' order of adding.
	''' </summary>
	Public Sub Add(ByRef TheControl As Object)
		Dim x As Integer
		Dim eobjComp As Object
		If mcolControls.Count = 0 Then
			mcolControls.Add(TheControl)
		Else
			For x = 1 To mcolControls.Count
				eobjComp = mcolControls.Item(x)
				mcolControls.Add(TheControl, , x)
				Exit For
			Next x
			If x > mcolControls.Count Then
				mcolControls.Add(TheControl)
			End If
		End If
	End Sub
	
	Private Sub Class_Initialize()
		mcolControls = New Collection
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize()
	End Sub
	
	Private Sub Class_Terminate()
		mcolControls = Nothing
	End Sub
	
	Protected Overrides Sub Finalize()
		Class_Terminate()
		MyBase.Finalize()
	End Sub
	
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		GetEnumerator = mcolControls.GetEnumerator
	End Function
End Class
