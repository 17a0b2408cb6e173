' Holds one control: its type, name, caption, text, position, size, tab index, child controls and
' parent, plus a string dictionary of named properties. Name, Caption and Text are worked out
' lazily from that dictionary and from each other. The first non-empty result is stored in the
' field, so properties added later do not change a value once it has been read.
Option Compare Text
Option Strict Off
Option Explicit On

Friend Class CControl
	
	Private mCol As New Collection
	
	''' <summary>
	''' Starts as a new Object rather than Nothing, so an Is Nothing check on a control that was
	''' never given a parent is false.
	''' </summary>
	Private mParent As New Object
	Private mstrTypeName As String
	Private mstrName As String
	Private mstrCaption As String
	Private mstrText As String
	Private mintLeft As Integer
	Private mintTop As Integer
	Private mintWidth As Integer
	Private mintHeight As Integer
	
	Private mintTabIndex As Integer
	Private mcolProperties As New Dictionary(Of String, String)
	
	''' <summary>
	''' Returns the dictionary itself, so callers that read or change it through this property act
	''' on the control's own data.
	''' </summary>
	Public ReadOnly Property Properties() As Object
		Get
			Properties = mcolProperties
		End Get
	End Property
	
	Public Property TypeName() As String
		Get
			TypeName = mstrTypeName
		End Get
		Set(ByVal value As String)
			mstrTypeName = value
		End Set
	End Property
	
	Public Property Name() As String
		Get
			' Once resolved, the name is cached, so later property changes do not affect it. With no
			' "Name" property the name is left empty and comes from Caption below.
			If Len(mstrName) = 0 Then
				mcolProperties.TryGetValue("Name", mstrName)
			End If
			
			If Len(mstrName) = 0 Then
				mstrName = Caption
			End If
			Name = mstrName
		End Get
		Set(ByVal Value As String)
			mstrName = Value
		End Set
	End Property
	
	Public Property Caption() As String
		Get
			' A missing key makes the dictionary indexer throw; On Error Resume Next skips that
			' line, leaving mstrCaption empty, and moves on to the next source.
			On Error Resume Next
			If Len(mstrCaption) = 0 Then
				mstrCaption = mcolProperties("Content")
			End If
			If Len(mstrCaption) = 0 Then
				mstrCaption = mcolProperties("Header")
			End If
			
			If Len(mstrCaption) = 0 Then
				' Only these four types fall back to the stored text. The field is read rather
				' than the Text property, whose getter calls Caption. With Option Compare Text the
				' type test ignores case.
				If TypeName = "Button" Or TypeName = "CheckBox" Or TypeName = "RadioButton" Or TypeName = "Label" Then
					mstrCaption = mstrText
				End If
			End If
			
			Caption = mstrCaption
		End Get
		Set(ByVal Value As String)
			mstrCaption = Value
		End Set
	End Property
	
	Public Property Text() As String
		Get
			If Len(mstrText) = 0 Then
				' Text falls back to Caption, which may come from Content, from Header, or be
				' empty.
				mstrText = Caption
			End If
			Text = mstrText
		End Get
		Set(ByVal Value As String)
			mstrText = Value
		End Set
	End Property
	
	Public Property Controls() As Object
		Get
			Controls = mCol
		End Get
		Set(ByVal Value As Object)
			mCol = Value
		End Set
	End Property
	
	
	Public Property Parent() As Object
		Get
			Parent = mParent
		End Get
		Set(ByVal Value As Object)
			mParent = Value
		End Set
	End Property
	
	Public Sub AddControl(ByRef rctl As CControl)
		mCol.Add(rctl)
	End Sub
	
	
	
	Public Property TabIndex() As Integer
		Get
			TabIndex = mintTabIndex
		End Get
		Set(ByVal Value As Integer)
			mintTabIndex = Value
		End Set
	End Property
	
	Public Property Left() As Integer
		Get
			Left = mintLeft
		End Get
		Set(ByVal Value As Integer)
			mintLeft = Value
		End Set
	End Property
	
	Public Property Top() As Integer
		Get
			Top = mintTop
		End Get
		Set(ByVal Value As Integer)
			mintTop = Value
		End Set
	End Property
	
	Public Property Width() As Integer
		Get
			Width = mintWidth
		End Get
		Set(ByVal Value As Integer)
			mintWidth = Value
		End Set
	End Property
	
	Public Property Height() As Integer
		Get
			Height = mintHeight
		End Get
		Set(ByVal Value As Integer)
			mintHeight = Value
		End Set
	End Property
	
	''' <summary>
	''' Dictionary.Add throws on a key that is already present, so each property name can be added
	''' only once. Keys compare case-sensitively, so a key "name" is not found by the Name lookup.
	''' </summary>
	Public Sub PropertyAdd(ByVal vstrName As String, ByVal vstrValue As String)
		mcolProperties.Add(vstrName, vstrValue)
	End Sub
End Class
