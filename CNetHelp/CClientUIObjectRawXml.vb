' Turns one form or report of the host application into an XML description of its window,
' sections, controls and menus, returned as a single string. Get_ finds the live form through the
' IClientFormProcessor and writes the opening element with FormStartXml. It then hands each
' top-level control to createFileControl, which calls itself for the children of containers and
' for each tab page, and which writes every element through ControlXML. FormEndXml closes the root
' with the same Form or Report tag that opened it. All host access goes through the processor, and
' errors in either walker are logged by SEHErrorHandle instead of being raised.
Option Compare Text
Option Strict Off
Option Explicit On

Imports helpgen8

Friend Class CClientUIObjectRawXml
	
	Const mcstrModuleName As String = "CClientUIObjectRawXml"
	
	
	''' <summary>
	''' Returns an empty string when no live form or report is found for the component; otherwise it
	''' returns the XML from the opening root tag to its closing tag. The IDE window handle is
	''' passed on to the processor unchanged, and the source project name and type become optional
	''' attributes of the root element.
	''' </summary>
	Public Function [Get_](ByRef robjFormProcessor As IClientFormProcessor, ByVal vlngObjectType As Integer, ByRef eobjComp As Object, ByVal lngHostAppIDEHwnd As Integer, ByVal vfCompIsInDesignView As Boolean, ByVal vstrSourceProjectTypeName As String, ByVal vfKeepSourceObjectOpened As Boolean, ByVal vstrCurrentSourceProjectName As String) As String
		Dim rfrmActual As Object
		Dim lngControlIndex As Integer
		Dim lngTabPageIndex As Integer
		Dim lngFormClientAreaOffsetY As Integer
		Dim lngFormClientAreaOffsetX As Integer
		Dim strControlName As String
		Dim strCompNamePrefix As String
		Dim TheControl As Object
		Dim cControls As CControlsCollection
		
		Dim strControls As String
		Dim strRetXml As String
		Dim strFormName As String
		Dim lngHwnd As Integer
		Dim lngHwnd0 As Integer
		
		Dim lngLoopIndex As Integer
		Dim lngWidth As Integer
		Dim lngHeight As Integer
		Dim strFormSectionsXML As String
		Dim strTag As String

		strRetXml = ""
		Try
			strFormName = eobjComp.Name
			strCompNamePrefix = robjFormProcessor.FormNamePrefix
			
			' The same type test picks the lookup here, the root tag, and the close call at the
			' end, so a report yields a Report root element and is closed as a report.
			If vlngObjectType = HelpGenObjectType.Form Then
				rfrmActual = robjFormProcessor.FindActualFormOfComponent(eobjComp, False, False)
				strTag = "Form"
			Else
				rfrmActual = robjFormProcessor.FindActualReportOfComponent(eobjComp, False, False)
				strTag = "Report"
			End If
			robjFormProcessor.myDoevents()
			
			
			' With no live object nothing else is read or closed, and the caller gets an empty
			' string.
			If (rfrmActual Is Nothing) Then
				strRetXml = ""
				GoTo ExitProc
			End If
			
			Dim strTypeName As String
			
			strTypeName = robjFormProcessor.ObjectTypeName(rfrmActual)
			
			robjFormProcessor.GetComponentWidthAndHeightInTwips(eobjComp, rfrmActual, lngWidth, lngHeight, False)
			
			lngFormClientAreaOffsetX = robjFormProcessor.FormClientAreaOffsetX(rfrmActual)
			lngFormClientAreaOffsetY = robjFormProcessor.FormClientAreaOffsetY(rfrmActual)
			
			Dim frmActualForm As clsWinForm
			' With Option Strict Off this is a runtime conversion; if the live object is not a
			' clsWinForm it throws, and the Catch below returns the still-empty string without
			' closing the object.
			frmActualForm = rfrmActual
			
			' lngHwnd0 is only written to the trace log; the handle put into the XML is the one
			' read from the form itself, and a zero handle leaves the HWND attribute out.
			lngHwnd0 = robjFormProcessor.GetComponentHwnd(lngHostAppIDEHwnd, eobjComp, rfrmActual)
			lngHwnd = frmActualForm.Handle.ToInt32
			
			Call Connect.TraceLog.addMessage("CnetHelp8.Get_(1): hwnd0 = " & lngHwnd0 & ", hwnd = " & lngHwnd, False)
			
			strRetXml = FormStartXml(strTag, strCompNamePrefix, strFormName, robjFormProcessor.ComponentCaptionGet(rfrmActual), lngWidth, lngHeight, robjFormProcessor.BorderStyle(rfrmActual), vstrSourceProjectTypeName, lngFormClientAreaOffsetX, lngFormClientAreaOffsetY, strTypeName, lngHwnd, vstrCurrentSourceProjectName)
			
			'------------ Get the sections if there are any and put in XML ----------------------------
			strFormSectionsXML = robjFormProcessor.FormSectionsXML(rfrmActual)
			' Sections are added only when the processor returns some, so forms without sections
			' get no empty Sections element.
			If Len(strFormSectionsXML) > 0 Then
				strRetXml = strRetXml & vbCrLf & "<Sections>" & vbCrLf & strFormSectionsXML & "</Sections>"
			End If
			
			strRetXml = strRetXml & vbCrLf & "<Controls>"
			
			robjFormProcessor.myDoevents()
			
			robjFormProcessor.SetFirstPageVisibleForTabControls(rfrmActual)

			cControls = robjFormProcessor.ControlsCollectionGet(rfrmActual)

			' With no controls the output still holds an empty Controls open and close pair.
			If cControls.Count = 0 Then

			Else
				For Each TheControl In cControls.Items
					' strRetXml already holds the root element here, so this test always passes
					' and each control block is preceded by a blank line.
					If Len(strRetXml) > 0 Then
						strRetXml = strRetXml & vbCrLf
					End If
					' Level 0 is passed in and createFileControl raises it to 1 before writing, so
					' top-level controls carry Level = "1".
					strRetXml = strRetXml & vbCrLf & createFileControl(robjFormProcessor, 0, eobjComp, rfrmActual, TheControl, lngHostAppIDEHwnd)
				Next
			End If
			
			strRetXml = strRetXml & vbCrLf & "</Controls>" & vbCrLf
			' Menus come after the closing Controls tag and before the closing root tag.
			strRetXml = strRetXml & robjFormProcessor.FormMenusXML(rfrmActual)
			
			strRetXml = strRetXml & vbCrLf & FormEndXml(strTag)
			
			' Closing happens only after the XML is complete; if anything above throws, the Catch
			' skips this step and the object stays open.
			If vfKeepSourceObjectOpened = False Then
				If vlngObjectType = HelpGenObjectType.Form Then
					robjFormProcessor.ActualFormClose(eobjComp, rfrmActual, False)
				Else
					robjFormProcessor.ActualReportClose(eobjComp, rfrmActual, False)
				End If
			End If
		Catch ex As Exception
			' The exception is logged rather than rethrown, and execution falls through to
			' ExitProc, so the caller receives whatever part of the XML was built before the
			' failure.
			Call SEHErrorHandle(ex, "", "Get_", mcstrModuleName)
		End Try
		
ExitProc: 
		[Get_] = strRetXml
		
	End Function
	
	''' <summary>
	''' Builds the XML element for one control and, for containers and tab controls, the nested
	''' elements of everything inside them, by calling itself. lngLevel is the parent's level and is
	''' incremented before the element is written, so a call made with level 1 writes Level = "2".
	''' Returns an empty string for menu separators, or when an exception occurs before the element
	''' is assembled.
	''' </summary>
	Private Function createFileControl(ByRef mobjFormProcessor As helpgen8.IClientFormProcessor, ByVal lngLevel As Integer, ByRef TheComp As Object, ByRef rfrmActual As Object, ByRef TheControl As Object, ByVal vlngHostAppIDEHwnd As Integer) As String




        Dim cControls As CControlsCollection
        Dim TheControlCloned As Object

        Dim cControlsCloned As CControlsCollection
        Dim strTypeName As String

        Dim strControlName As String
        Dim strControlCaption As String
        Dim strControlText As String
        Dim strRetXml As String
        Dim strParentControlName As String
        Dim strControlSeedText As String
        Dim strControlSectionName As String
        Dim strReportTab As String
        Dim lngAllControlsLeft As Long
        Dim lngControlTop As Integer
        Dim lngControlLeft As Integer
        Dim lngControlWidth As Integer
        Dim lngControlHeight As Integer

        Dim lngControlTopForTab As Integer
        Dim lngControlIndex As Integer
        Dim lngTabIndex As Integer
        Dim lngControlLeftForTab As Integer
        Dim lngControlWidthForTab As Integer
        Dim lngControlHeightForTab As Integer

        Dim lngTabPageIndex As Integer
        Dim tabpagesQty As Integer

        Dim oleTabPage As Object
        Dim oleTabPageControls As Object

        Dim strOleTabPageTypeName As String
        Dim strOleTabControlPageControlsXml As String
        Dim strOleTabControlPageControlsControlXml As String
        Dim vntHeight As Object
        Dim vntTop As Object
        Dim strTabPageIndex As String
        Dim strTabPageCaption As String
        Dim strTabPageTabArea As String
        Dim singleLeft As Single

        Dim enabled As Boolean
        Dim strControlsXml As String
        Dim strControlTypeName As String
        Dim strClassName As String
        Dim lngControlHwnd As Integer

        Dim strOriginalControlTypeName As String

        Try

            '================================================================================================
            'line returned
            strControlSeedText = ""
            enabled = False
            strRetXml = ""
            strControlsXml = ""

            strReportTab = New String(" "c, lngLevel * 2)

            'LEVEL IS CURRENTLY JUST A PRESENTATION THING IN THE XML
            'THOUGH WOULD BE USEFUL WHEN STUFF LIKE PARENT LEVEL COMES UP

            strControlName = mobjFormProcessor.ControlNameGet(TheControl)

            ' From here lngLevel is this control's own level; children are passed this value and
            ' raise it again.
            lngLevel = lngLevel + 1

            strControlCaption = mobjFormProcessor.ControlCaptionGet(TheControl)
            strTypeName = mobjFormProcessor.ObjectTypeName(rfrmActual)
            ' strControlTypeName drives the Select Case below and becomes the element tag, while
            ' strClassName from the processor goes into OriginalClassName.
            strControlTypeName = ClassName(TheControl)
            strClassName = mobjFormProcessor.ObjectTypeName(TheControl)

            ' Menu separators (caption "-") produce no element; ExitProc sits after the final
            ' assignment, so the empty result set here is kept.
            If (strControlCaption = "-") And (LCase(strControlTypeName) = "menu" Or LCase(strControlTypeName) = "mainmenu") Then
                createFileControl = ""
                GoTo ExitProc
            End If

            ' Option Compare Text makes these Case matches case-insensitive, so "panel" matches
            ' "Panel".
            Select Case strControlTypeName


                Case "Subform", "Subreport", "GroupBox", "Frame", "OptionGroup", "PictureBox", "Panel", "DataGridView", "FormView"
                    '---------- If it has controls get their info etc -----------------------


                    For Each TheControlCloned In mobjFormProcessor.ControlsCollectionGet(TheControl).Items

                        ' enabled becomes True only when the container has at least one child;
                        ' ControlXML uses it to choose between a nested Controls block and a
                        ' self-closing tag.
                        enabled = True
                        If Len(strControlsXml) > 0 Then
                            strControlsXml = strControlsXml & vbCrLf
                        End If
                        strControlsXml = strControlsXml & createFileControl(mobjFormProcessor, lngLevel, TheComp, rfrmActual, TheControlCloned, vlngHostAppIDEHwnd)

                    Next

                Case "TabControl", "SSTab"
                    ' SSTab is written out as TabControl, so the check after End Select never sees
                    ' "SSTab" coming from this branch.
                    strControlTypeName = "TabControl"

                    strControlText = mobjFormProcessor.ControlCaptionGet(TheControl)
                    strControlCaption = strControlText

                    tabpagesQty = mobjFormProcessor.TabControlPagesQtyGet(TheControl)

                    ' -1 marks that no tab has been placed yet; the first page replaces it with
                    ' the tab control's own left edge, and each page then adds its tab width.
                    lngAllControlsLeft = -1

                    '---------- Get all the info on the tabpages and their controls -----------------------
                    For lngTabPageIndex = 0 To tabpagesQty - 1
                        '-------------- Get the info for this tab page -------------

                        enabled = True
                        If lngTabPageIndex = 0 Then
                            'get the caption of the tabstrip in case its reported to be throwing up, to set the aliases right. put here for efficiency
                            strControlCaption = mobjFormProcessor.ControlCaptionGet(TheControl)

                        End If
                        ' Each page is activated before its controls and rectangle are read; the
                        ' last page visited stays active until page 0 is reactivated after the
                        ' loop.
                        oleTabPage = mobjFormProcessor.TabPageActivate(rfrmActual, TheControl, lngTabPageIndex)

                        strTabPageCaption = mobjFormProcessor.TabPageCaptionGet(TheControl, lngTabPageIndex, False)


                        oleTabPageControls = mobjFormProcessor.TabPageControlsCollectionGet(TheControl, lngTabPageIndex).Items
                        strOleTabPageTypeName = TypeName(oleTabPage)


                        strOleTabControlPageControlsControlXml = ""

                        For Each TheControlCloned In oleTabPageControls
                            ' Only child controls that expose a Left property with a value of 0 or
                            ' more are written; other controls on the page are skipped.
                            If mobjFormProcessor.HasProperty(TheControlCloned, "Left") Then
                                singleLeft = TheControlCloned.Properties("Left").Value
                                If singleLeft >= 0 Then

                                    If Len(strOleTabControlPageControlsControlXml) > 0 Then
                                        strOleTabControlPageControlsControlXml = strOleTabControlPageControlsControlXml & vbCrLf
                                    End If
                                    ' lngLevel + 1 is passed because these controls sit under the
                                    ' page element, one level below the tab control. For example,
                                    ' a tab control at level 1 has pages at level 2 and their
                                    ' controls at level 3.
                                    strOleTabControlPageControlsControlXml = strOleTabControlPageControlsControlXml & createFileControl(mobjFormProcessor, lngLevel + 1, TheComp, rfrmActual, TheControlCloned, vlngHostAppIDEHwnd)
                                End If
                            End If
                        Next TheControlCloned

                        ' This reads the tab control's rectangle only to seed lngAllControlsLeft;
                        ' the next call overwrites these values with the page rectangle.
                        mobjFormProcessor.GetControlRectangleInTwips(TheComp, TheControl, lngControlLeft, lngControlTop, lngControlWidth, lngControlHeight)

                        '-------- Get the left offset of the client area ------------------------------------------------
                        If lngAllControlsLeft = -1 Then
                            lngAllControlsLeft = lngControlLeft
                        End If

                        mobjFormProcessor.GetControlRectangleInTwips(TheComp, oleTabPage, lngControlLeft, lngControlTop, lngControlWidth, lngControlHeight)

                        mobjFormProcessor.GetControlIndexes(oleTabPage, lngTabIndex, lngControlIndex)

                        strControlSeedText = mobjFormProcessor.ControlSeedTextGet(rfrmActual, oleTabPage)

                        strControlSectionName = mobjFormProcessor.ControlSectionName(TheControl)

                        mobjFormProcessor.GetTabPageTabRectangleInTwips(lngTabPageIndex, TheComp, TheControl, lngControlLeftForTab, lngControlTopForTab, lngControlWidthForTab, lngControlHeightForTab)

                        ' The tab's left edge from the processor is replaced by the running total.
                        ' Example: a tab control left of 120 twips with tab widths 900 and 1100
                        ' gives page 0 a tab left of 120 and page 1 a tab left of 1020, and leaves
                        ' 2120 for a third tab.
                        lngControlLeftForTab = CInt(lngAllControlsLeft)
                        lngAllControlsLeft = lngAllControlsLeft + lngControlWidthForTab

                        ' Written as TabPageTab = "left,top,width,height" with no spaces, unlike
                        ' the Location and Size attributes.
                        strTabPageTabArea = CStr(lngControlLeftForTab) & "," & CStr(lngControlTopForTab) & "," & CStr(lngControlWidthForTab) & "," & CStr(lngControlHeightForTab)

                        If Len(strControlsXml) > 0 Then
                            strControlsXml = strControlsXml & vbCrLf
                        End If
                        ' Each page becomes a Page element named after the tab control plus its
                        ' index, such as tabMain_0. enabled is already True, so every page gets a
                        ' Controls block even when it is empty, and each page carries its
                        ' TabPageIndex.
                        strControlsXml = strControlsXml & ControlXML(lngLevel + 1, "Page", mobjFormProcessor.ControlNameGet(TheControl) & "_" & CStr(lngTabPageIndex), strTabPageCaption, lngControlLeft, lngControlTop, lngControlWidth, lngControlHeight, lngTabIndex, lngControlIndex, strControlSeedText, enabled, strOleTabControlPageControlsControlXml, strTabPageTabArea, strControlSectionName, "", strOleTabPageTypeName, lngTabPageIndex)
                    Next
                    ' Page 0 is reactivated so the tab control is left on its first page after
                    ' every page has been visited.
                    mobjFormProcessor.TabPageActivate(rfrmActual, TheControl, 0)
            End Select

            ' Tab controls keep the seed text left by the last page in the loop, so their
            ' Description is that of the last page, or empty when there are no pages.
            If strControlTypeName <> "SSTab" And strControlTypeName <> "TabControl" Then
                strControlSeedText = mobjFormProcessor.ControlSeedTextGet(rfrmActual, TheControl)
            End If 'its a sstab

            ' For a tab control these calls replace the last page's indexes and rectangle with the
            ' tab control's own values before its element is written.
            mobjFormProcessor.GetControlIndexes(TheControl, lngTabIndex, lngControlIndex)
            mobjFormProcessor.GetControlRectangleInTwips(TheComp, TheControl, lngControlLeft, lngControlTop, lngControlWidth, lngControlHeight)

            strControlSectionName = mobjFormProcessor.ControlSectionName(TheControl)

            strParentControlName = mobjFormProcessor.GetLabelControlParentName(TheControl)

            ' TabPageIndex -1 leaves that attribute out. For a tab control, enabled is True when
            ' it has at least one page, so its pages appear inside its Controls block.
            strRetXml = ControlXML(lngLevel, strControlTypeName, strControlName, strControlCaption, lngControlLeft, lngControlTop, lngControlWidth, lngControlHeight, lngTabIndex, lngControlIndex, strControlSeedText, enabled, strControlsXml, "", strControlSectionName, strParentControlName, strClassName, -1)

        Catch ex As Exception

            ' Logged, not rethrown. strRetXml is filled only by the line above, so a failure
            ' anywhere earlier returns an empty string, for which the caller still appends line
            ' breaks.
            Call SEHErrorHandle(ex, "", "createFileControl", mcstrModuleName)

        End Try

        createFileControl = strRetXml

ExitProc:

    End Function

    ''' <summary>
    ''' Returns the opening root tag with its attributes and a trailing line break, left open for
    ''' FormEndXml to close. Only the caption goes through ReplaceSpecialChars; the name, prefix and
    ''' class name are written as given. Example: tag Form, name frmMain and size 4800 by 3600 give
    ''' an opening tag with Name = "frmMain" and WindowSize = "4800, 3600".
    ''' </summary>
    Private Function FormStartXml(ByVal vstrTag As String, ByVal vstrCompNamePrefix As String, ByVal vstrFormName As String, ByVal vstrFormCaption As String, ByVal vlngWidth As Integer, ByVal vlngHeight As Integer, ByVal vlngBorderStyle As Integer, ByVal vstrSourceProjectTypeName As String, ByVal vlngFormClientAreaOffsetX As Integer, ByVal vlngFormClientAreaOffsetY As Integer, ByVal vstrOriginalCompTypeName As String, ByVal vlngHwnd As Integer, ByVal vstrSourceProjectName As String) As String
        Dim strRetXml As String

        strRetXml = "<" & vstrTag & " Name = """ & vstrFormName & """ Text = """ & ReplaceSpecialChars(vstrFormCaption) & """ Caption = """ & ReplaceSpecialChars(vstrFormCaption) & """ WindowSize = """ & vlngWidth & ", " & vlngHeight & """ BorderStyle = """ & vlngBorderStyle & """ FormNamePrefix = """ & vstrCompNamePrefix & """ ClientAreaOffset = """ & vlngFormClientAreaOffsetX & ", " & vlngFormClientAreaOffsetY & """ OriginalClassName = """ & vstrOriginalCompTypeName & """ "
        ' The source project type, the source project name and the HWND are optional and are
        ' omitted when empty or zero.
        If Len(vstrSourceProjectTypeName) > 0 Then
            strRetXml = strRetXml & "SourceProjectType = """ & vstrSourceProjectTypeName & """ "
        End If
        If Len(vstrSourceProjectName) > 0 Then
            strRetXml = strRetXml & "SourceProjectName = """ & vstrSourceProjectName & """ "
        End If

        If vlngHwnd <> 0 Then
            strRetXml = strRetXml & "HWND = """ & CStr(vlngHwnd) & """ "
        End If
        strRetXml = strRetXml & ">" & vbCrLf

        FormStartXml = strRetXml

    End Function

	''' <summary>
	''' Must be given the same tag that was passed to FormStartXml, so that the root element is
	''' closed by a matching tag.
	''' </summary>
	Private Function FormEndXml(ByVal vstrTag As String) As String
		Dim strRetXml As String
		
		strRetXml = "</" & vstrTag & ">"
		
		FormEndXml = strRetXml
		
	End Function
	
	
	''' <summary>
	''' Writes one control element indented two spaces per level, so level 2 gets four spaces. The
	''' numeric attributes use different cutoffs: TabIndex is kept at 0 and omitted only below 0,
	''' Index is omitted at 0 or below, Level is omitted at 0, and TabPageIndex is omitted below 0.
	''' </summary>
	Private Function ControlXML(ByVal vlngLevel As Integer, ByVal vstrControlType As String, ByVal vstrControlName As String, ByVal vstrControlCaption As String, ByVal vlngLeft As Integer, ByVal vlngTop As Integer, ByVal vlngWidth As Integer, ByVal vlngHeight As Integer, ByVal vlngTabIndex As Integer, ByVal vlngIndex As Integer, ByVal vstrDescription As String, ByVal vfHasControls As Boolean, ByVal vstrControlsXml As String, ByVal vstrTabPageTabArea As String, ByVal vstrSectionName As String, ByVal vstrParentControlName As String, ByVal vstrOriginalControlTypeName As String, ByVal vlngTabPageIndex As Integer) As String
		
		Dim x As Integer
		Dim strLine As String
		Dim strReportTab As String
		
		
		strReportTab = New String(" "c, vlngLevel * 2)
		strLine = strReportTab & "<" & vstrControlType & " Name = """ & vstrControlName & """ Text = """ & ReplaceSpecialChars(vstrControlCaption) & """ Caption = """ & ReplaceSpecialChars(vstrControlCaption) & """ Location = """ & vlngLeft & ", " & vlngTop & """ Size = """ & vlngWidth & ", " & vlngHeight & """ "
		
		If Len(vstrTabPageTabArea) > 0 Then
			strLine = strLine & "TabPageTab = """ & vstrTabPageTabArea & """ "
		End If
		
		
		If vlngTabIndex > -1 Then
			strLine = strLine & "TabIndex = """ & vlngTabIndex & """ "
		End If
		If vlngIndex > 0 Then
			strLine = strLine & "Index = """ & vlngIndex & """ "
		End If
		If Len(vstrDescription) > 0 Then
			strLine = strLine & "Description = """ & ReplaceSpecialChars(vstrDescription) & """ "
		End If
		If Len(vstrSectionName) > 0 Then
			strLine = strLine & "SectionName = """ & vstrSectionName & """ "
		End If
		If Len(vstrParentControlName) > 0 Then
			strLine = strLine & "ParentControlName = """ & vstrParentControlName & """ "
		End If
		If Len(vstrOriginalControlTypeName) > 0 Then
			strLine = strLine & "OriginalClassName = """ & vstrOriginalControlTypeName & """ "
		End If
		
		If vlngLevel > 0 Then
			strLine = strLine & "Level = """ & vlngLevel & """ "
		End If
		
		If vlngTabPageIndex > -1 Then
			strLine = strLine & "TabPageIndex = """ & vlngTabPageIndex & """ "
		End If
		
		' With children the element is opened, wrapped around a Controls block holding
		' vstrControlsXml, and closed with the same tag; without them it is self-closing. An empty
		' child string therefore still yields an empty Controls block whenever the flag is set.
		If vfHasControls Then
			strLine = strLine & ">" & vbCrLf & strReportTab & "<Controls>" & vbCrLf & vstrControlsXml & vbCrLf & strReportTab & "</Controls>" & vbCrLf & strReportTab & "</" & vstrControlType & ">"
		Else
			strLine = strLine & "/>"
		End If
		
		ControlXML = strLine
		
	End Function
End Class
