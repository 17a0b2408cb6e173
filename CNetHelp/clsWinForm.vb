' Wraps one designer item from a Visual Studio project (a Windows Forms form or user control, an
' ASP.NET page or user control, or a WPF XAML file) behind one set of members for name, caption,
' size, controls and property descriptors. The ProjectItem constructor reads the item's subtype,
' opens its designer window through LoadFormDesign, and takes the root component from the window's
' IDesignerHost. For ASP.NET it may reach that host through the HTML window's service provider.
' Most members then branch on mfrm, mctl, mwebFrm, mobjWPFDocument and mwebCtl in that order of
' precedence. WPF items are never loaded as objects: their title, menu items and controls come
' from parsing the XAML file with an XML DOM. Help wiring works on Windows forms only, finding or
' creating a HelpProvider and giving a keyword to the form and to every nested control.
Option Compare Text

Imports System.Windows.Forms
Imports System.Web
Imports Microsoft.Win32
Imports System.IO
Imports EnvDTE
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic


Friend Class clsWinForm
    Implements IDisposable


    Const mcstrModuleName As String = "clsWinForm"


    ''' <summary>
    ''' Supplies the DTE application (App), the full path of the current source project and a
    ''' DoEvents helper, all used by the designer-window code below.
    ''' </summary>
    Private mobjRunningContext As C4_IDEVSNetContext
    ''' <summary>
    ''' The wrapped project item. It is Nothing when the instance is built from an existing form, so
    ''' members that read mcmp (the WPF parsing, ComponentNameWithFileType, Name for WPF) need the
    ''' ProjectItem constructor.
    ''' </summary>
    Private mcmp As EnvDTE.ProjectItem
    ''' <summary>
    ''' Root component when the item is a Windows form; the constructor sets at most one of mfrm,
    ''' mctl, mwebFrm and mwebCtl.
    ''' </summary>
    Private mfrm As System.Windows.Forms.Form = Nothing
    Private mctl As System.Windows.Forms.UserControl = Nothing
    Private mstrProjectItemSubTypeName As String
    ''' <summary>
    ''' Designer window opened by LoadFormDesign. For Windows Forms its Object is the IDesignerHost;
    ''' it is reset to Nothing whenever the window is closed through this class.
    ''' </summary>
    Private mwin As EnvDTE.Window = Nothing
    ''' <summary>
    ''' Property descriptors of the root component, behind PropertiesCount and Properties. It stays
    ''' Nothing for WPF items and for items whose subtype does not qualify, and PropertiesCount
    ''' needs it set.
    ''' </summary>
    Private mpdc As PropertyDescriptorCollection = Nothing
    ''' <summary>
    ''' DesignerWindowDeactivate closes the window only while this is False; LoadFormDesign sets it
    ''' to False.
    ''' </summary>
    Private mfDesignWindowWasOpened As Boolean = False
    ''' <summary>
    ''' Set True once a root component is obtained; IsForm falls back to it when no designer window
    ''' is held.
    ''' </summary>
    Private mfIsForm As Boolean = False
    Private mstrPicFileNamePrefix As String = ""
    Private mstrSourceProjectTypeName As String = ""
    ''' <summary>
    ''' EnvDTE Document of an opened .xaml item. A non-Nothing value is what marks the instance as
    ''' WPF (IsWpf, IsLoaded).
    ''' </summary>
    Private mobjWPFDocument As Object = Nothing
    ''' <summary>
    ''' Cache of menu items parsed from the XAML file, filled on the first FormHasMenu call and
    ''' reused by WPFFormMenuItems.
    ''' </summary>
    Private mobjWPFFormMenuItems As Microsoft.VisualBasic.Collection = Nothing
#Region "for ASP.NET only:"
    Private mwebFrm As System.Web.UI.Page = Nothing
    Private mwebCtl As System.Web.UI.UserControl = Nothing
#End Region

#Region "IsWpf Property (True/False):"
    ReadOnly Property IsWpf() As Boolean
        Get
            Return (Not mobjWPFDocument Is Nothing)
        End Get
    End Property

#End Region
#Region "Form property (allowing access to the .NET form itself):"
    ReadOnly Property Form() As System.Windows.Forms.Form
        Get
            Form = mfrm
        End Get
    End Property
#End Region

#Region "IsLoaded Property (True/False):"
    ReadOnly Property IsLoaded() As Boolean
        Get
            ' False when the subtype test in the constructor failed or when no root component or
            ' host could be obtained.
            Return (Not mfrm Is Nothing) Or (Not mctl Is Nothing) Or (Not mwebFrm Is Nothing) Or (Not mwebCtl Is Nothing) Or (Not mobjWPFDocument Is Nothing)
        End Get
    End Property
#End Region

#Region "Dispose:"
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Dispose of unmanaged resources.

        If disposing Then
            ' Closes the designer window with changes saved before the held objects are dropped.
            ' The close happens only while mfDesignWindowWasOpened is False, and errors inside are
            ' swallowed.
            Me.DesignerWindowDeactivate(vsSaveChanges.vsSaveChangesYes, True)
            If Not Me.mfrm Is Nothing Then
                ' Root components are disposed; the DTE references (mpdc, mwin, mcmp) are only set
                ' to Nothing, not closed.
                mfrm.Dispose()
                mfrm = Nothing
            End If
            If Not Me.mctl Is Nothing Then
                mctl.Dispose()
                mctl = Nothing
            End If
            If Not Me.mwebFrm Is Nothing Then
                mwebFrm.Dispose()
                mwebFrm = Nothing
            End If
            If Not Me.mwebCtl Is Nothing Then
                mwebCtl.Dispose()
                mwebCtl = Nothing
            End If
            If Not Me.mpdc Is Nothing Then
                mpdc = Nothing
            End If
            If Not Me.mwin Is Nothing Then
                mwin = Nothing
            End If
            If Not Me.mcmp Is Nothing Then
                mcmp = Nothing
            End If
            mobjRunningContext = Nothing
        End If
    End Sub
#End Region

#Region "see if window is already open:"
    ''' <summary>
    ''' Returns the first open IDE window whose caption equals vstrCaption and whose project item
    ''' belongs to the current source project, or Nothing. Under Option Compare Text the caption
    ''' match ignores case.
    ''' </summary>
    Private Function DesignerOpenedWindow(ByVal vstrCaption As String, ByRef rapp As DTE) As EnvDTE.Window
        Dim wndwork As EnvDTE.Window

        For Each wndwork In rapp.Windows

        Next

        For Each wndwork In rapp.Windows
            If wndwork.Caption = vstrCaption Then
                ' A caption can repeat across projects in one solution, so the containing
                ' project's full name must also match the current source project.
                If wndwork.ProjectItem.ContainingProject.FullName = Me.mobjRunningContext.CurrentSourceProjectFullPath Then
                    Return wndwork
                End If
            End If
        Next
        Return Nothing
    End Function
#End Region
#Region "retrieve the form design to the screen:"
    Private Sub LoadFormDesign()
        Try

            Dim app As EnvDTE.DTE = Me.mobjRunningContext.App
            Dim winTemp As EnvDTE.Window

            winTemp = Nothing
            ' An ASP.NET page that is already open is saved if dirty and then closed without
            ' saving again, so the Open below starts a fresh designer view. Both sides are
            ' upper-cased, so the type-name test ignores case.
            If Me.mstrSourceProjectTypeName.ToUpper = "ASP.NET".ToUpper Then

                'check if the aspx file is already open:
                Dim bIsOpen As Boolean
                bIsOpen = mcmp.IsOpen(EnvDTE.Constants.vsViewKindAny)
                If bIsOpen = True Then
                    'at least ensure that the file is saved:
                    If mcmp.Saved = False Then
                        mcmp.Save()
                    End If
                    'close:
                    mwin = mcmp.Document.Windows.Item(1)
                    mwin.Close(vsSaveChanges.vsSaveChangesNo)
                End If

            End If

            ' For example, "MainWindow.xaml" takes this branch and keeps the item's Document,
            ' which makes IsWpf True. Every other item only gets its designer window.
            If mcmp.Name.ToLower Like "*.xaml" Then
                mwin = mcmp.Open(EnvDTE.Constants.vsViewKindDesigner)
                mobjWPFDocument = Me.mcmp.Document
            Else
                Me.mwin = Me.mcmp.Open(EnvDTE.Constants.vsViewKindDesigner)
            End If
            myDoevents()
            ' Clearing the flag lets DesignerWindowDeactivate and Dispose close this window later.
            Me.mfDesignWindowWasOpened = False
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "IsForm"
    ''' <summary>
    ''' While a window is held, the answer depends only on whether its Object is an IDesignerHost.
    ''' Without a window, mfIsForm decides, which is True for an instance built from an existing
    ''' form.
    ''' </summary>
    ReadOnly Property IsForm() As Boolean
        Get
            If Not Me.mwin Is Nothing Then
                If Not mwin.Object Is Nothing Then
                    If TypeOf (mwin.Object) Is IDesignerHost Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
            Return Me.mfIsForm
        End Get
    End Property
#End Region

    Private Sub listComponentProperties(ByRef mcmp As EnvDTE.ProjectItem)
        Dim objProp As EnvDTE.Property
        Dim objProps As EnvDTE.Properties = mcmp.Properties

        For Each objProp In objProps
        Next
    End Sub

#Region "get projectitem subtype:"
    ''' <summary>
    ''' Reads the item's "SubType" property. When that is missing or empty, the extension decides:
    ''' ".aspx" gives "Form", ".ascx" gives "UserControl", anything else gives "". For example,
    ''' Default.aspx with no SubType yields "Form".
    ''' </summary>
    Private Function getProjectItemSubType() As String
        Try
            Dim strReturn As String = ""
            ' The inner Try lets a missing SubType property fall through to the extension test
            ' instead of ending in the outer catch with "".
            Try
                strReturn = CStr(mcmp.Properties.Item("SubType").Value).ToString
            Catch Exc As Exception

            End Try
            If strReturn.Length = 0 Then
                Dim strFileExt As String = CStr(mcmp.Properties.Item("Extension").Value).ToString
                If strFileExt = ".aspx" Then
                    strReturn = "Form"
                End If
                If strFileExt = ".ascx" Then
                    strReturn = "UserControl"
                End If
            End If

            Return strReturn
        Catch Exc As Exception
            Return ""
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Loads the designer for a project item and captures its root component, its property
    ''' descriptors and the subtype name. Any failure is passed to the error handler, leaving the
    ''' instance partly filled.
    ''' </summary>
    Public Sub New(ByVal rcmp As EnvDTE.ProjectItem, ByVal robjRunningContext As C4_IDEVSNetContext, ByVal vstrPicFileNamePrefix As String, ByVal vstrSourceProjectTypeName As String)
        'load the form design for a project item:

        Dim strSubType As String
        Try
            mobjRunningContext = robjRunningContext
            mcmp = rcmp
            mstrPicFileNamePrefix = vstrPicFileNamePrefix
            mstrSourceProjectTypeName = vstrSourceProjectTypeName

            ' Get the project item subtype:
            strSubType = getProjectItemSubType()

            '1) open the form in design view including the screen design (FORM, USER CONTROL, HEADER FILE):
            If (strSubType = "Designer" Or strSubType = "Form" Or strSubType = "UserControl" Or getProjectItemFileExt() = ".h") AndAlso mcmp.Name <> "resource.h" Then

                Dim mdes As IDesignerHost = Nothing

                Me.LoadFormDesign()

                ' Outside ASP.NET the host is the designer window's Object itself, and mfIsForm is
                ' set only when that Object exists.
                If vstrSourceProjectTypeName.ToUpper <> "ASP.NET".ToUpper Then
                    'get the form object into mdes by shifting that from the open .Rootcomponent
                    If Not mwin.Object Is Nothing Then
                        mdes = mwin.Object
                        ' A "UserControl" root goes into mctl and every other accepted subtype
                        ' into mfrm. The implicit conversion throws if the root has another type,
                        ' and the catch at the end handles that.
                        If strSubType = "UserControl" Then
                            mctl = mdes.RootComponent
                            mpdc = TypeDescriptor.GetProperties(mctl)
                            Me.mstrProjectItemSubTypeName = strSubType
                        Else
                            mfrm = mdes.RootComponent
                            mpdc = TypeDescriptor.GetProperties(mfrm)
                            Me.mstrProjectItemSubTypeName = strSubType
                        End If
                        mfIsForm = True
                    End If
                Else
                    ' Stores the type name in one exact spelling, since the caller's value was
                    ' matched without regard to case.
                    Me.mstrSourceProjectTypeName = "ASP.NET"

                    If Me.mwin IsNot Nothing Then
                        If Me.mwin.Object IsNot Nothing Then
                            ' Some web designers expose IDesignerHost directly. Otherwise the
                            ' window may be an HTMLWindow whose current tab must be asked for the
                            ' host.
                            If TypeOf (Me.mwin.Object) Is IDesignerHost Then
                                mdes = Me.mwin.Object
                            Else
                                ' When the Object is neither a host nor an HTMLWindow, the
                                ' designer view of the item is requested again.
                                If (Not TypeOf (Me.mwin.Object) Is EnvDTE.HTMLWindow) Then
                                    rcmp.Open(EnvDTE.Constants.vsViewKindDesigner)
                                End If

                                If TypeOf (Me.mwin.Object) Is EnvDTE.HTMLWindow Then
                                    Dim w As EnvDTE.HTMLWindow = Me.mwin.Object
                                    Dim ow As Object
                                    ow = w.CurrentTabObject

                                    Dim lngTimeout As Int32 = 2000
                                    ' The current tab object is cast to the OLE IServiceProvider,
                                    ' and the same GUID serves as both the service id and the
                                    ' requested interface id.
                                    Dim sp As Microsoft.VisualStudio.OLE.Interop.IServiceProvider = ow
                                    Dim iidServiceProvider As Guid = New Guid("7494682a-37a0-11d2-a273-00c04f8ef4ff")
                                    Dim iidReturn As Guid = iidServiceProvider
                                    Dim punkReturn As IntPtr
                                    Dim hr As Integer = sp.QueryService(iidServiceProvider, iidReturn, _
                                    punkReturn)

                                    ' A failing HRESULT is raised as an exception for the catch at
                                    ' the end. A success with a null pointer leaves mdes Nothing.
                                    If (hr <> 0) Then
                                        Marshal.ThrowExceptionForHR(hr)
                                    ElseIf Not (punkReturn.Equals(IntPtr.Zero)) Then
                                        ' Finally releases the reference returned by QueryService
                                        ' whether or not a host is found. The runtime callable
                                        ' wrapper from GetObjectForIUnknown keeps its own
                                        ' reference.
                                        Try
                                            ow = Marshal.GetObjectForIUnknown(punkReturn)
                                            If TypeOf ow Is IDesignerHost Then
                                                mdes = ow
                                            Else

                                                ' Fallback: reads a public instance property named
                                                ' ComponentContainer through reflection and uses it
                                                ' when it is an IDesignerHost. If the property is
                                                ' absent, InvokeMember throws after Finally has run.
                                                Dim componentContainer As Object = ow.GetType().InvokeMember("ComponentContainer", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.GetProperty, Nothing, ow, Nothing)
                                                If TypeOf componentContainer Is IDesignerHost Then
                                                    mdes = componentContainer

                                                End If
                                            End If
                                        Finally
                                            Marshal.Release(punkReturn)
                                        End Try
                                    End If
                                End If

                            End If
                        End If
                        ' Reached whenever the window has an Object, even if no host was found.
                        ' With mdes still Nothing, RootComponent throws into the catch, and
                        ' IsLoaded stays False.
                        If strSubType = "UserControl" Then
                            mwebCtl = mdes.RootComponent
                            mpdc = TypeDescriptor.GetProperties(mwebCtl)
                            Me.mstrProjectItemSubTypeName = strSubType
                        Else
                            mwebFrm = mdes.RootComponent
                            mpdc = TypeDescriptor.GetProperties(mwebFrm)
                            Me.mstrProjectItemSubTypeName = strSubType
                        End If
                        mfIsForm = True
                    End If
                End If

            End If
        Catch ex As Exception
            ' Reports the failure with the method and module names. Fields assigned before the
            ' error keep their values.
            thisErrorHandle.SEHErrorHandle(ex, "", "New", mcstrModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the item's "Extension" property, such as ".h", or "" when it cannot be read.
    ''' </summary>
    Private Function getProjectItemFileExt() As String
        'return projectitems filename extension (eg., .frm):

        Try
            Return CStr(mcmp.Properties.Item("Extension").Value).ToString
        Catch Exc As Exception
            Return ""
        End Try
    End Function

#Region "region Create from an existing open form:"
    ''' <summary>
    ''' Wraps a form that is already in memory. There is no project item or designer window, so
    ''' members using mwin or mcmp either do nothing or throw, while IsForm returns True through
    ''' mfIsForm.
    ''' </summary>
    Public Sub New(ByVal rfrm As System.Windows.Forms.Form, ByVal robjRunningContext As C4_IDEVSNetContext, ByVal vstrPicFileNamePrefix As String)
        Try
            mobjRunningContext = robjRunningContext
            mcmp = Nothing
            mstrPicFileNamePrefix = vstrPicFileNamePrefix
            mfrm = rfrm
            mpdc = TypeDescriptor.GetProperties(mfrm)
            mfIsForm = True
        Catch Exc As Exception

        End Try
    End Sub
#End Region


    ReadOnly Property DesignerWindow() As EnvDTE.Window
        Get
            Return Me.mwin
        End Get
    End Property
    ''' <summary>
    ''' Errors such as having no designer window are swallowed.
    ''' </summary>
    Public Sub DesignerWindowActivate()
        Try
            mwin.Activate()
            Me.mobjRunningContext.myDoevents()

        Catch Exc As Exception

        End Try
    End Sub

    ''' <summary>
    ''' These overloads discard unsaved changes by default.
    ''' </summary>
    Public Sub DesignerWindowDeactivate()
        Me.DesignerWindowDeactivate(vsSaveChanges.vsSaveChangesNo, False)
    End Sub
    Public Sub DesignerWindowDeactivate(ByVal vfForceClosing As Boolean)
        Me.DesignerWindowDeactivate(vsSaveChanges.vsSaveChangesNo, vfForceClosing)
    End Sub

    ''' <summary>
    ''' Closes only when the opened flag is clear and vfForceClosing is True; otherwise the call has
    ''' no effect. Afterwards IsForm falls back to mfIsForm.
    ''' </summary>
    Public Sub DesignerWindowDeactivate(ByVal saveChanges As EnvDTE.vsSaveChanges, ByVal vfForceClosing As Boolean)
        Try

            If Not Me.mfDesignWindowWasOpened Then
                If vfForceClosing Then
                    If Not Me.mwin Is Nothing Then
                        mwin.Close(saveChanges)
                        myDoevents()
                    End If
                    Me.mwin = Nothing
                End If

            End If

        Catch Exc As Exception

        End Try
    End Sub
    ReadOnly Property DesignerWindowCaption() As String
        Get
            ' Not guarded: this throws when no designer window is held.
            DesignerWindowCaption = mwin.Caption
        End Get
    End Property


#Region "forcibly close the designer window"
    Public Sub DesignerWindowClose()
        DesignerWindowClose(vsSaveChanges.vsSaveChangesNo)
    End Sub
    ''' <summary>
    ''' Unlike DesignerWindowDeactivate, this closes regardless of mfDesignWindowWasOpened and needs
    ''' no force flag.
    ''' </summary>
    Public Sub DesignerWindowClose(ByVal saveChanges As EnvDTE.vsSaveChanges)
        Try
            If Not Me.mwin Is Nothing Then
                mwin.Close(saveChanges)
                myDoevents()
                Me.mwin = Nothing
            End If
        Catch Exc As Exception

        End Try
    End Sub
#End Region


#Region "get the amount of form Properties under the object model:"
    ReadOnly Property PropertiesCount As Integer
        Get
            Return Me.mpdc.Count
        End Get
    End Property
#End Region
#Region "Property retrieval:"

    ''' <summary>
    ''' The index goes to PropertyDescriptorCollection.Item, so it may be a position or a property
    ''' name. Only a Windows form or user control yields a wrapper. Web items and WPF items give
    ''' Nothing, and so do swallowed errors.
    ''' </summary>
    Default ReadOnly Property Properties(ByVal vstrPrpIndex As Object) As clsWinFormProperty
        Get
            Try
                If Not (Me.mfrm Is Nothing) Then
                    Return New clsWinFormProperty(mfrm, Me.mpdc.Item(vstrPrpIndex))
                ElseIf Not (Me.mctl Is Nothing) Then
                    Return New clsWinFormProperty(mctl, Me.mpdc.Item(vstrPrpIndex))
                ElseIf Not (Me.mwebFrm Is Nothing) Then
                    Return Nothing
                ElseIf Not (Me.mobjWPFDocument Is Nothing) Then
                    Return Nothing
                End If
            Catch Exc As Exception

            End Try
            Return Nothing
        End Get
    End Property
#End Region

#Region "listFormProperties"
    ''' <summary>
    ''' Walks the descriptors by position, then reads each value again by property name, discarding
    ''' the values. Properties returns Nothing for non-Windows items.
    ''' </summary>
    Public Sub ListFormProperties()
        Dim n As Integer = 1
        Dim strProp As String
        Dim strVal As String

        For n = 0 To Me.PropertiesCount - 1
            strProp = Me.Properties(n).Name
            Try
                strVal = Me.Properties(strProp).Value.ToString
            Catch Exc As Exception

            End Try
        Next
    End Sub
#End Region

#Region "controls of form retrieval:"
    ReadOnly Property ComponentNameWithFileType() As String
        Get
            Return Me.mcmp.Name
        End Get
    End Property
    ''' <summary>
    ''' Precedence is Windows form, user control, web page, WPF, then web user control. Web items
    ''' use their designer site name, and WPF uses the file name (e.g. "MainWindow.xaml"). Under On
    ''' Error Resume Next a failing branch yields Nothing. SetControlsHelp uses this name in help
    ''' keywords.
    ''' </summary>
    ReadOnly Property Name() As String
        Get
            On Error Resume Next
            If Not (Me.mfrm Is Nothing) Then
                Return mfrm.Name
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Name
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return mwebFrm.Site.Name
            ElseIf Not (Me.mobjWPFDocument Is Nothing) Then
                Return Me.mcmp.Name
            Else
                Return Me.mwebCtl.Site.Name
            End If
        End Get
    End Property
    ReadOnly Property Caption() As String
        Get
            On Error Resume Next
            Dim strCaption As String = ""
            ' A form with an empty Text falls back to its Name: Text "" and Name "Form1" give
            ' "Form1". WPF returns the root Title attribute of the XAML file, or Nothing when it
            ' is absent.
            If Not (Me.mfrm Is Nothing) Then
                strCaption = mfrm.Text
                If strCaption.Length = 0 Then
                    strCaption = mfrm.Name
                End If
                Return strCaption
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Name
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return mwebFrm.Site.Name
            ElseIf Not (Me.mobjWPFDocument Is Nothing) Then
                Return Me.WPFFormTitle
            Else
                Return Me.mwebCtl.Site.Name
            End If


        End Get
    End Property
    ''' <summary>
    ''' Top, Left, Width and Height come from the Windows form or user control. Every other item
    ''' kind reports 0.
    ''' </summary>
    ReadOnly Property Top() As Integer
        Get
            If Not (Me.mfrm Is Nothing) Then
                Return mfrm.Top
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Top
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return 0
            Else
                Return 0
            End If
        End Get
    End Property
    ReadOnly Property Left() As Integer
        Get
            If Not (Me.mfrm Is Nothing) Then
                Return mfrm.Left
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Left
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return 0
            Else
                Return 0
            End If
        End Get
    End Property
    ReadOnly Property Width() As Integer
        Get
            If Not (Me.mfrm Is Nothing) Then
                Return mfrm.Width
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Width
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return 0
            Else
                Return 0
            End If
        End Get
    End Property
    ReadOnly Property Height() As Integer
        Get
            If Not (Me.mfrm Is Nothing) Then
                Return mfrm.Height
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Height
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return 0
            Else
                Return 0
            End If
        End Get
    End Property

    ReadOnly Property Handle() As IntPtr
        Get
            If Not (Me.mfrm Is Nothing) Then
                ' Reading Handle makes Windows Forms create the window handle if none exists yet.
                Return mfrm.Handle
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Handle
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return IntPtr.Zero
            Else
                Return IntPtr.Zero
            End If
        End Get
    End Property

    ReadOnly Property Type() As Long
        Get
            Return 2
        End Get
    End Property

    Property HelpContextId() As Long
        Get
            Return 0
        End Get
        Set(ByVal Value As Long)
        End Set
    End Property

    ReadOnly Property ScaleMode() As Integer
        Get
            Return 1
        End Get
    End Property


    'screen - access to the elements on the pages - to add help to them
    ReadOnly Property Controls() As Object
        Get
            ' The returned type depends on the item: a Windows Forms or web ControlCollection, or
            ' for WPF a Collection of CControl rebuilt by parsing the XAML file on every call.
            If Not (Me.mfrm Is Nothing) Then
                Return mfrm.Controls
            ElseIf Not (Me.mctl Is Nothing) Then
                Return mctl.Controls
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                Return mwebFrm.Controls
            ElseIf Not (Me.mobjWPFDocument Is Nothing) Then
                Return Me.WPFFormControls
            Else
                Return mwebCtl.Controls
            End If
        End Get
    End Property
    ''' <summary>
    ''' Depth-first search for a control by name, starting from rctl or, when rctl is Nothing, from
    ''' the root object. It returns the first match in pre-order, or Nothing. Names compare without
    ''' regard to case under Option Compare Text.
    ''' </summary>
    Function GetControlByName(ByRef rctl As Object, ByVal controlName As String) As Object
        Dim retval As Object = Nothing
        Dim thisContainer As Object
        If rctl Is Nothing Then
            'No container was specified. Therefore, use the form or user control
            If Not (Me.mfrm Is Nothing) Then
                thisContainer = Me.mfrm
            ElseIf Not (Me.mctl Is Nothing) Then
                thisContainer = Me.mctl
            ElseIf Not (Me.mwebFrm Is Nothing) Then
                thisContainer = CType(Me.mwebFrm, System.Web.UI.Page)
            Else
                thisContainer = Me.mwebCtl
            End If
        Else
            'A container was specified
            thisContainer = rctl
        End If
        For Each currentControl As Control In thisContainer.Controls
            If currentControl.Name = controlName Then
                retval = currentControl
                Exit For
            End If
            ' Children are searched before later siblings. For example, with Panel1 holding
            ' Button1 followed by Button2 at the top, "button1" is found inside Panel1 before
            ' Button2 is checked.
            If (currentControl.Controls.Count > 0) Then
                retval = GetControlByName(currentControl, controlName)
                If Not retval Is Nothing Then
                    Exit For
                End If
            End If
        Next
        If rctl Is Nothing Then
            Return retval
        Else
            Return retval
        End If
    End Function
#End Region

#Region "get form borderstyle (eg., none)"
    ReadOnly Property BorderStyle() As Integer
        Get
            If Not (Me.mfrm Is Nothing) Then
                ' Maps FormBorderStyle to an integer. Sizable gives 2, FixedSingle and Fixed3D
                ' both give 1, and None, unlisted values and non-forms give 0.
                Select Case mfrm.FormBorderStyle
                    Case System.Windows.Forms.FormBorderStyle.None
                        Return 0
                    Case System.Windows.Forms.FormBorderStyle.FixedSingle
                        Return 1
                    Case System.Windows.Forms.FormBorderStyle.Sizable
                        Return 2
                    Case System.Windows.Forms.FormBorderStyle.FixedDialog
                        Return 3
                    Case System.Windows.Forms.FormBorderStyle.FixedToolWindow
                        Return 4
                    Case System.Windows.Forms.FormBorderStyle.SizableToolWindow
                        Return 5
                    Case System.Windows.Forms.FormBorderStyle.Fixed3D
                        Return 1
                    Case Else
                        'DO NOTHING
                End Select
            End If
            Return 0
        End Get
    End Property
#End Region

#Region "get the form picture prefix"
    Private Function getPicFileNamePrefix() As String
        ' A prefix of "Main" returns "Main_"; an empty prefix adds nothing.
        If Me.mstrPicFileNamePrefix.Length = 0 Then
            Return ""
        Else
            Return Me.mstrPicFileNamePrefix & "_"
        End If
    End Function
#End Region

#Region "get file extension by image file type:"
    Private Function getFileExtByImageType(ByVal format As ImageFormat) As String
        Dim strReturn As String

        ' Is compares references, so only the ImageFormat.Jpeg object itself maps to ".jpg". Every
        ' other ImageFormat object, including a separately constructed one, maps to ".bmp".
        If format Is ImageFormat.Jpeg Then
            strReturn = ".jpg"
        Else
            strReturn = ".bmp"
        End If
        Return strReturn
    End Function

#End Region


#Region "allowed UI object types"
    Private Enum AllowedUIObjectType
        Form = 2
    End Enum



#End Region

#Region "static help interface definition: see also the same definition at the clsASPNetForm.vb:"

    'Get the existing HelpProvider object that was added at design time, or return Nothing:
    ReadOnly Property HelpProvider() As HelpProvider
        Get
            ' Looks among the components of the form's container for a HelpProvider sited as
            ' "CNetHelpProvider" (case-insensitive), so other providers on the form are ignored.
            ' It returns Nothing for non-forms, when none matches, or when the lookup throws (e.g.
            ' no container).
            Try
                If Not (Me.mfrm Is Nothing) Then
                    If mfrm.Container.Components.Count > 0 Then
                        For Each cmp As IComponent In mfrm.Container.Components
                            If TypeOf (cmp) Is HelpProvider Then
                                'AND IT HAS THE NON-COMMON NAME:
                                If cmp.Site.Name = "CNetHelpProvider" Then
                                    Return cmp
                                End If
                            End If
                        Next
                    End If
                End If
            Catch Exc As Exception
                'DO NOTHING
            End Try
            Return Nothing
        End Get
    End Property
    'Add a HelpProvider object at design time if one does not already exist:
    Function AddHelpProvider() As HelpProvider
        ' Reuses a matching provider, or asks the designer host to create one under the name that
        ' HelpProvider searches for. This needs the designer window from the ProjectItem
        ' constructor; otherwise the error is swallowed and Nothing is returned.
        If Me.mfrm Is Nothing Then
            Return Nothing
        Else
            Try
                Dim thisProvider As HelpProvider = Nothing
                thisProvider = HelpProvider

                If thisProvider Is Nothing Then
                    Dim oDesignHost As IDesignerHost = mwin.Object
                    thisProvider = oDesignHost.CreateComponent(GetType(System.Windows.Forms.HelpProvider), "CNetHelpProvider")
                End If

                Return thisProvider
            Catch Exc As Exception
                'DO NOTHING
            End Try
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Gives each non-ignored control in ctls a help keyword of the form file#FormName_ControlName
    ''' and recurses into child collections. Name is this wrapper's root name, so nested controls
    ''' share that prefix.
    ''' </summary>
    Private Sub SetControlsHelp(ByVal hlp As HelpProvider, ByVal strFileNameHtm As String, ByRef ctls As Control.ControlCollection, Optional ByRef rctlParent As Object = Nothing)
        If Me.mfrm Is Nothing Then
        Else
            Dim ctl As Control
            Dim strXref As String
            Dim intX As Long

            Try

                'LOOP FOR THE FORMS CONTROLS:
                intX = 0

                ' intX counts every control in this collection, ignored ones included, so it
                ' equals the control's position. A TabPage "tabGeneral" at position 2 on Form1
                ' gets "file#Form1_tabGeneral_2".
                For Each ctl In ctls
                    If Not IsIgnoredControlType(ClassName(ctl)) Then

                        ' This per-control Try stops one failure from ending the loop for the
                        ' remaining siblings.
                        Try

                            If Not TypeOf ctl Is TabPage Then
                                strXref = strFileNameHtm & "#" & Name & "_" & ctl.Name
                            Else
                                strXref = strFileNameHtm & "#" & Name & "_" & ctl.Name & "_" & intX.ToString
                            End If

                            hlp.SetHelpKeyword(ctl, strXref)
                            hlp.SetShowHelp(ctl, True)
                            hlp.SetHelpNavigator(ctl, HelpNavigator.Topic)

                        Catch Exc As Exception

                        End Try

                    End If  'not IsIgnoredControlType()


                    ' Children are visited even when the parent's type is ignored.
                    If ctl.Controls.Count > 0 Then
                        SetControlsHelp(hlp, strFileNameHtm, ctl.Controls, ctl)
                    End If

                    intX = intX + 1
                Next
            Catch Exc As Exception
            End Try

        End If
    End Sub
    'Set the help for the form itself and all its controls:
    Private Sub SetHelp()
        If Me.mfrm Is Nothing Then
        Else
            Dim hlp As HelpProvider
            Try
                ' For a form named "Form1" in project "MyProj", this gives "Form1.htm" and then
                ' the keyword "MyProj_Form_Form1.htm". That keyword becomes the file part of every
                ' control keyword.
                Dim strFileNameHtm As String = Name & ".htm"

                Dim strXref As String
                Dim strProjName As String

                hlp = HelpProvider
                ' Without a matching provider nothing is set, which is why
                ' SetHelpForFormAndItsControls creates one first.
                If Not hlp Is Nothing Then
                    'at least this window has to have help:
                    hlp.SetShowHelp(mfrm, True)

                    strProjName = CHelpGenClientAgent.IDEContext.CurrentSourceProjectName
                    strXref = strProjName & "_Form_" & strFileNameHtm

                    ' The provider's HelpNamespace points at the generated help file, so every
                    ' keyword set below resolves within that file.
                    hlp.HelpNamespace = CHelpGenClientAgent.GeneratedHelpFileName
                    hlp.SetHelpNavigator(mfrm, HelpNavigator.Topic)
                    hlp.SetHelpKeyword(mfrm, strXref)
                    If mfrm.Controls.Count > 0 Then
                        SetControlsHelp(hlp, strXref, mfrm.Controls)
                    End If
                End If

            Catch Exc As Exception
            End Try
        End If
    End Sub
    'Set the help for the form itself and all its controls:
    Public Sub SetHelpForFormAndItsControls()
        Try
            If Not Me.mfrm Is Nothing Then
                ' AddHelpProvider's return value is not used. SetHelp finds the new provider again
                ' through the HelpProvider lookup by site name.
                With Me 'form is loaded
                    If .HelpProvider Is Nothing Then
                        .AddHelpProvider()
                    End If
                    .SetHelp()
                End With
            End If
        Catch Exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A Windows form is activated directly, while a web page brings its designer window forward.
    ''' Other item kinds are left alone.
    ''' </summary>
    Friend Sub SetFocus()
        Try
            If Not Me.mfrm Is Nothing Then
                Me.mfrm.Activate()
            ElseIf Not Me.mwebFrm Is Nothing Then
                mwin.Activate()
                Exit Sub
            End If
        Catch Exc As Exception

        End Try
    End Sub

#End Region
#Region "WPF form"


    ReadOnly Property FormHasMenu() As Boolean
        Get
            ' Only WPF items can report a menu. The items are parsed once, then the cached
            ' collection is used.
            Dim blnMenu As Boolean = False
            'here must it be checked that what type of form this is:
            If Me.IsWpf Then
                If Me.mobjWPFFormMenuItems Is Nothing Then
                    'get the menuitems:
                    Me.mobjWPFFormMenuItems = WPFFormMenuItems()

                End If
                If Me.mobjWPFFormMenuItems.Count = 0 Then
                    blnMenu = False
                Else
                    blnMenu = True
                End If
            End If
            Return blnMenu
        End Get
    End Property
    ''' <summary>
    ''' Loads the XAML file synchronously into an MSXML DOM without resolving externals, and
    ''' collects every MenuItem element under each Menu element. Any error is swallowed, leaving the
    ''' collection empty or partial.
    ''' </summary>
    Private Function WPFFormMenuItems() As Collection
        'return all menu items of the form
        If Not Me.mobjWPFFormMenuItems Is Nothing Then
            Return Me.mobjWPFFormMenuItems
        End If
        Dim objMenuItems As New Collection
        Dim objMenuItemObject As Object
        Dim objMenu As Object
        Dim objMenuItemNode As Object
        Dim objNode As Object
        Dim objXMLDoc As Object
        Dim strFullName As String = Nothing
        Dim objMenuItem As CMenuItem
        Dim strHeader As String = Nothing
        Dim strName As String = Nothing


        Try
            strFullName = CStr(mcmp.Properties.Item("FullPath").Value).ToString
            objXMLDoc = CreateObject("Microsoft.XMLDOM")
            With objXMLDoc
                .async = False
                .resolveExternals = False
                .Load(strFullName)
            End With
            objMenu = objXMLDoc.getElementsByTagName("Menu")
            For Each objMenuItemObject In objMenu
                objMenuItemNode = objMenuItemObject.getElementsByTagName("MenuItem")
                ' For Each reads the node list once at the start, so using the same variable as
                ' the loop variable does not disturb the iteration.
                For Each objMenuItemNode In objMenuItemNode
                    strHeader = Nothing
                    strName = Nothing
                    For Each objNode In objMenuItemNode.Attributes
                        ' Attribute names match regardless of case, so "header" is accepted as
                        ' well as "Header".
                        If VB.StrComp(objNode.nodeName, "Header", VB.CompareMethod.Text) = 0 Then
                            strHeader = objNode.nodeValue
                        End If
                        If StrComp(objNode.nodeName, "Name", CompareMethod.Text) = 0 Then
                            strName = objNode.nodeValue
                        End If
                    Next
                    ' The header falls back from the Header attribute to the text of a
                    ' MenuItem.Header child, then to the Name attribute. Len of Nothing is 0, so
                    ' unset values count as empty.
                    If Len(strHeader) = 0 AndAlso objMenuItemNode.getElementsByTagName("MenuItem.Header").Length > 0 Then
                        strHeader = objMenuItemNode.getElementsByTagName("MenuItem.Header")(0).Text
                    End If
                    If Len(strHeader) = 0 Then
                        strHeader = strName
                    End If

                    ' An item with neither a header nor a name is skipped.
                    If Len(strHeader) <> 0 Then
                        objMenuItem = New CMenuItem
                        objMenuItem.Name = strName
                        objMenuItem.Header = strHeader
                        objMenuItems.Add(objMenuItem)
                    End If
                Next
            Next
        Catch exc As Exception
        End Try
        Return objMenuItems
    End Function
    ''' <summary>
    ''' Builds one MenuEntry line per WPF menu item, with the header passed through
    ''' ReplaceSpecialChars and the name left as is. strReturn starts as Nothing, so it returns
    ''' Nothing when there are no items.
    ''' </summary>
    Public Function MenuXML() As String
        Dim objMenuItems As Microsoft.VisualBasic.Collection
        Dim objMenuItem As CMenuItem

        Dim strReturn As String = Nothing
        Dim strHeader As String
        Dim strName As String
        objMenuItems = Me.WPFFormMenuItems()
        For Each objMenuItem In objMenuItems
            strHeader = objMenuItem.Header
            strName = objMenuItem.Name

            strReturn += "<MenuEntry "
            strReturn += "    Name = """ & strName & """ "
            strReturn += "    Caption = """ & ReplaceSpecialChars(strHeader) & """ "
            strReturn += "/>" + vbNewLine

        Next
        Return strReturn
    End Function
    Private Function WPFFormTitle() As String
        Dim objXML As Object
        Dim strFullPath As String
        Dim objNode As Object
        Dim strReturn As String = Nothing

        ' Re-reads the XAML file on each call and returns the root element's Title attribute
        ' value, or Nothing when it is absent.
        strFullPath = CStr(mcmp.Properties.Item("FullPath").Value).ToString
        objXML = CreateObject("Microsoft.XMLDOM")
        With objXML
            .async = False
            .resolveExternals = False
            .Load(strFullPath)
        End With
        If objXML.documentElement.Attributes.Length > 0 Then
            For Each objNode In objXML.documentElement.Attributes
                If objNode.nodeName = "Title" Then
                    strReturn = objNode.nodeValue
                    Exit For
                End If
            Next
        End If
        Return strReturn
    End Function
    Private Function WPFFormControls() As Object
        Dim objControls As New Collection
        Dim objXML As Object
        Dim strFullPath As String
        strFullPath = CStr(mcmp.Properties.Item("FullPath").Value).ToString
        objXML = CreateObject("Microsoft.XMLDOM")
        With objXML
            .async = False
            .resolveExternals = False
            .Load(strFullPath)
        End With
        ' Resetting the counter makes tab numbering start at 1 on every call.
        Me.mintTabIndex = 0
        ' When the file fails to parse, the reason is shown in a message box and an empty
        ' collection is returned.
        If objXML.ParseError.errorCode = 0 Then
            Me.Parse(objXML.documentElement, objControls)
        Else
            MsgBox(objXML.ParseError.reason)
        End If
        Return objControls

    End Function
    ''' <summary>
    ''' Running counter shared by AddControl across one whole traversal, so controls are numbered 1,
    ''' 2, 3 in document order.
    ''' </summary>
    Private mintTabIndex As Integer
    ''' <summary>
    ''' Walks the child nodes. Layout panels such as Grid are passed through with the same parent
    ''' and collections, so their children attach to the enclosing control. Listed control types
    ''' become CControl objects, text nodes set the parent's Text, and every other element's subtree
    ''' is skipped.
    ''' </summary>
    Private Sub Parse(ByRef robjNode As Object, ByVal rcolAllControls As Microsoft.VisualBasic.Collection, Optional ByVal rcolControls As Microsoft.VisualBasic.Collection = Nothing, Optional ByVal robjParentControl As Object = Nothing)
        'parse the object name, type, etc:

        Dim blnAdd As Boolean
        Dim objNode As Object
        Dim strBaseType As String
        ' Leaf nodes end the recursion here.
        If robjNode.hasChildNodes = False Then
            Exit Sub
        End If
        If robjNode.childNodes.Length = 0 Then
            Exit Sub
        End If
        For Each objNode In robjNode.childNodes
            blnAdd = False
            If objNode.NodeType = 1 Then
                strBaseType = objNode.basename
                ' The ";" delimiters force whole-name matches: "Grid" matches ";Grid;", but
                ' "GridSplitter" matches neither list and is ignored.
                If InStr(1, ";Grid;Canvas;DockPanel;StackPanel;VirtualizingStackPanel;WrapPanel;", ";" & strBaseType & ";", CompareMethod.Text) > 0 Then
                    Me.Parse(objNode, rcolAllControls, rcolControls, robjParentControl)
                ElseIf InStr(1, ";Button;TextBox;CheckBox;ComboBox;ListBox;RadioButton;TabControl;TabItem;RichTextBox;ListView;TreeView;GroupBox;Frame;", ";" & strBaseType & ";", CompareMethod.Text) > 0 Then
                    Me.AddControl(objNode, rcolAllControls, rcolControls, robjParentControl)
                End If
            ElseIf objNode.NodeType = 3 Then
                If Not robjParentControl Is Nothing Then
                    robjParentControl.Text = objNode.nodeTypedValue
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Creates a CControl from an element, with its type name, next tab index and attributes as
    ''' properties, then parses its children into its own Controls collection. A failing attribute
    ''' is skipped.
    ''' </summary>
    Private Sub AddControl(ByRef robjNode As Object, ByVal rcolAllControls As Microsoft.VisualBasic.Collection, ByVal rcolControls As Microsoft.VisualBasic.Collection, Optional ByVal robjParentControl As Object = Nothing)
        'WPF Control is being added:
        '  - add the paramters:
        '  - add the properties:
        Dim objControl As New CControl
        objControl.TypeName = robjNode.basename
        Dim objAttribute As Object
        ' The tab index is assigned before the children are parsed. In Grid > GroupBox > Button,
        ' GroupBox gets 1 and Button gets 2.
        Me.mintTabIndex = Me.mintTabIndex + 1
        objControl.TabIndex = Me.mintTabIndex
        If robjNode.Attributes.Length > 0 Then
            For Each objAttribute In robjNode.Attributes
                Try
                    objControl.PropertyAdd(objAttribute.nodeName, objAttribute.nodeValue)
                Catch exc As Exception
                End Try

            Next
        End If
        Dim objCtrls As New Microsoft.VisualBasic.Collection
        objControl.Parent = robjParentControl
        Me.Parse(robjNode, rcolAllControls, objCtrls, objControl)
        ' The control is added to the flat list after its descendants, so in the example above
        ' rcolAllControls holds Button before GroupBox.
        rcolAllControls.Add(objControl)
        objControl.Controls = objCtrls
        ' rcolControls is passed ByVal, so a collection created here is not seen by the caller.
        ' Top-level controls, which arrive with Nothing, therefore appear only in the flat list.
        If rcolControls Is Nothing Then
            rcolControls = New Microsoft.VisualBasic.Collection
        End If
        rcolControls.Add(objControl)
    End Sub
#End Region
End Class
