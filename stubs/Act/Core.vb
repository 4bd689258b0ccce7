' Stand-in for the host's toolbar SDK (Act.UI.Core): each command bar is a real ToolStrip on the
' host window, and a button's click runs the command registered under its name. Not the real host.
Namespace UI.Core
    Public Class Explorer
        Public ReadOnly Property CommandBarCollection As New CommandBarCollection
    End Class

    Public Class CommandBarCollection
        Implements IEnumerable
        Private ReadOnly _bars As New List(Of CommandBar)

        ''' <summary>The toolbar of that name, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As CommandBar
            Get
                Return _bars.Find(Function(b) b.Name = name)
            End Get
        End Property

        Friend Sub Add(ByVal bar As CommandBar)
            _bars.Add(bar)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _bars.GetEnumerator()
        End Function
    End Class

    Public Class CommandBar
        Public ReadOnly Property Name As String
        Public ReadOnly Property ControlCollection As ControlCollection
        ''' <summary>The toolbar as the host window shows it.</summary>
        Public ReadOnly Property ToolStrip As New ToolStrip

        Friend Sub New(ByVal name As String, ByVal app As ActApplication)
            Me.Name = name
            ToolStrip.Name = name
            ToolStrip.Items.Add(New ToolStripLabel(name))
            ControlCollection = New ControlCollection(ToolStrip, app)
        End Sub
    End Class

    Public Class ControlCollection
        Implements IEnumerable
        Private ReadOnly _controls As New List(Of CommandBarControl)
        Private ReadOnly _strip As ToolStrip
        Private ReadOnly _app As ActApplication

        Friend Sub New(ByVal strip As ToolStrip, ByVal app As ActApplication)
            _strip = strip
            _app = app
        End Sub

        ''' <summary>The control of that name, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As CommandBarControl
            Get
                Return _controls.Find(Function(c) c.Item.Name = name)
            End Get
        End Property

        Public Sub Add(ByVal control As CommandBarControl)
            _controls.Add(control)
            AddHandler control.Item.Click, Sub() _app.RunCommand(control.Command)
            _strip.Items.Add(control.Item)
        End Sub

        Public Sub Remove(ByVal control As CommandBarControl)
            _controls.Remove(control)
            _strip.Items.Remove(control.Item)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _controls.GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Public Enum ItemDisplayStyle
            Text = ToolStripItemDisplayStyle.Text
            Image = ToolStripItemDisplayStyle.Image
            ImageAndText = ToolStripItemDisplayStyle.ImageAndText
        End Enum

        Friend ReadOnly Item As New ToolStripButton
        Public Property Command As String
        Public Property SubItems As CommandBarControl() = New CommandBarControl() {}

        Public Property DisplayStyle As ItemDisplayStyle
            Get
                Return CType(Item.DisplayStyle, ItemDisplayStyle)
            End Get
            Set(ByVal value As ItemDisplayStyle)
                Item.DisplayStyle = CType(value, ToolStripItemDisplayStyle)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The unique name is both the control's name and its command.
    ''' </summary>
    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Sub New(ByVal caption As String, ByVal toolTip As String, ByVal shortcut As Object, ByVal uniqueName As String, ByVal icon As Icon)
            Me.New(caption, toolTip, shortcut, uniqueName, icon.ToBitmap(), Nothing)
        End Sub

        Public Sub New(ByVal caption As String, ByVal toolTip As String, ByVal shortcut As Object, ByVal uniqueName As String, ByVal image As Image, ByVal hotImage As Image)
            Item.Text = caption
            Item.ToolTipText = toolTip
            Item.Name = uniqueName
            Item.Image = image
            Command = uniqueName
        End Sub
    End Class
End Namespace
