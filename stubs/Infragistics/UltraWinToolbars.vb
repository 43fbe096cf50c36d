' Stand-in for the Infragistics WinForms controls, built on WinForms: only the members the program calls.
' Infragistics.Win.UltraWinToolbars: a toolbars manager whose toolbars show as tool strips in the top
' dock area; a click on a button raises the manager's ToolClick with that tool.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars

    Public Enum DockedPosition
        Left
        Right
        Top
        Bottom
    End Enum

    Public Enum ToolbarStyle
        [Default]
        Office2007
    End Enum

    Public Enum ToolDisplayStyle
        [Default]
        TextOnlyAlways
    End Enum

    Public Class ToolAppearances
        Public Property Appearance As Appearance
    End Class

    ''' <summary>Properties shared by every instance of a tool: the root tool in the manager's Tools holds them.</summary>
    Public Class SharedProps
        Friend Manager As UltraToolbarsManager
        Private m_Caption As String
        Private m_Enabled As Boolean = True

        Public ReadOnly Property AppearancesSmall As New ToolAppearances
        Public Property Category As String

        Public Property Caption As String
            Get
                Return m_Caption
            End Get
            Set(ByVal value As String)
                m_Caption = value
                If Manager IsNot Nothing Then Manager.RefreshTools()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
            Set(ByVal value As Boolean)
                m_Enabled = value
                If Manager IsNot Nothing Then Manager.RefreshTools()
            End Set
        End Property
    End Class

    ''' <summary>Properties of one instance of a tool on a toolbar.</summary>
    Public Class InstanceProps
        Public Property IsFirstInGroup As Boolean
    End Class

    Public MustInherit Class ToolBase
        Friend Toolbar As UltraToolbar
        Private ReadOnly m_SharedProps As New SharedProps

        Protected Sub New(ByVal sKey As String)
            Key = sKey
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property InstanceProps As New InstanceProps

        ''' <summary>A tool on a toolbar shares the properties of the manager's root tool of the same key.</summary>
        Public ReadOnly Property SharedProps As SharedProps
            Get
                If Toolbar IsNot Nothing AndAlso Toolbar.Manager IsNot Nothing AndAlso Toolbar.Manager.Tools.Contains(Key) Then Return Toolbar.Manager.Tools(Key).m_SharedProps
                Return m_SharedProps
            End Get
        End Property
    End Class

    Public Class ButtonTool
        Inherits ToolBase

        Public Sub New(ByVal sKey As String)
            MyBase.New(sKey)
        End Sub
    End Class

    ''' <summary>Tools by key.</summary>
    Public Class ToolsCollection
        Inherits KeyedCollection(Of String, ToolBase)

        Private ReadOnly m_Toolbar As UltraToolbar
        Private ReadOnly m_Manager As UltraToolbarsManager

        Friend Sub New(ByVal oToolbar As UltraToolbar, ByVal oManager As UltraToolbarsManager)
            m_Toolbar = oToolbar
            m_Manager = oManager
        End Sub

        Public Sub AddRange(ByVal aTools As ToolBase())
            For Each oTool As ToolBase In aTools
                oTool.Toolbar = m_Toolbar
                If m_Manager IsNot Nothing Then oTool.SharedProps.Manager = m_Manager
                Add(oTool)
            Next
            If m_Manager IsNot Nothing Then m_Manager.RefreshTools()
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As ToolBase) As String
            Return item.Key
        End Function
    End Class

    ''' <summary>Settings of the manager (ToolDisplayStyle) and of a toolbar (the rest).</summary>
    Public Class ToolbarSettings
        ''' <summary>
        ''' Nothing here reads these settings. Toolbars built by this stub can't be docked
        ''' elsewhere, floated or hidden by the user, whatever the settings say, while the real
        ''' toolbars follow them.
        ''' </summary>
        Public Property AllowDockLeft As DefaultableBoolean
        Public Property AllowDockRight As DefaultableBoolean
        Public Property AllowFloating As DefaultableBoolean
        Public Property AllowHiding As DefaultableBoolean
        Public Property CaptionPlacement As TextPlacement
        Public Property FillEntireRow As DefaultableBoolean
        Public Property ToolDisplayStyle As ToolDisplayStyle
    End Class

    Public Class UltraToolbar
        Friend Manager As UltraToolbarsManager

        Public Sub New(ByVal sKey As String)
            Key = sKey
            NonInheritedTools = New ToolsCollection(Me, Nothing)
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property NonInheritedTools As ToolsCollection
        Public ReadOnly Property Settings As New ToolbarSettings
        ''' <summary>
        ''' DockedRow, DockedColumn and FloatingSize are stored only. Every strip is placed by
        ''' docking, and toolbars never float here.
        ''' </summary>
        Public Property DockedColumn As Integer
        Public Property DockedRow As Integer
        Public Property FloatingSize As Size
        Public Property Text As String
    End Class

    Public Class UltraToolbarsCollection
        Inherits Collection(Of UltraToolbar)

        Private ReadOnly m_Manager As UltraToolbarsManager

        Friend Sub New(ByVal oManager As UltraToolbarsManager)
            m_Manager = oManager
        End Sub

        Public Sub AddRange(ByVal aToolbars As UltraToolbar())
            For Each oToolbar As UltraToolbar In aToolbars
                oToolbar.Manager = m_Manager
                Add(oToolbar)
            Next
            m_Manager.RefreshTools()
        End Sub
    End Class

    Public Class ToolEventArgs
        Inherits EventArgs

        Public ReadOnly Property Tool As ToolBase

        Friend Sub New(ByVal oTool As ToolBase)
            Tool = oTool
        End Sub
    End Class

    Public Class ToolClickEventArgs
        Inherits ToolEventArgs

        Friend Sub New(ByVal oTool As ToolBase)
            MyBase.New(oTool)
        End Sub
    End Class

    ''' <summary>Holds the toolbars and the root tools, and raises ToolClick when a tool is clicked.</summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize

        Friend ReadOnly DockAreas As New List(Of UltraToolbarsDockArea)

        Public Event ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)

        Public Sub New(ByVal container As IContainer)
            Toolbars = New UltraToolbarsCollection(Me)
            Tools = New ToolsCollection(Nothing, Me)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Toolbars As UltraToolbarsCollection
        Public ReadOnly Property Tools As ToolsCollection
        Public ReadOnly Property ToolbarSettings As New ToolbarSettings
        Public Property DesignerFlags As Integer
        Public Property DockWithinContainer As Control
        Public Property DockWithinContainerBaseType As Type
        ''' <summary>
        ''' Stored only; toolbars here are never movable, so locking them and the other manager
        ''' options change nothing.
        ''' </summary>
        Public Property LockToolbars As Boolean
        Public Property MdiMergeable As Boolean
        Public Property Office2007UICompatibility As Boolean
        Public Property ShowFullMenusDelay As Integer
        Public Property Style As ToolbarStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each oArea As UltraToolbarsDockArea In DockAreas
                oArea.BuildToolbars()
            Next
        End Sub

        ''' <summary>Shows each tool's shared caption and enabled state on its buttons.</summary>
        Friend Sub RefreshTools()
            For Each oArea As UltraToolbarsDockArea In DockAreas
                For Each oStrip As ToolStrip In oArea.Controls
                    For Each oItem As ToolStripItem In oStrip.Items
                        Dim oTool As ToolBase = TryCast(oItem.Tag, ToolBase)
                        If oTool Is Nothing Then Continue For
                        oItem.Text = oTool.SharedProps.Caption
                        oItem.Enabled = oTool.SharedProps.Enabled
                    Next
                Next
            Next
        End Sub

        Friend Sub OnToolClick(ByVal oTool As ToolBase)
            RaiseEvent ToolClick(Me, New ToolClickEventArgs(oTool))
        End Sub
    End Class

    ''' <summary>A strip along one side of the form; the top one shows the manager's toolbars.</summary>
    Public Class UltraToolbarsDockArea
        Inherits Control

        Private m_DockedPosition As DockedPosition
        Private m_ToolbarsManager As UltraToolbarsManager

        Public Property DockedPosition As DockedPosition
            Get
                Return m_DockedPosition
            End Get
            Set(ByVal value As DockedPosition)
                m_DockedPosition = value
                Dock = {DockStyle.Left, DockStyle.Right, DockStyle.Top, DockStyle.Bottom}(value)
                BuildToolbars()
            End Set
        End Property

        Public Property ToolbarsManager As UltraToolbarsManager
            Get
                Return m_ToolbarsManager
            End Get
            Set(ByVal value As UltraToolbarsManager)
                If m_ToolbarsManager IsNot Nothing Then m_ToolbarsManager.DockAreas.Remove(Me)
                m_ToolbarsManager = value
                If value IsNot Nothing Then value.DockAreas.Add(Me)
                BuildToolbars()
            End Set
        End Property

        ''' <summary>Makes a tool strip for each toolbar, with a button for each of its tools.</summary>
        Friend Sub BuildToolbars()
            Dim aOld As Control() = Controls.Cast(Of Control).ToArray()
            Controls.Clear()
            For Each oControl As Control In aOld
                oControl.Dispose()
            Next
            ' Only a top dock area shows toolbars, and it shows all of them. The real manager
            ' places each toolbar in the area of its own docked position, so left, right and
            ' bottom areas always stay empty in this stub.
            If m_ToolbarsManager Is Nothing OrElse m_DockedPosition <> DockedPosition.Top Then Return
            For Each oToolbar As UltraToolbar In m_ToolbarsManager.Toolbars
                Dim oStrip As New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden, .Text = oToolbar.Text}
                For Each oTool As ToolBase In oToolbar.NonInheritedTools
                    If oTool.InstanceProps.IsFirstInGroup AndAlso oStrip.Items.Count > 0 Then oStrip.Items.Add(New ToolStripSeparator)
                    ' Buttons show text alone, so AppearancesSmall images and the manager's
                    ' ToolDisplayStyle are ignored, unlike the real toolbars, which can draw tool
                    ' images.
                    Dim oButton As New ToolStripButton With {.Tag = oTool, .DisplayStyle = ToolStripItemDisplayStyle.Text}
                    AddHandler oButton.Click, Sub(sender As Object, e As EventArgs) m_ToolbarsManager.OnToolClick(CType(CType(sender, ToolStripItem).Tag, ToolBase))
                    oStrip.Items.Add(oButton)
                Next
                Controls.Add(oStrip)
            Next
            m_ToolbarsManager.RefreshTools()
        End Sub
    End Class

End Namespace
