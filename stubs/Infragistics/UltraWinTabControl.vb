' Stand-in for the Infragistics WinForms controls, built on WinForms: only the members the program calls.
' Infragistics.Win.UltraWinTabControl: a tab control whose pages are panels; the Wizard style shows no
' tab headers, so its pages are switched through SelectedTab alone.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabLayoutStyle
        [Default]
        SingleRowSizeToFit
    End Enum

    Public Enum TabOrientation
        [Default]
        TopLeft
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    Public Enum UltraTabControlStyle
        [Default]
        ButtonsTransparent
        Office2003
        Wizard
    End Enum

    Public Enum ViewStyle
        [Default]
        Office2007
    End Enum

    ''' <summary>A page of an UltraTabControl.</summary>
    Public Class UltraTabPageControl
        Inherits Panel
    End Class

    ''' <summary>The page of controls that every tab shares.</summary>
    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    ''' <summary>A tab: its key, header text and page.</summary>
    Public Class UltraTab
        Friend Owner As UltraTabControl
        Friend HeaderBounds As Rectangle

        Public Property Key As String
        Public Property Text As String
        Public Property TabPage As UltraTabPageControl

        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.Tabs.IndexOf(Me))
            End Get
        End Property
    End Class

    ''' <summary>The tabs in order, also found by key.</summary>
    Public Class UltraTabsCollection
        Inherits KeyedCollection(Of String, UltraTab)

        Private ReadOnly m_Owner As UltraTabControl

        Friend Sub New(ByVal oOwner As UltraTabControl)
            m_Owner = oOwner
        End Sub

        Public Sub AddRange(ByVal aTabs As UltraTab())
            For Each oTab As UltraTab In aTabs
                oTab.Owner = m_Owner
                Add(oTab)
            Next
            If m_Owner.SelectedTab Is Nothing AndAlso Count > 0 Then m_Owner.SelectedTab = Me(0) Else m_Owner.LayoutPages()
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As UltraTab) As String
            Return item.Key
        End Function
    End Class

    ''' <summary>Shows the page of the selected tab below a row of tab headers (none in the Wizard style).</summary>
    Public Class UltraTabControl
        Inherits Control
        Implements ISupportInitialize

        Private Const HeaderHeight As Integer = 21
        Private m_SelectedTab As UltraTab
        Private m_Style As UltraTabControlStyle

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
            Tabs = New UltraTabsCollection(Me)
        End Sub

        Public ReadOnly Property Tabs As UltraTabsCollection
        Public Property SharedControlsPage As UltraTabSharedControlsPage
        ''' <summary>
        ''' These four are stored only and change nothing drawn. In the real control they add a tab
        ''' list button, size and place the headers, and choose the drawing look.
        ''' </summary>
        Public Property ShowTabListButton As DefaultableBoolean
        Public Property TabLayoutStyle As UltraWinTabs.TabLayoutStyle
        Public Property TabOrientation As UltraWinTabs.TabOrientation
        Public Property ViewStyle As ViewStyle

        Public Property BackColorInternal As Color
            Get
                Return BackColor
            End Get
            Set(ByVal value As Color)
                BackColor = value
            End Set
        End Property

        Public Property Style As UltraTabControlStyle
            Get
                Return m_Style
            End Get
            Set(ByVal value As UltraTabControlStyle)
                m_Style = value
                LayoutPages()
            End Set
        End Property

        ''' <summary>The tab whose page is shown; setting it hides the other pages.</summary>
        Public Property SelectedTab As UltraTab
            Get
                Return m_SelectedTab
            End Get
            Set(ByVal value As UltraTab)
                ' No SelectedTabChanging or SelectedTabChanged event is raised here, unlike the
                ' real control. Code that needs to react to a page change gets no notice from this
                ' stub.
                m_SelectedTab = value
                LayoutPages()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            LayoutPages()
        End Sub

        ''' <summary>Places the header of each tab, and shows the selected page alone in the area below them.</summary>
        Friend Sub LayoutPages()
            Dim oArea As Rectangle = ClientRectangle
            If m_Style <> UltraTabControlStyle.Wizard Then
                Dim iLeft As Integer = 2
                For Each oTab As UltraTab In Tabs
                    Dim iWidth As Integer = TextRenderer.MeasureText(If(oTab.Text, ""), Font).Width + 12
                    oTab.HeaderBounds = New Rectangle(iLeft, 2, iWidth, HeaderHeight - 2)
                    iLeft += iWidth
                Next
                oArea = New Rectangle(2, HeaderHeight, Width - 4, Height - HeaderHeight - 2)
            End If
            ' The shared page is always hidden here, so its controls never show. In the real
            ' control, the controls on the shared page appear on every tab.
            If SharedControlsPage IsNot Nothing Then SharedControlsPage.Visible = False
            For Each oTab As UltraTab In Tabs
                If oTab.TabPage Is Nothing Then Continue For
                If oTab Is m_SelectedTab Then oTab.TabPage.Bounds = oArea
                oTab.TabPage.Visible = oTab Is m_SelectedTab
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            LayoutPages()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If m_Style = UltraTabControlStyle.Wizard Then Return
            For Each oTab As UltraTab In Tabs
                Dim bSelected As Boolean = oTab Is m_SelectedTab
                Dim oBounds As Rectangle = oTab.HeaderBounds
                If bSelected Then
                    e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, oBounds)
                    oBounds.Inflate(0, 1)
                End If
                ControlPaint.DrawBorder3D(e.Graphics, oBounds, If(bSelected, Border3DStyle.Raised, Border3DStyle.Etched), Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right)
                TextRenderer.DrawText(e.Graphics, oTab.Text, Font, oBounds, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If m_Style = UltraTabControlStyle.Wizard Then Return
            For Each oTab As UltraTab In Tabs
                If oTab.HeaderBounds.Contains(e.Location) Then SelectedTab = oTab
            Next
        End Sub
    End Class

End Namespace
