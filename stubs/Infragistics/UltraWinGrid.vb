' Stand-in for the Infragistics WinForms controls, built on WinForms: only the members the program calls.
' Infragistics.Win.UltraWinGrid: UltraCombo, a text box whose drop-down shows the rows of its DataTable
' as a grid; picking a row puts the row's first column into Text.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinGrid

    Public Enum CellClickAction
        [Default]
        RowSelect
    End Enum

    Public Enum ColumnStyle
        [Default]
        CheckBox
    End Enum

    Public Enum HeaderClickAction
        [Default]
        SortSingle
    End Enum

    Public Class ColumnHeader
        Public Property Caption As String
        Public ReadOnly Property Appearance As New Appearance
    End Class

    Public Class UltraGridColumn
        Friend ReadOnly Key As String

        Friend Sub New(ByVal sKey As String)
            Key = sKey
            Header.Caption = sKey
        End Sub

        Public ReadOnly Property Header As New ColumnHeader
        Public Property Width As Integer = 100
        Public Property Style As ColumnStyle
    End Class

    ''' <summary>Columns by key; like a DataTable's, the key ignores case.</summary>
    Public Class ColumnsCollection
        Inherits KeyedCollection(Of String, UltraGridColumn)

        Friend Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As UltraGridColumn) As String
            Return item.Key
        End Function
    End Class

    Public Class UltraGridBand
        Public ReadOnly Property Columns As New ColumnsCollection
    End Class

    Public Class UltraGridOverride
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
        Public Property CellClickAction As CellClickAction
        Public ReadOnly Property HeaderAppearance As New Appearance
        Public Property HeaderClickAction As HeaderClickAction
        Public Property RowSelectors As DefaultableBoolean
    End Class

    ''' <summary>The layout of the drop-down grid: one band holding a column for each column of the table.</summary>
    Public Class UltraGridLayout
        ''' <summary>
        ''' Bands is a fixed one-element array here, whereas the real layout's Bands is a collection
        ''' that can hold more than one band.
        ''' </summary>
        Public ReadOnly Property Bands As UltraGridBand() = {New UltraGridBand}
        Public ReadOnly Property Override As New UltraGridOverride

        Friend Sub New(ByVal oTable As DataTable)
            If oTable Is Nothing Then Return
            For Each oColumn As DataColumn In oTable.Columns
                Bands(0).Columns.Add(New UltraGridColumn(oColumn.ColumnName))
            Next
        End Sub
    End Class

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs

        Public ReadOnly Property Layout As UltraGridLayout

        Friend Sub New(ByVal oLayout As UltraGridLayout)
            Layout = oLayout
        End Sub
    End Class

    ''' <summary>A text box with a drop-down grid of the rows of DataSource (a DataTable).</summary>
    Public Class UltraCombo
        Inherits UserControl
        Implements ISupportInitialize

        Private Const MaxDropDownRows As Integer = 8
        Private ReadOnly m_Edit As New TextBox With {.Dock = DockStyle.Fill}
        Private ReadOnly m_Button As New Control With {.Dock = DockStyle.Right, .Width = 17, .TabStop = False}
        Private ReadOnly m_Grid As New DataGridView With {.AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False, .ReadOnly = True, .EnableHeadersVisualStyles = False, .MultiSelect = False}
        Private ReadOnly m_DropDown As New ComboDropDown(Me) With {.Padding = Padding.Empty}
        Private ReadOnly m_Host As New ToolStripControlHost(m_Grid) With {.AutoSize = False, .Margin = Padding.Empty, .Padding = Padding.Empty}
        Private m_DataSource As Object
        Private m_Layout As New UltraGridLayout(Nothing)
        Private m_ClosedAt As Date

        Public Event InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)

        Public Sub New()
            Controls.Add(m_Edit)
            Controls.Add(m_Button)
            m_DropDown.Items.Add(m_Host)
            AddHandler m_Edit.KeyDown, Sub(sender As Object, e As KeyEventArgs) e.Handled = ProcessDropDownKey(e.KeyData)
            AddHandler m_Edit.KeyUp, Sub(sender As Object, e As KeyEventArgs) OnKeyUp(e)
            AddHandler m_Button.Paint, Sub(sender As Object, e As PaintEventArgs) ControlPaint.DrawComboButton(e.Graphics, m_Button.ClientRectangle, If(m_DropDown.Visible, ButtonState.Pushed, ButtonState.Normal))
            AddHandler m_Button.MouseDown, Sub()
                                                 m_Edit.Focus()
                                                 ToggleDropDown()
                                             End Sub
            AddHandler m_Grid.CellClick, Sub(sender As Object, e As DataGridViewCellEventArgs) If e.RowIndex >= 0 Then PickRow(e.RowIndex)
            AddHandler m_DropDown.Closed, Sub()
                                              m_ClosedAt = Date.Now
                                              m_Button.Invalidate()
                                          End Sub
        End Sub

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return m_Edit.Text
            End Get
            Set(ByVal value As String)
                m_Edit.Text = value
            End Set
        End Property

        Public Property CharacterCasing As CharacterCasing
            Get
                Return m_Edit.CharacterCasing
            End Get
            Set(ByVal value As CharacterCasing)
                m_Edit.CharacterCasing = value
            End Set
        End Property

        ''' <summary>
        ''' Stored only: nothing here reads it, so typed text is never completed from the list. In
        ''' the real UltraCombo, AutoEdit fills in the matching item as the user types.
        ''' </summary>
        Public Property AutoEdit As Boolean = True
        ''' <summary>
        ''' Stored only; the stub always draws the same text box and button, while the real control
        ''' changes its look by this style.
        ''' </summary>
        Public Property DisplayStyle As EmbeddableElementDisplayStyle

        Public Property UseFlatMode As DefaultableBoolean
            Get
                ' False and Default both give a 3D border, so after False is set this reads back
                ' Default. The real property returns the value it was given.
                Return If(m_Edit.BorderStyle = BorderStyle.FixedSingle, DefaultableBoolean.True, DefaultableBoolean.Default)
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_Edit.BorderStyle = If(value = DefaultableBoolean.True, BorderStyle.FixedSingle, BorderStyle.Fixed3D)
            End Set
        End Property

        ''' <summary>The rows to offer (a DataTable); setting it builds a new layout and raises InitializeLayout.</summary>
        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                m_DataSource = value
                ' Only a DataTable gets columns and a drop-down here. Any other DataSource (a
                ' DataSet, DataView or list, which the real UltraCombo can bind to) leaves the
                ' layout without columns, and the list never opens.
                m_Layout = New UltraGridLayout(TryCast(value, DataTable))
                RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(m_Layout))
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Opens or closes the list; a click on the button that just closed the list (a click outside it) does not reopen it.</summary>
        Private Sub ToggleDropDown()
            If m_DropDown.Visible Then
                m_DropDown.CloseList()
            ElseIf (Date.Now - m_ClosedAt).TotalMilliseconds > 250 Then
                ShowDropDown()
            End If
        End Sub

        ''' <summary>Builds the grid from the layout, sizes it to its columns and shows it below the text box.
        ''' The list is a picker: it is read-only whatever AllowUpdate and AllowDelete say.</summary>
        Private Sub ShowDropDown()
            Dim oTable As DataTable = TryCast(m_DataSource, DataTable)
            If oTable Is Nothing OrElse oTable.Columns.Count = 0 Then Return
            m_Grid.Rows.Clear()
            m_Grid.Columns.Clear()
            Dim oOverride As UltraGridOverride = m_Layout.Override
            m_Grid.SelectionMode = If(oOverride.CellClickAction = CellClickAction.RowSelect, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            m_Grid.RowHeadersVisible = oOverride.RowSelectors <> DefaultableBoolean.False
            m_Grid.ColumnHeadersDefaultCellStyle.Alignment = oOverride.HeaderAppearance.ToContentAlignment(DataGridViewContentAlignment.MiddleLeft)
            m_Grid.ColumnHeadersDefaultCellStyle.Font = New Font(Font, If(oOverride.HeaderAppearance.FontData.Bold = DefaultableBoolean.True, FontStyle.Bold, FontStyle.Regular))
            Dim iWidth As Integer = If(m_Grid.RowHeadersVisible, m_Grid.RowHeadersWidth, 0) + SystemInformation.VerticalScrollBarWidth + 3
            For Each oLayoutColumn As UltraGridColumn In m_Layout.Bands(0).Columns
                ' Only the CheckBox style changes the cell kind; every other style gives a plain
                ' text cell.
                Dim oColumn As DataGridViewColumn = If(oLayoutColumn.Style = ColumnStyle.CheckBox, New DataGridViewCheckBoxColumn, New DataGridViewTextBoxColumn)
                oColumn.Name = oLayoutColumn.Key
                oColumn.HeaderText = oLayoutColumn.Header.Caption
                oColumn.Width = oLayoutColumn.Width
                oColumn.SortMode = If(oOverride.HeaderClickAction = HeaderClickAction.SortSingle, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
                oColumn.HeaderCell.Style.Alignment = oLayoutColumn.Header.Appearance.ToContentAlignment(m_Grid.ColumnHeadersDefaultCellStyle.Alignment)
                m_Grid.Columns.Add(oColumn)
                iWidth += oLayoutColumn.Width
            Next
            Dim aColumns As UltraGridColumn() = m_Layout.Bands(0).Columns.ToArray()
            For Each oRow As DataRow In oTable.Select()
                m_Grid.Rows.Add(Array.ConvertAll(aColumns, Function(oColumn) CellValue(oRow(oColumn.Key), oColumn.Style)))
            Next
            Dim iRows As Integer = Math.Max(1, Math.Min(MaxDropDownRows, m_Grid.Rows.Count))
            m_Host.Size = New Size(Math.Max(Width, iWidth), m_Grid.ColumnHeadersHeight + iRows * m_Grid.RowTemplate.Height + 3)
            m_DropDown.Show(Me, New Point(0, Height))
            m_Grid.Bounds = New Rectangle(Point.Empty, m_Host.Size)
            For Each oRow As DataGridViewRow In m_Grid.Rows
                If String.Equals(RowText(oRow.Index), m_Edit.Text.Trim, StringComparison.OrdinalIgnoreCase) Then
                    m_Grid.CurrentCell = oRow.Cells(0)
                    Exit For
                End If
            Next
            m_Button.Invalidate()
        End Sub

        ''' <summary>A check box column shows any value that converts to a Boolean (bit, 0/1, "True").</summary>
        Private Shared Function CellValue(ByVal oValue As Object, ByVal eStyle As ColumnStyle) As Object
            If eStyle <> ColumnStyle.CheckBox Then Return oValue
            Return Not IsDBNull(oValue) AndAlso CBool(oValue)
        End Function

        Private Function RowText(ByVal iRow As Integer) As String
            Return Convert.ToString(m_Grid.Rows(iRow).Cells(0).Value)
        End Function

        Private Sub PickRow(ByVal iRow As Integer)
            ' The picked row's first cell becomes Text. The real UltraCombo picks its value and
            ' text through ValueMember and DisplayMember, which this stub does not have.
            If iRow >= 0 AndAlso iRow < m_Grid.Rows.Count Then m_Edit.Text = RowText(iRow)
            m_DropDown.CloseList()
            m_Edit.Focus()
            m_Edit.SelectAll()
        End Sub

        ''' <summary>F4 or Alt+Down opens or closes the list; while it is open Up/Down move, Enter picks and Escape closes.</summary>
        Friend Function ProcessDropDownKey(ByVal eKeyData As Keys) As Boolean
            Dim eKey As Keys = eKeyData And Keys.KeyCode
            If eKey = Keys.F4 OrElse eKeyData = (Keys.Alt Or Keys.Down) Then
                ToggleDropDown()
            ElseIf Not m_DropDown.Visible Then
                Return False
            ElseIf eKey = Keys.Enter Then
                PickRow(If(m_Grid.CurrentRow Is Nothing, -1, m_Grid.CurrentRow.Index))
            ElseIf eKey = Keys.Escape Then
                m_DropDown.CloseList()
            ElseIf (eKey = Keys.Down OrElse eKey = Keys.Up) AndAlso m_Grid.Rows.Count > 0 Then
                Dim iRow As Integer = If(m_Grid.CurrentRow Is Nothing, -1, m_Grid.CurrentRow.Index) + If(eKey = Keys.Down, 1, -1)
                m_Grid.CurrentCell = m_Grid.Rows(Math.Max(0, Math.Min(m_Grid.Rows.Count - 1, iRow))).Cells(0)
            Else
                Return False
            End If
            Return True
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_DropDown.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The drop-down of an UltraCombo: the keys pressed while it is open go to the combo.</summary>
    Friend Class ComboDropDown
        Inherits ToolStripDropDown

        Private ReadOnly m_Combo As UltraCombo

        Friend Sub New(ByVal oCombo As UltraCombo)
            m_Combo = oCombo
        End Sub

        ''' <summary>Closes the list as Escape does, which on Mono also hands the keyboard back to the form.</summary>
        Friend Sub CloseList()
            ProcessDialogKey(Keys.Escape)
            If Visible Then Close()
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            Return m_Combo.ProcessDropDownKey(keyData) OrElse MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class

End Namespace
