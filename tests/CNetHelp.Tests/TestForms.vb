Imports System.Drawing
Imports System.Windows.Forms

''' <summary>A form of the tests' own: a tab control with two pages, a group box, a grid and a menu.</summary>
Public Class dlgSample
    Inherits Form

    ''' <summary>
    ''' tabMain starts at y 30, below the menu strip, and grdItems and btnOK follow beneath it;
    ''' btnOK ends at 305 by 303, inside the 320 by 310 client area set in the constructor.
    ''' </summary>
    Friend WithEvents tabMain As New TabControl With {.Name = "tabMain", .Location = New Point(8, 30), .Size = New Size(300, 150), .TabIndex = 0}
    Friend WithEvents pgOne As New TabPage With {.Name = "pgOne", .Text = "One"}
    Friend WithEvents pgTwo As New TabPage With {.Name = "pgTwo", .Text = "Two"}
    Friend WithEvents txtName As New TextBox With {.Name = "txtName", .Location = New Point(10, 10), .Size = New Size(100, 20), .TabIndex = 0}
    ''' <summary>
    ''' The caption carries &lt;, &amp;, &gt; and double quotes, characters that any XML or HTML
    ''' written from it has to escape.
    ''' </summary>
    Friend WithEvents grpSize As New GroupBox With {.Name = "grpSize", .Text = "Size <&> ""quoted""", .Location = New Point(10, 10), .Size = New Size(120, 80), .TabIndex = 0}
    Friend WithEvents optSmall As New RadioButton With {.Name = "optSmall", .Text = "Small", .Location = New Point(5, 20), .Size = New Size(80, 20), .TabIndex = 0}
    Friend WithEvents grdItems As New DataGridView With {.Name = "grdItems", .Location = New Point(8, 190), .Size = New Size(300, 80), .TabIndex = 1}
    Friend WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "OK", .Location = New Point(230, 280), .Size = New Size(75, 23), .TabIndex = 2}
    Friend WithEvents mnuMain As New MenuStrip With {.Name = "mnuMain"}

    Public Sub New()
        ' The tests expect this Name, dlgSample, back from the add-in's XML and from its lookup by
        ' window handle.
        Name = "dlgSample"
        Text = "Sample"
        ClientSize = New Size(320, 310)
        ' txtName goes on the first page and optSmall in grpSize on the second, the tree the
        ' runtime tests search.
        pgOne.Controls.Add(txtName)
        grpSize.Controls.Add(optSmall)
        pgTwo.Controls.Add(grpSize)
        ' Pages are added in this order, so pgOne is index 0 and pgTwo index 1.
        tabMain.TabPages.AddRange({pgOne, pgTwo})
        grdItems.Columns.Add("colItem", "Item")
        grdItems.Columns.Add("colQuantity", "Quantity")
        ' mnuFile and its Open item are locals, reachable only through mnuMain's items.
        Dim mnuFile As New ToolStripMenuItem("&File") With {.Name = "mnuFile"}
        mnuFile.DropDownItems.Add(New ToolStripMenuItem("&Open") With {.Name = "mnuFileOpen"})
        mnuMain.Items.Add(mnuFile)
        Controls.AddRange({tabMain, grdItems, btnOK, mnuMain})
        ' MainMenuStrip marks mnuMain as the form's main menu, besides its place in Controls.
        MainMenuStrip = mnuMain
    End Sub
End Class

''' <summary>A form with a MainMenu, a component the designer sites under its field name.</summary>
Public Class dlgClassic
    Inherits Form

    Private components As New System.ComponentModel.Container
    ''' <summary>
    ''' Passing the container adds the MainMenu to components, so it is sited there and not in
    ''' Controls.
    ''' </summary>
    Friend WithEvents mnuClassic As New MainMenu(components)
    Friend WithEvents mnuEdit As New MenuItem("&Edit")
    Friend WithEvents btnGo As New Button With {.Name = "btnGo", .Text = "Go", .Location = New Point(10, 10), .Size = New Size(75, 23), .TabIndex = 0}

    Public Sub New()
        Name = "dlgClassic"
        mnuClassic.MenuItems.Add(mnuEdit)
        ' Menu attaches the classic menu to the form; a MainMenu is not a control and does not
        ' appear in Controls.
        Menu = mnuClassic
        Controls.Add(btnGo)
    End Sub
End Class

''' <summary>A user control of the tests' own.</summary>
Public Class ctlAddress
    Inherits UserControl

    Friend WithEvents txtStreet As New TextBox With {.Name = "txtStreet", .Location = New Point(4, 4), .Size = New Size(120, 20), .TabIndex = 0}

    Public Sub New()
        Name = "ctlAddress"
        Controls.Add(txtStreet)
    End Sub
End Class

''' <summary>An ASP.NET page class of the tests' own, with its controls made in code.</summary>
Public Class pgOrder
    Inherits System.Web.UI.Page

    Public Sub New()
        ' Web controls are identified by ID, not Name; the four become direct children of the
        ' page, in this order.
        Controls.Add(New System.Web.UI.WebControls.TextBox With {.ID = "txtCustomer"})
        Controls.Add(New System.Web.UI.WebControls.Button With {.ID = "btnSend", .Text = "Send"})
        Controls.Add(New System.Web.UI.WebControls.RequiredFieldValidator With {.ID = "valCustomer"})
        Controls.Add(New System.Web.UI.WebControls.Label With {.ID = "lblNote"})
    End Sub
End Class
