' Implements IClientFormProcessor for Windows Forms and answers queries about a form and its
' controls: captions, names, sizes and positions, tab pages, menus as XML, and help context ids.
' Each instance runs in one of two modes fixed at construction. In design mode it works through
' the designer window of a clsWinForm, and in runtime mode it works on the live form; several
' methods branch on that flag. Controls are returned wrapped in clsWinFormControl inside a
' CControlsCollection, and later calls such as GetControlIndexes and the tab-page methods expect
' those wrappers. Because of Option Compare Text, plain string comparisons and Select Case on
' class names ignore case. Many members return fixed empty or zero values, and many failures are
' logged or swallowed and turned into defaults.
Option Compare Text
Option Explicit On 

Imports helpgen8
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports EnvDTE


Friend Class C4_IDEVSNetFormProcessor
	Implements IClientFormProcessor
	
	''' <summary>
	''' Passed as the module name to SEHErrorHandle so that logged errors can be traced to this
	''' class.
	''' </summary>
	Private Const mcstrModuleName As String = "C4_IDEVSNetFormProcessor"
	
	''' <summary>
	''' Chooses between design-time and runtime behaviour for activation, closing, window captions,
	''' menus and menu entry names. Only the constructor sets it, so a processor keeps one mode for
	''' its whole life.
	''' </summary>
	Private mfIsRuntime As Boolean = False
	''' <summary>
	''' Set once by Terminate; repeated Terminate calls leave it True.
	''' </summary>
	Private mfTerminated As Boolean
	
	''' <summary>
	''' Leaves mfIsRuntime False, so this constructor gives a design-mode processor.
	''' </summary>
	Sub New()
		' nothing to do
	End Sub
	
	Sub New(ByVal vfIsRuntime As Boolean)
		MyBase.New()
		mfIsRuntime = vfIsRuntime
	End Sub
	
	''' <summary>
	''' In design mode this brings the designer window forward, and at runtime it focuses the live
	''' form. In both modes it returns the form's window handle as an Integer. A robjComp that is
	''' not a clsWinForm makes the cast throw, and the exception reaches the caller.
	''' </summary>
	Private Function IClientFormProcessor_ActivateComponent(ByRef robjComp As Object) As Integer Implements IClientFormProcessor.ActivateComponent
		Dim rform As clsWinForm = CType(robjComp, clsWinForm)
		
		If Not mfIsRuntime Then
			rform.DesignerWindowActivate()
		Else
			rform.SetFocus()
		End If
		IClientFormProcessor_ActivateComponent = rform.Handle.ToInt32
	End Function
	
	''' <summary>
	''' Closes the form passed in rfrm, not robjComp, and only in design mode. vfSave maps to the
	''' designer's save or discard choice. At runtime the call does nothing.
	''' </summary>
	Private Sub IClientFormProcessor_ActualFormClose(ByRef robjComp As Object, ByRef rfrm As Object, Optional ByVal vfSave As Boolean = False) Implements IClientFormProcessor.ActualFormClose
		Dim form As clsWinForm = CType(rfrm, clsWinForm)
		
		If Not mfIsRuntime Then
			If vfSave Then
				form.DesignerWindowClose(vsSaveChanges.vsSaveChangesYes)
			Else
				form.DesignerWindowClose(vsSaveChanges.vsSaveChangesNo)
			End If
		End If
	End Sub
	
	Private Sub IClientFormProcessor_ActualReportClose(ByRef robjComp As Object, ByRef rrpt As Object, Optional ByVal vfSave As Boolean = False) Implements IClientFormProcessor.ActualReportClose
		
	End Sub
	
	''' <summary>
	''' A failed cast or property read is logged, and the result stays 0. The offset methods below
	''' treat 0 as having no border.
	''' </summary>
	Private Function IClientFormProcessor_BorderStyle(ByRef rfrmActual As Object) As Integer Implements IClientFormProcessor.BorderStyle
		Dim lngBorderStyle As Integer = 0
		Try
			Dim robjForm As clsWinForm = CType(rfrmActual, clsWinForm)
			lngBorderStyle = robjForm.BorderStyle
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_BorderStyle", mcstrModuleName)
		End Try
		IClientFormProcessor_BorderStyle = lngBorderStyle
	End Function
	
	''' <summary>
	''' The caption is read late-bound. If the object has no Caption, Resume Next skips the
	''' assignment, sCaptionGet keeps its default of Nothing, and Nothing is returned.
	''' </summary>
	Private Function IClientFormProcessor_ComponentCaptionGet(ByRef robjComp As Object) As String Implements IClientFormProcessor.ComponentCaptionGet
		On Error Resume Next ' just in case the object doesn't have a caption property
		Dim sCaptionGet As String = robjComp.Caption
		Connect.TraceLog.addMessage("IClientFormProcessor_ComponentCaptionGet: Caption = " & sCaptionGet, False)
		IClientFormProcessor_ComponentCaptionGet = sCaptionGet
		
	End Function
	
	Private Function IClientFormProcessor_ComponentTypeName(ByRef robjComp As Object) As String Implements IClientFormProcessor.ComponentTypeName
		
		Dim sCompTypeName As String = "Form"
		
		IClientFormProcessor_ComponentTypeName = sCompTypeName
		
	End Function
	
	''' <summary>
	''' GetComponentHwnd uses this text to find the window by title. In design mode it is the
	''' designer window's caption, and at runtime it is the form's own Caption. Any failure is
	''' logged and gives "".
	''' </summary>
	Private Function IClientFormProcessor_ComponentWindowCaptionGet(ByRef robjComp As Object) As String Implements IClientFormProcessor.ComponentWindowCaptionGet
		
		Dim sWinCaption As String = ""
		
		Try
			If Not mfIsRuntime Then
				sWinCaption = CType(robjComp, clsWinForm).DesignerWindowCaption
			Else
				sWinCaption = robjComp.Caption
			End If
			Connect.TraceLog.addMessage("IClientFormProcessor_ComponentWindowCaptionGet: WinCaption = " & sWinCaption, False)
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_ComponentWindowCaptionGet", mcstrModuleName)
			sWinCaption = ""
		End Try
		
		IClientFormProcessor_ComponentWindowCaptionGet = sWinCaption
		
	End Function
	
	''' <summary>
	''' Builds a caption in three steps: the Caption property, then the text of an associated label,
	''' then a name derived from the control name. Ampersands used as access-key markers are then
	''' removed. Any runtime error jumps to lError and returns whatever has been built so far.
	''' </summary>
	Private Function IClientFormProcessor_ControlCaptionGet(ByRef TheControl As Object) As String Implements IClientFormProcessor.ControlCaptionGet
		
		Dim strCaption As String = ""
		
		On Error GoTo lError
		
		If IClientFormProcessor_HasProperty(TheControl, "Caption") Then
			strCaption = TheControl.Caption
		End If
		
lContinue: 
		' if we have a blank caption, then try getting the control's associated label
		If strCaption.Length = 0 Then
			' Looks among the siblings in the parent's Controls for a label that comes just before
			' this control in tab order.
			strCaption = ControlAssociatedLabel(TheControl.Parent, TheControl)
		End If
		
		If strCaption.Length = 0 Then
			' Falls back to the control name with its leading lowercase type prefix stripped. For
			' example, "txtFirstName" drops 't', 'x' and 't' and stops at 'F', giving "FirstName".
			strCaption = IClientFormProcessor_ControlNameGet(TheControl)
			
			' Binary comparison is needed here because Option Compare Text would make every case
			' comparison succeed. A name with no capitals, such as "button1", equals its own
			' lowercase form and is kept whole, instead of being stripped away character by
			' character.
			If StrComp(LCase(strCaption), strCaption, CompareMethod.Binary) = 0 Then GoTo lProcessCaption
			' Stops when one character is left or the remainder is numeric, so a name is never
			' reduced to nothing. For example, "x1" stops at "x1" because the loop checks Len > 1
			' first.
			While (Len(strCaption) > 1) And Not IsNumeric(strCaption) _
			And StrComp(LCase(Mid(strCaption, 1, 1)), Mid(strCaption, 1, 1), CompareMethod.Binary) = 0
				strCaption = Mid(strCaption, 2)
			End While
		End If
		
lProcessCaption: 
		If Len(strCaption) > 0 Then strCaption = Replace(strCaption, "&", "")
		
lError: 
		IClientFormProcessor_ControlCaptionGet = strCaption
		
	End Function
	
	''' <summary>
	''' Delegates to GetNameControl. If an error escapes, the result is "".
	''' </summary>
	Private Function IClientFormProcessor_ControlNameGet(ByRef TheControl As Object) As String Implements IClientFormProcessor.ControlNameGet
		Dim strControlNameGet As String = ""
		Dim sControl As String = ""
		
		On Error GoTo lExit
		
lContinue: 
		sControl = GetNameControl(TheControl)
		
		strControlNameGet = sControl
		
lExit: 
		IClientFormProcessor_ControlNameGet = strControlNameGet
		
	End Function
	
	''' <summary>
	''' Tests the type by attempting a cast: CType on an Object throws InvalidCastException when the
	''' runtime type does not match. A Nothing argument casts without error and reports True.
	''' IsWinFormControl and IsWinFormDataGridViewColumn below use the same pattern.
	''' </summary>
	Private Function IsWebControl(ByRef rctl As Object) As Boolean
		Try
			Dim webControl As System.Web.UI.Control = CType(rctl, System.Web.UI.Control) ' if fails, not web control
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	Private Function IsWinFormControl(ByRef rctl As Object) As Boolean
		Try
			Dim winControl As Control = CType(rctl, Control) ' if fails, not win form control
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	Private Function IsWinFormDataGridViewColumn(ByRef rctl As Object) As Boolean
		Try
			Dim gridColumn As DataGridViewColumn = CType(rctl, DataGridViewColumn) ' if fails, not a grid view column
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Wraps each child of rctl.Controls in a clsWinFormControl. The type tests run in a fixed
	''' order: web control, then WinForms Control, then DataGridViewColumn, then anything else
	''' wrapped as it is. Ignored class names are filtered out only for web and WinForms controls.
	''' An exception on one item skips only that item. If rctl has no Controls member, the exception
	''' from the For Each is not caught here and reaches the caller.
	''' </summary>
	Private Function IClientFormProcessor_ControlsCollectionGet(ByRef rctl As Object) As Object Implements IClientFormProcessor.ControlsCollectionGet
		Dim rcolControls As CControlsCollection = New CControlsCollection
		For Each rctlItem As Object In rctl.Controls
			Try
				Dim rNew As Object
				If IsWebControl(rctlItem) Then ' if it is web control
					' check if ignored type
					If Not (IsIgnoredWebControlType(ClassName(rctlItem))) Then
						rNew = New clsWinFormControl(CType(rctlItem, System.Web.UI.Control), Nothing, Nothing, "")
						rcolControls.Add(rNew)
					End If
				Else
					If IsWinFormControl(rctlItem) Then
						If Not (IsIgnoredControlType(ClassName(rctlItem))) Then
							rNew = New clsWinFormControl(CType(rctlItem, Control), Nothing, Nothing, "")
							rcolControls.Add(rNew)
						End If
					Else
						If IsWinFormDataGridViewColumn(rctlItem) Then
							rNew = New clsWinFormControl(CType(rctlItem, DataGridViewColumn), Nothing, Nothing, "")
							rcolControls.Add(rNew)
						Else
							rNew = New clsWinFormControl(rctlItem, Nothing, Nothing, "")
							rcolControls.Add(rNew)
						End If
					End If
				End If
			Catch ex As Exception
				'nothing to do in case of exception
			End Try
		Next rctlItem
		IClientFormProcessor_ControlsCollectionGet = rcolControls
		
	End Function
	
	'=========================================================
	Private Function IClientFormProcessor_ControlSectionName(ByRef rctl As Object) As String Implements IClientFormProcessor.ControlSectionName
		' No section support for Windows Forms, so the section name is always empty, and the
		' section offsets and title height below are always 0.
		Dim strControlSectionName As String = ""
		
		IClientFormProcessor_ControlSectionName = strControlSectionName
		
	End Function
	
	'=========================================================
	Private Function IClientFormProcessor_ControlSectionOffsetX(ByRef rctl As Object) As Integer Implements IClientFormProcessor.ControlSectionOffsetX
		Dim lngControlSectionOffsetX As Integer = 0
		
		IClientFormProcessor_ControlSectionOffsetX = lngControlSectionOffsetX
		
	End Function
	
	'=========================================================
	Private Function IClientFormProcessor_ControlSectionOffsetY(ByRef rctl As Object) As Integer Implements IClientFormProcessor.ControlSectionOffsetY
		Dim lngControlSectionOffsetY As Integer = 0
		
		IClientFormProcessor_ControlSectionOffsetY = lngControlSectionOffsetY
		
	End Function
	
	'=========================================================
	Private Function IClientFormProcessor_ControlSectionTitleHeight(ByRef rctl As Object) As Integer Implements IClientFormProcessor.ControlSectionTitleHeight
		Dim lngControlSectionTitleHeight As Integer = 0
		
		IClientFormProcessor_ControlSectionTitleHeight = lngControlSectionTitleHeight
		
	End Function
	
	'=========================================================
	Private Function IClientFormProcessor_ControlSeedTextGet(ByRef rfrmActual As Object, ByRef rctl As Object) As String Implements IClientFormProcessor.ControlSeedTextGet
		Dim strControlSeedText As String = ""
		
		IClientFormProcessor_ControlSeedTextGet = strControlSeedText
		
	End Function
	
	Private Sub IClientFormProcessor_CorrectInsideWidthAndHeight(ByVal vlngObjectType As Integer, ByRef rfrm As Object, ByVal vfCompIsInDesignView As Boolean) Implements IClientFormProcessor.CorrectInsideWidthAndHeight
		
		' nothing to do
	End Sub
	
	'=========================================================
	Private Function IClientFormProcessor_DisplayModel() As Integer Implements IClientFormProcessor.DisplayModel
		Dim lngDisplayModel As Integer = 1 ' default to PerCentOfFullHeight for VB
		
		IClientFormProcessor_DisplayModel = lngDisplayModel
		
	End Function
	
	''' <summary>
	''' Activates the designer window whatever the mode, then pumps messages so the window is up
	''' before callers measure or capture it. The same clsWinForm is returned. vfHidden and
	''' vfForceOpenInDesignView are not used. If the cast or activation fails, the result is
	''' Nothing.
	''' </summary>
	Private Function IClientFormProcessor_FindActualFormOfComponent(ByRef robjComp As Object, Optional ByVal vfHidden As Boolean = False, Optional ByVal vfForceOpenInDesignView As Boolean = False) As Object Implements IClientFormProcessor.FindActualFormOfComponent
		On Error GoTo lError
		
		Dim rform As clsWinForm = CType(robjComp, clsWinForm)
		rform.DesignerWindowActivate()
		IClientFormProcessor_myDoevents()
		
		IClientFormProcessor_FindActualFormOfComponent = rform
		
lError: 
	End Function
	
	Private Function IClientFormProcessor_FindActualReportOfComponent(ByRef robjComp As Object, Optional ByVal vfHidden As Boolean = False, Optional ByVal vfForceOpenInDesignView As Boolean = False) As Object Implements IClientFormProcessor.FindActualReportOfComponent
		Dim lActualReport As Object = Nothing
		
		IClientFormProcessor_FindActualReportOfComponent = lActualReport
		
	End Function
	
	''' <summary>
	''' Asks the help server for the non-client metrics of this border style; the last three
	''' arguments are filled by reference. A borderless form (style 0) gets an X offset of 0.
	''' Otherwise the server's X value is scaled by BORDER_WIDTH_MULTIPLIER. Any error returns 0.
	''' </summary>
	Private Function IClientFormProcessor_FormClientAreaOffsetX(ByRef rfrmActual As Object) As Integer Implements IClientFormProcessor.FormClientAreaOffsetX
		On Error GoTo lError
		
		Dim lngOffsetX As Integer
		Dim lngOffsetY As Integer
		Dim sngInsideHeight As Integer
		
		Dim style As Integer = IClientFormProcessor_BorderStyle(rfrmActual)
		
		CHelpGenClientAgent.HelpGenServerProxy.HelpGenServerObject.GetNonClientMetrics(style, sngInsideHeight, lngOffsetX, lngOffsetY)
		
		If style > 0 Then IClientFormProcessor_FormClientAreaOffsetX = lngOffsetX * BORDER_WIDTH_MULTIPLIER
		
lError: 
	End Function
	
	''' <summary>
	''' Starts from the inside height reported by the server, adds the scaled border width when the
	''' form has a border, and adds the server's Y value when the form has a menu. For example,
	''' server values of 20, 3 and 18 on a bordered form with a menu give 20 + 3 *
	''' BORDER_WIDTH_MULTIPLIER + 18. Any error returns 0.
	''' </summary>
	Private Function IClientFormProcessor_FormClientAreaOffsetY(ByRef rfrmActual As Object) As Integer Implements IClientFormProcessor.FormClientAreaOffsetY
		On Error GoTo lError
		
		Dim lngOffsetX As Integer
		Dim lngOffsetY As Integer
		Dim sngInsideHeight As Integer
		
		Dim style As Integer = IClientFormProcessor_BorderStyle(rfrmActual)
		
		CHelpGenClientAgent.HelpGenServerProxy.HelpGenServerObject.GetNonClientMetrics(style, sngInsideHeight, lngOffsetX, lngOffsetY)
		
		If style > 0 Then sngInsideHeight = sngInsideHeight + (lngOffsetX * BORDER_WIDTH_MULTIPLIER)
		
		If IClientFormProcessor_FormHasMenus(rfrmActual) Then sngInsideHeight = sngInsideHeight + lngOffsetY
		IClientFormProcessor_FormClientAreaOffsetY = sngInsideHeight
		
lError: 
	End Function
	
	''' <summary>
	''' Reading Form.Menu can fail on some hosts, so any exception becomes Nothing and callers only
	''' need to test for Nothing.
	''' </summary>
	Private Function getMainMenu(ByRef rfrm As Form) As MainMenu
		Try
			Return rfrm.Menu
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' For a WinForms host, design mode looks for a MainMenu component in the designer container,
	''' and runtime mode checks Form.Menu. When Form is Nothing, the WPF host flags are used
	''' instead. Errors are logged and the result is False.
	''' </summary>
	Private Function IClientFormProcessor_FormHasMenus(ByVal frmActual As Object) As Boolean Implements IClientFormProcessor.FormHasMenus
		Try
			Dim vbForm As Form = CType(frmActual.Form, Form) ' this will throw an exception in case of VS.Net (not Form)
			If vbForm IsNot Nothing Then
				If mfIsRuntime Then
					If getMainMenu(vbForm) IsNot Nothing Then
						Return True
					End If
				Else

					For Each rcmp As System.ComponentModel.IComponent In vbForm.Container.Components
						If ClassName(rcmp) = "MainMenu" Then Return True
					Next
				End If
			Else
				' not VSTO
				If frmActual.IsWpf Then
					If frmActual.FormHasMenu Then Return True
				End If
			End If
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IHostAppBridge_FormHasMenus", mcstrModuleName)
		End Try
		
		Return False
		
	End Function
	
	Private ReadOnly Property IClientFormProcessor_FormNamePrefix() As String Implements IClientFormProcessor.FormNamePrefix
		Get
			Dim strFormNamePrefix As String = "dlg"
			
			IClientFormProcessor_FormNamePrefix = strFormNamePrefix
		End Get
	End Property
	
	Private Function IClientFormProcessor_FormSectionsXML(ByRef rfrmActual As Object) As String Implements IClientFormProcessor.FormSectionsXML
		Dim strFormSectionsXML As String = ""
		
		IClientFormProcessor_FormSectionsXML = strFormSectionsXML
		
	End Function
	
	''' <summary>
	''' Messages are pumped first so that a recent activation or caption change shows in the window
	''' before it is searched for by its title under the host window.
	''' </summary>
	Private Function IClientFormProcessor_GetComponentHwnd(ByVal vlngHostAppHWND As Integer, ByRef robjComp As Object, ByRef rfrmActual As Object) As Integer Implements IClientFormProcessor.GetComponentHwnd
		
		Dim lngFormHwnd As Integer
		Dim sWinCaption As String
		
		IClientFormProcessor_myDoevents()
		
		sWinCaption = IClientFormProcessor_ComponentWindowCaptionGet(robjComp)
		
		lngFormHwnd = CHelpGenClientAgent.HelpGenServerProxy.HelpGenServerObject.GetWindowHwnd(vlngHostAppHWND, sWinCaption, 0)
		Connect.TraceLog.addMessage("IClientFormProcessor_GetComponentHwnd: WinCaption = " & sWinCaption & ", hwnd = " & CStr(lngFormHwnd), False)
		
		IClientFormProcessor_GetComponentHwnd = lngFormHwnd
		
	End Function
	
	''' <summary>
	''' Returns the wrapper's Width and Height as they are, with no unit conversion here.
	''' </summary>
	Private Sub IClientFormProcessor_GetComponentWidthAndHeightInTwips(ByRef robjComp As Object, ByRef rfrmActual As Object, ByRef rvarWidth As Object, ByRef rvarHeight As Object, ByVal vfCaptureReportPreviewAreaOnly As Boolean) Implements IClientFormProcessor.GetComponentWidthAndHeightInTwips
		Dim rform As clsWinForm = CType(robjComp, clsWinForm)
		
		rvarWidth = rform.Width
		rvarHeight = rform.Height
		Connect.TraceLog.addMessage("IClientFormProcessor_GetComponentWidthAndHeightInTwips: width = " & CStr(rvarWidth) & ", height = " & CStr(rvarHeight), False)
		
	End Sub
	
	''' <summary>
	''' The tab index comes from the clsWinFormControl wrapper, and the control index is always 0.
	''' If the cast fails, Resume Next leaves rlngTabIndex unchanged but still sets rlngIndex to 0.
	''' </summary>
	Private Sub IClientFormProcessor_GetControlIndexes(ByRef rctl As Object, ByRef rlngTabIndex As Integer, ByRef rlngIndex As Integer) Implements IClientFormProcessor.GetControlIndexes
		On Error Resume Next
		rlngTabIndex = CType(rctl, clsWinFormControl).TabIndex
		rlngIndex = 0
	End Sub
	
	''' <summary>
	''' Holds the position and size read late-bound from any object by GetObjectRectangle.
	''' </summary>
	Private Structure ObjectRectangle
		Dim Left As Single
		Dim Width As Single
		Dim Top As Single
		Dim Height As Single
	End Structure

	''' <summary>
	''' Divides each coordinate from GetObjectRectangle by the screen twips-per-pixel factor.
	''' Conversion to Integer rounds: Left 100 with a factor of 15 gives 6.67, stored as 7. With
	''' both ratios at 1, the form-child branch and the other branch give the same numbers.
	''' </summary>
	Private Sub IClientFormProcessor_GetControlRectangleInTwips(ByRef robjComp As Object, ByRef rctl As Object, ByRef rlngLeft As Integer, ByRef rlngTop As Integer, ByRef rlngWidth As Integer, ByRef rlngHeight As Integer) Implements IClientFormProcessor.GetControlRectangleInTwips
		Dim sngHorizontalRatio As Double = 1
		Dim sngVerticalRatio As Double = 1
		
		Dim rect As ObjectRectangle = GetObjectRectangle(rctl)
		If MyContainerIsForm(rctl) Then
			rlngLeft = rect.Left * sngHorizontalRatio / Utils.Screen_TwipsPerPixelX
			rlngTop = rect.Top * sngVerticalRatio / Utils.Screen_TwipsPerPixelY
			rlngWidth = rect.Width * sngHorizontalRatio / Utils.Screen_TwipsPerPixelX
			rlngHeight = rect.Height * sngVerticalRatio / Utils.Screen_TwipsPerPixelY
		Else
			rlngLeft = rect.Left / Utils.Screen_TwipsPerPixelX
			rlngTop = rect.Top / Utils.Screen_TwipsPerPixelY
			rlngWidth = rect.Width / Utils.Screen_TwipsPerPixelX
			rlngHeight = rect.Height / Utils.Screen_TwipsPerPixelY
		End If
		
	End Sub
	
	Private Function IClientFormProcessor_GetLabelControlParentName(ByRef rctl As Object) As String Implements IClientFormProcessor.GetLabelControlParentName
		Dim strGetLabelControlParentName As String = ""
		
		IClientFormProcessor_GetLabelControlParentName = strGetLabelControlParentName
		
	End Function
	
	''' <summary>
	''' Estimates where one tab header sits, from the tab count, the tabs per row and a fixed tab
	''' height. The width comes from the caption length. For example, with 5 tabs, 3 per row and
	''' index 4: col = 4 Mod 3 = 1 and rowIndex = (4 \ 3) - (4 \ 3) = 0. Index 0 gives col 0 and
	''' rowIndex 1. A caption of "General" gives (7 + 3) * 5 = 50. If tabsPerRow is 0, Mod throws,
	''' the exception is swallowed and the outputs are left as they were.
	''' </summary>
	Private Sub IClientFormProcessor_GetTabPageTabRectangleInTwips(ByVal vlngTabIdx As Integer, ByRef robjComp As Object, ByRef rctl As Object, ByRef rlngLeft As Integer, ByRef rlngTop As Integer, ByRef rlngWidth As Integer, ByRef rlngHeight As Integer) Implements IClientFormProcessor.GetTabPageTabRectangleInTwips
		Try
			Dim sngHorizontalRatio As Double = 1
			Dim sngVerticalRatio As Double = 1
			Dim rctlTabComp As clsWinFormControl = CType(rctl, clsWinFormControl)
			Dim rect As ObjectRectangle = GetObjectRectangle(rctl)
			Dim tab As TabControl = CType(rctlTabComp.Control, TabControl)
			Dim tabPage As TabPage = tab.TabPages.Item(vlngTabIdx)
			Dim tabPages As Integer = rctlTabComp.TabsQTy
			Dim tabsPerRow As Integer = rctlTabComp.TabsPerRow
			Dim tabFixedHeight As Single = rctlTabComp.TabFixedHeight
			Dim col As Integer = vlngTabIdx Mod tabsPerRow
			Dim rowIndex As Integer = ((tabPages - 1) \ tabsPerRow) - (vlngTabIdx \ tabsPerRow)
			Dim tabFixedWidth As Single = (tabPage.Text.Length + 3) * 5
			' The preceding columns are assumed to be as wide as this tab. The result stays in the
			' units of GetObjectRectangle, with no twips-per-pixel division as in
			' GetControlRectangleInTwips.
			rlngLeft = col * tabFixedWidth + rect.Left
			rlngTop = rowIndex * tabFixedHeight + rect.Top
			rlngHeight = tabFixedHeight
			rlngWidth = tabFixedWidth
		Catch ex As Exception
			' nothing to do
		End Try
	End Sub

	''' <summary>
	''' Caption is answered through the wrapper's HasCaption; Option Compare Text also matches
	''' "caption". If that call throws, the general check runs instead: the property counts as
	''' present when its value is not Nothing, and a failed lookup gives False.
	''' </summary>
	Private Function IClientFormProcessor_HasProperty(ByRef robjComp As Object, ByVal vstrPropertyName As String) As Boolean Implements IClientFormProcessor.HasProperty
		' Temporary solution to maintain 'Caption' property consistent in all designers
		Try
			If vstrPropertyName = "Caption" Then
				Return robjComp.HasCaption
			End If
		Catch ex As Exception
		End Try
		
		Try
			Return robjComp.Properties(vstrPropertyName).value IsNot Nothing
		Catch ex As Exception
			Return False
		End Try
		
	End Function
	
	''' <summary>
	''' Only component type 1 counts as a form; any other value, or an error, gives False.
	''' </summary>
	Private Function IClientFormProcessor_IsCorrectTypeForAForm(ByRef TypeComponent As Integer) As Boolean Implements IClientFormProcessor.IsCorrectTypeForAForm
		On Error GoTo lError
		
		IClientFormProcessor_IsCorrectTypeForAForm = True
		
		Select Case TypeComponent
			Case 1
				IClientFormProcessor_IsCorrectTypeForAForm = True
				Exit Function
			Case Else
				IClientFormProcessor_IsCorrectTypeForAForm = False
		End Select
		
lExit: 
		Exit Function
		
lError: 
		IClientFormProcessor_IsCorrectTypeForAForm = False
		Resume lExit
		
	End Function
	
	Private ReadOnly Property IClientFormProcessor_IsMSAccess() As Boolean Implements IClientFormProcessor.IsMSAccess
		Get
			Dim bIsMsAccess As Boolean = False
			
			IClientFormProcessor_IsMSAccess = bIsMsAccess
		End Get
	End Property
	
	''' <summary>
	''' The cursor is saved and restored because message handlers run during DoEvents can change it,
	''' and callers expect their own cursor to remain.
	''' </summary>
	Private Sub IClientFormProcessor_myDoevents() Implements IClientFormProcessor.myDoevents
		
		Dim rcur As System.Windows.Forms.Cursor
		
		rcur = System.Windows.Forms.Cursor.Current
		System.Windows.Forms.Application.DoEvents()
		System.Windows.Forms.Cursor.Current = rcur
		
	End Sub
	
	''' <summary>
	''' Returns the runtime type name without the "System.Windows.Forms." prefix, so
	''' "System.Windows.Forms.Button" becomes "Button". Names in other namespaces are kept whole. If
	''' robj is Nothing, GetType throws and the placeholder set before the Try is returned.
	''' </summary>
	Private Function IClientFormProcessor_ObjectTypeName(ByRef robj As Object) As String Implements IClientFormProcessor.ObjectTypeName
		Dim strObjectTypeName As String = ""
		
		strObjectTypeName = "(unkbown)"
		Try
			strObjectTypeName = robj.GetType.ToString
			
			If TypeOf robj Is clsWinFormControl Then
				strObjectTypeName = CType(robj, clsWinFormControl).GetType.ToString
			End If
			
			If strObjectTypeName.IndexOf("System.Windows.Forms.") = 0 Then
				strObjectTypeName = strObjectTypeName.Substring("System.Windows.Forms.".Length)
			End If
			IClientFormProcessor_ObjectTypeName = strObjectTypeName
		Catch ex As Exception
			' no need to do anything
		End Try
		IClientFormProcessor_ObjectTypeName = strObjectTypeName
		
	End Function
	
	Private Function IClientFormProcessor_PropertyValue(ByRef robjComp As Object, ByVal vstrPropertyName As String) As Object Implements IClientFormProcessor.PropertyValue
		Dim varPropertyValue As Object = Nothing
		
		IClientFormProcessor_PropertyValue = varPropertyValue
		
	End Function
	
	Private ReadOnly Property IClientFormProcessor_ReportNamePrefix() As String Implements IClientFormProcessor.ReportNamePrefix
		Get
			Dim strReportNamePrefix As String = "rpt"
			
			IClientFormProcessor_ReportNamePrefix = strReportNamePrefix
		End Get
	End Property
	
	'=========================================================
	Private Sub IClientFormProcessor_ResetInsideWidthAndHeight(ByVal vlngObjectType As Integer, ByRef rfrm As Object, ByVal vfCompIsInDesignView As Boolean) Implements IClientFormProcessor.ResetInsideWidthAndHeight
		
	End Sub
	
	''' <summary>
	''' Read late-bound from the form. Objects without a ScaleMode member are logged and give 0.
	''' </summary>
	Private Function IClientFormProcessor_ScaleMode(ByRef rfrmActual As Object) As Integer Implements IClientFormProcessor.ScaleMode
		IClientFormProcessor_ScaleMode = 0
		Try
			IClientFormProcessor_ScaleMode = rfrmActual.ScaleMode
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_ScaleMode", mcstrModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Selects the first page of each TabControl among the form's direct controls, so later
	''' captures start from page 0. The check is on the exact type name, so subclasses and nested
	''' tab controls are not touched. A TabControl with no pages throws on Item(0); the error is
	''' logged and the rest of the loop is skipped.
	''' </summary>
	Private Sub IClientFormProcessor_SetFirstPageVisibleForTabControls(ByRef rfrmActual As Object) Implements IClientFormProcessor.SetFirstPageVisibleForTabControls
		Dim ctlControl As System.Windows.Forms.Control
		Dim tctlPages As System.Windows.Forms.TabControl
		
		' -- verify that we have a form object
		If rfrmActual.Form Is Nothing Then Exit Sub
		
		Try
			For Each ctlControl In rfrmActual.Controls
				Dim strControlType As String
				
				strControlType = ctlControl.GetType.Name
				Select Case strControlType
					Case "TabControl"
						
						tctlPages = CType(ctlControl, TabControl)
						tctlPages.SelectedTab = tctlPages.TabPages.Item(0)
						IClientFormProcessor_myDoevents()
				End Select
				
			Next ctlControl
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_SetFirstPageVisibleForTabControls", mcstrModuleName)
		End Try
		
	End Sub
	
	Private Sub IClientFormProcessor_SetIdeAppInstance(ByRef robjApp As Object) Implements IClientFormProcessor.SetIdeAppInstance
		
	End Sub
	
	''' <summary>
	''' Returns the TabControl's Name, not any page text, with ampersands removed. A wrapper whose
	''' Control is not a TabControl gives "".
	''' </summary>
	Private Function IClientFormProcessor_TabControlCaptionGet(ByRef rctlTab As Object) As String Implements IClientFormProcessor.TabControlCaptionGet
		Dim strTabCaption As String
		
		Try
			If TypeOf rctlTab.Control Is TabControl Then ' could throw an exception
				Dim tctl As TabControl = CType(rctlTab.Control, TabControl)
				Dim strTabName As String = tctl.Name
				strTabCaption = Replace(strTabName, "&", "")
				Return strTabCaption
			End If
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_TabControlCaptionGet", mcstrModuleName)
		End Try
		
		Return ""
	End Function
	
	Private Function IClientFormProcessor_TabControlPagesQtyGet(ByRef rctlTab As Object) As Integer Implements IClientFormProcessor.TabControlPagesQtyGet
		Dim lngTabControlPagesQtyGet As Integer
		
		Try
			If TypeOf rctlTab.Control Is TabControl Then ' could throw an exception
				Dim tab As TabControl = CType(rctlTab.Control, TabControl)
				lngTabControlPagesQtyGet = tab.TabPages.Count
				Return lngTabControlPagesQtyGet
			End If
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_TabControlPagesQtyGet", mcstrModuleName)
		End Try
		
		Return 0
	End Function
	
	''' <summary>
	''' Selects the page by index and returns the newly selected TabPage. A bad index or a non-tab
	''' wrapper is logged or skipped, and the result is Nothing.
	''' </summary>
	Private Function IClientFormProcessor_TabPageActivate(ByRef rfrmActual As Object, ByRef rctlTabComp As Object, ByVal vlngTabPageIdx As Integer) As Object Implements IClientFormProcessor.TabPageActivate
		Try
			If TypeOf rctlTabComp.Control Is TabControl Then ' could throw an exception
				Dim tabComp As TabControl = CType(rctlTabComp.Control, TabControl)
				tabComp.SelectedIndex = vlngTabPageIdx
				IClientFormProcessor_myDoevents() 'Needed or 2nd tab page selected area won't show until dragging
				Return tabComp.SelectedTab
			End If
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IHostAppBridge_TabPageActivate", mcstrModuleName)
		End Try
		
		Return Nothing
	End Function
	
	''' <summary>
	''' With vfSetTabAsActive False, vlngTabIdx is ignored and the text of whichever page is
	''' currently selected is returned. For example, "&amp;General" becomes "General".
	''' </summary>
	Private Function IClientFormProcessor_TabPageCaptionGet(ByRef rctlTabComp As Object, ByVal vlngTabIdx As Integer, Optional ByVal vfSetTabAsActive As Boolean = True) As String Implements IClientFormProcessor.TabPageCaptionGet
		Dim strTabCaption As String
		
		Try
			If TypeOf rctlTabComp.Control Is TabControl Then ' could throw an exception
				Dim ctlTabs As TabControl = CType(rctlTabComp.Control, TabControl)
				If vfSetTabAsActive Then
					ctlTabs.SelectedTab = ctlTabs.TabPages.Item(vlngTabIdx)
					IClientFormProcessor_myDoevents() 'Needed or 2nd tab page selected area won't show until dragging
				End If
				Dim strTabName As String = ctlTabs.SelectedTab.Text
				strTabCaption = Replace(strTabName, "&", "")
				Return strTabCaption
			End If
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_TabPageCaptionGet", mcstrModuleName)
		End Try
		
		Return ""
	End Function
	
	''' <summary>
	''' Reuses ControlsCollectionGet on the chosen TabPage, so page children are wrapped and
	''' filtered exactly like form children.
	''' </summary>
	Private Function IClientFormProcessor_TabPageControlsCollectionGet(ByRef rctlTab As Object, ByVal vlngTabIdx As Integer) As Object Implements IClientFormProcessor.TabPageControlsCollectionGet
		Try
			If TypeOf rctlTab.Control Is TabControl Then
				Dim ctlTabs As TabControl = CType(rctlTab.Control, TabControl)
				
				Dim tabPage As TabPage = ctlTabs.TabPages.Item(vlngTabIdx)
				Return IClientFormProcessor_ControlsCollectionGet(tabPage)
			End If
		Catch ex As Exception
			SEHErrorHandle(ex, "", "IClientFormProcessor_TabPageControlsCollectionGet", mcstrModuleName)
		End Try
		
		Return Nothing
	End Function
	
	Private Sub IClientFormProcessor_Terminate() Implements IClientFormProcessor.Terminate
		If Not mfTerminated Then
			mfTerminated = True
		End If
		' not much we can do here but set variables to nothing
	End Sub

	''' <summary>
	''' Prefers the designer's Name property and falls back to the object's own name member when
	''' that lookup leaves Nothing; Resume Next turns a failed lookup into that fallback. Except for
	''' grid view columns, an Index other than "-1" or "" is appended, so "Text1" with Index 2
	''' becomes "Text1(2)".
	''' </summary>
	Private Function GetNameControl(ByRef CNT As Object) As String

		On Error Resume Next

		If CNT Is Nothing Then Return ""

		Dim nameReturnedValue As String = "(none)"
		Dim controlName As String = Nothing

		controlName = CNT.Properties("Name").value

		If controlName Is Nothing Then
			nameReturnedValue = CNT.name
		Else
			nameReturnedValue = controlName
		End If

		If (isGridViewColumn(CNT) = False) Then
			If IClientFormProcessor_HasProperty(CNT, "Index") Then
				Dim index As String = CNT.Properties("Index").Value
				If Not (index = "-1") And Not (index = "") Then
					nameReturnedValue = nameReturnedValue + "(" + index + ")"
				End If
			End If
		End If

		Return nameReturnedValue
	End Function

	''' <summary>
	''' Reads the wrapper's Control late-bound. A value that cannot convert to DataGridViewColumn
	''' jumps to lError, so only a real column gives True.
	''' </summary>
	Private Function isGridViewColumn(ByVal cnt) As Boolean
		On Error GoTo lError
		Dim gridColumn As DataGridViewColumn = cnt.Control
		If gridColumn Is Nothing Then
			Return False
		Else
			Return True
		End If
lError:
		Return False
	End Function

	''' <summary>
	''' A label counts as associated only when its TabIndex is exactly one less than the control's,
	''' and only for the listed input control types. For example, a TextBox at TabIndex 5 takes the
	''' text of a Label at 4. The first sibling at that tab position decides: a non-label, or an
	''' unlisted control type, ends the search with "". A TabIndex too large for a Short raises an
	''' error and also gives "".
	''' </summary>
	Private Function ControlAssociatedLabel(ByRef rfrm As Object, ByRef rctl As Object) As String
		On Error GoTo error_label

		Dim n As Short

		n = rctl.TabIndex
		For Each cnt As System.Windows.Forms.Control In rfrm.Controls
			If cnt.TabIndex + 1 = n Then
				If ClassName(cnt) = "Label" Then
					Select Case ClassName(rctl)
						' The cases have empty bodies on purpose: matching one of these types
						' simply leaves the Select and returns the label's text.
						Case "TextBox", "ListBox", "CheckedListBox"
						Case "ComboBox"
						Case "ListView"
						Case "TreeView"
						Case "DateTimePicker"
						Case "MonthCalendar"
						Case "DomainUpDown"
						Case "NumericUpDown"
						Case "TrackBar"
						Case "ProgressBar"
						Case "RichTextBox"
						Case "CrystalReportViewer" ' nothing to do
						Case Else
							Exit For
					End Select

					Return cnt.Text
				End If
				Exit For
			End If
		Next cnt

error_label:

		Return "" ' nothing

	End Function

	' Returns Left, Top, Width & Height of given Object
	'-----------------------------------------------------------------
	Private Function GetObjectRectangle(ByVal C As Object) As ObjectRectangle
		'-----------------------------------------------------------------
		On Error GoTo lError
		' Reads the four values late-bound from any object. If any read fails, all four are reset
		' to 0, so no partly filled rectangle is returned.
		Dim R As ObjectRectangle
		With C
			R.Left = .left
			R.Width = .Width
			R.Top = .Top
			R.Height = .Height
		End With
		GetObjectRectangle = R
		Exit Function
lError:
		Err.Clear()
		R.Left = 0
		R.Width = 0
		R.Top = 0
		R.Height = 0
		GetObjectRectangle = R
	End Function

	''' <summary>
	''' Reads Parent late-bound. Objects without one give Nothing because of Resume Next.
	''' </summary>
	Private ReadOnly Property myContainer(ByVal robj As Object) As Object
		Get
			On Error Resume Next
			myContainer = robj.Parent
		End Get
	End Property

	''' <summary>
	''' Tells GetControlRectangleInTwips whether the control sits directly on the form, by asking
	''' the parent's IsForm member.
	''' </summary>
	Private Function MyContainerIsForm(ByRef robj As Object) As Boolean
		If robj Is Nothing Then
			Return False
		End If
		Dim vbContainer As Object = myContainer(robj)
		If vbContainer Is Nothing Then
			Return False
		End If
		Return ObjectIsForm(vbContainer)
	End Function

	Private Function ObjectIsForm(ByRef robj As Object) As Boolean
		On Error GoTo lError
		If robj Is Nothing Then
			Return False
		End If

		Return robj.IsForm

lError:
		Return False
	End Function

	''' <summary>
	''' Builds "&lt;Menu&gt;" followed by one MenuEntry element per item, then "&lt;/Menu&gt;".
	''' WinForms forms take MainMenu items from the designer container in design mode, or from
	''' Form.Menu at runtime. MenuStrip controls are read only when no MainMenu was found. WPF hosts
	''' supply ready-made XML. The counter i is shared by the whole walk so runtime names stay
	''' unique. If an exception occurs, the partial string without the closing tag is returned.
	''' </summary>
	Private Function ProcessMenu(ByRef rfrmActual As Object) As String
		Dim strFormMenusXML As String = ""
		Try
			Dim rcmp As System.ComponentModel.IComponent
			Dim rForm As System.Windows.Forms.Form, lngIndex As Integer, rMainMenu As System.Windows.Forms.MainMenu
			Dim withinMainMenu As Boolean = False, rMenu As MenuItem, menuEntryString As String

			strFormMenusXML = "<Menu>" & vbCrLf
			lngIndex = 0
			Dim i As Integer = 0
			rForm = rfrmActual.Form
			If rForm IsNot Nothing Then

				' -- menu processing for win forms
				If Not mfIsRuntime Then

					For Each rcmp In rForm.Container.Components
						If ClassName(rcmp) = "MainMenu" Then
							withinMainMenu = True
							rMainMenu = CType(rcmp, System.Windows.Forms.MainMenu)
							For Each rMenu In rMainMenu.MenuItems
								menuEntryString = menuEntryXML(rMenu, i)
								If menuEntryString.Length > 0 Then strFormMenusXML += vbCrLf & menuEntryString
							Next rMenu
						End If
					Next rcmp
				Else
					Dim runtimeMenu As System.Windows.Forms.Menu = getMainMenu(rForm)
					If runtimeMenu IsNot Nothing Then
						withinMainMenu = True
						For Each rMenu In runtimeMenu.MenuItems
							menuEntryString = menuEntryXML(rMenu, i)
							If menuEntryString.Length() > 0 Then strFormMenusXML += vbCrLf & menuEntryString
						Next rMenu
					End If
				End If
				If Not withinMainMenu Then
					For Each rcmp In rForm.Controls
						If ClassName(rcmp) = "MenuStrip" Then
							withinMainMenu = True
							Dim rMenuStrip As MenuStrip = rcmp
							For j As Integer = 0 To rMenuStrip.Items.Count - 1
								Dim stripItem As System.Windows.Forms.ToolStripMenuItem = TryCast(rMenuStrip.Items(j), System.Windows.Forms.ToolStripMenuItem)
								If stripItem IsNot Nothing Then
									menuEntryString = menuStripEntryXML(stripItem, i)
									If menuEntryString.Length > 0 Then strFormMenusXML += vbCrLf & menuEntryString
								End If
							Next
						End If
					Next rcmp
				End If

			Else
				' not VSTO
				If rfrmActual.IsWpf Then
					If rfrmActual.FormHasMenu Then
						menuEntryString = rfrmActual.MenuXML
						If Len(menuEntryString) > 0 Then strFormMenusXML += menuEntryString & vbCrLf
					End If
				End If
			End If
			strFormMenusXML += "</Menu>"
		Catch ex As Exception
			SEHErrorHandle(ex, "", "ProcessMenu", mcstrModuleName)
		End Try
		Return strFormMenusXML
	End Function

	''' <summary>
	''' In design mode the entry name is the designer site name. At runtime, names are numbered
	''' through the ByRef index in depth-first order: File (Open, Save), Edit gives mnu1 to mnu4. A
	''' "-" separator yields "", and its subitems are dropped with it; at runtime it still uses up a
	''' number.
	''' </summary>
	Private Function menuEntryXML(ByRef menuEntry As System.Windows.Forms.MenuItem, ByRef index As Integer) As String

		Dim name As String = ""
		Dim caption As String = ""
		Dim outputXML As String = ""

		If Not mfIsRuntime Then
			name = menuEntry.Site.Name
		Else
			index = index + 1
			name = "mnu" + index.ToString()
		End If

		caption = menuEntry.Text
		If caption = "-" Then
			menuEntryXML = ""
		Else
			outputXML &= "<MenuEntry "
			outputXML &= "    Name = """ & name & """ "
			outputXML &= "    Caption = """ & ReplaceSpecialChars(caption) & """ "
			outputXML &= "/>" & vbCrLf
			For Each rMenu As System.Windows.Forms.MenuItem In menuEntry.MenuItems
				outputXML &= menuEntryXML(rMenu, index)
			Next
			menuEntryXML = outputXML
		End If
	End Function

	''' <summary>
	''' Uses the item's own Name, so index is advanced but not used in the output. Separators and
	''' other non-ToolStripMenuItem children are skipped by the TryCast, and an item whose text is
	''' "-" is dropped with its subitems.
	''' </summary>
	Private Function menuStripEntryXML(ByRef menuEntry As System.Windows.Forms.ToolStripMenuItem, ByRef index As Integer) As String

		Dim name As String = ""
		Dim caption As String = ""
		Dim outputXML As String = ""

		name = menuEntry.Name
		index = index + 1

		caption = menuEntry.Text
		If caption = "-" Then
			menuStripEntryXML = ""
		Else
			outputXML &= "<MenuEntry "
			outputXML &= "    Name = """ & name & """ "
			outputXML &= "    Caption = """ & ReplaceSpecialChars(caption) & """ "
			outputXML &= "/>" & vbCrLf
			For i As Integer = 0 To menuEntry.DropDownItems.Count - 1
				Dim subItem As System.Windows.Forms.ToolStripMenuItem = TryCast(menuEntry.DropDownItems(i), System.Windows.Forms.ToolStripMenuItem)
				If subItem IsNot Nothing Then
					outputXML &= menuStripEntryXML(subItem, index)
				End If
			Next
			menuStripEntryXML = outputXML
		End If
	End Function

	''' <summary>
	''' Adds a second guard around ProcessMenu; an exception that escapes it is logged and gives "".
	''' </summary>
	Private Function IClientFormProcessor_FormMenusXML(ByRef rfrmActual As Object) As String Implements IClientFormProcessor.FormMenusXML
		Try
			Return ProcessMenu(rfrmActual)
		Catch ex As Exception
			SEHErrorHandle(ex, "", "FormMenusXML", mcstrModuleName)
		End Try

		Return ""

	End Function

	''' <summary>
	''' Reads the id from the clsWinForm passed as rfrmActual; a failed cast returns 0.
	''' </summary>
	Private Function IClientFormProcessor_GetComponentHelpContextId(ByRef robjComp As Object, ByRef rfrmActual As Object) As Integer Implements IClientFormProcessor.GetComponentHelpContextId
		On Error GoTo lError

		Dim rform As clsWinForm = CType(rfrmActual, clsWinForm)
		Return rform.HelpContextId

lError:
	End Function

	Private Function IClientFormProcessor_GetControlHelpContextId(ByRef robjControl As Object) As Integer Implements IClientFormProcessor.GetControlHelpContextId
		On Error GoTo lError

		Dim rctl As clsWinFormControl = CType(robjControl, clsWinFormControl)
		Return rctl.HelpContextId

lError:
	End Function

	''' <summary>
	''' If storing the id fails, the jump to lError also skips pushing help to the form and its
	''' controls.
	''' </summary>
	Private Sub IClientFormProcessor_SetComponentHelpContextId(ByRef robjComp As Object, ByRef rfrmActual As Object, ByVal vlngHelpContextId As Integer) Implements IClientFormProcessor.SetComponentHelpContextId
		On Error GoTo lError

		Dim rform As clsWinForm = CType(rfrmActual, clsWinForm)
		rform.HelpContextId = vlngHelpContextId
		rform.SetHelpForFormAndItsControls()

lError:
	End Sub

	''' <summary>
	''' No toolbar support, so this output is left untouched, the button collection is Nothing and
	''' the count is 0.
	''' </summary>
	Private Sub IClientFormProcessor_GetToolbarButtonRectangleInTwips(ByVal vlngIdx As Integer, ByRef robjComp As Object, ByRef rctl As Object, ByRef rlngLeft As Integer, ByRef rlngTop As Integer, ByRef rlngWidth As Integer, ByRef rlngHeight As Integer) Implements IClientFormProcessor.GetToolbarButtonRectangleInTwips
	End Sub

	Private Function IClientFormProcessor_ToolbarButtonsCollectionGet(ByRef rctlTab As Object) As Object Implements IClientFormProcessor.ToolbarButtonsCollectionGet
		Return Nothing
	End Function

	Private Function IClientFormProcessor_ToolbarButtonsQtyGet(ByRef rctlTab As Object) As Integer Implements IClientFormProcessor.ToolbarButtonsQtyGet
		Return 0
	End Function

	Private Function IClientFormProcessor_FieldsCollectionGet(ByVal vstrObjName As String, ByVal vstrObjectTypeName As String) As Object Implements IClientFormProcessor.FieldsCollectionGet
		' no fields for db4_ide
		' we just provide an empty field collection
		Dim rFields As Object = New Collection
		' A new, empty Microsoft.VisualBasic Collection is returned on every call, so callers may
		' add to it without affecting later calls.
		Return rFields
	End Function

	Private ReadOnly Property IClientFormProcessor_TableNamePrefix As String Implements IClientFormProcessor.TableNamePrefix
		' used in fields collection get to look for a table in case vstrObjName represents a field
		Get
			Dim strTableNamePrefix As String = "tbl"
			Return strTableNamePrefix
		End Get
	End Property

	Private ReadOnly Property IClientFormProcessor_MacroNamePrefix As String Implements IClientFormProcessor.MacroNamePrefix
		' used in smart tips entry creation to validate the object name par
		Get
			Dim strMacroNamePrefix As String = "mcr"
			Return strMacroNamePrefix
		End Get
	End Property

	Private ReadOnly Property IClientFormProcessor_QueryNamePrefix As String Implements IClientFormProcessor.QueryNamePrefix
		' used in smart tips entry creation to validate the object name par
		Get
			Dim strQueryNamePrefix As String = "qry"
			Return strQueryNamePrefix
		End Get
	End Property

End Class
