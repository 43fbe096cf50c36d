''' <summary>
''' Shows a dialog centered on the primary screen whose Cancel button, after confirmation, sets
''' gb_CancelPressed for other code to check. DefInstance lazily builds one shared form and builds a
''' fresh one once the old one is disposed. Cancel hides the form, asks with No as the default
''' button, and on No shows the form again.
''' </summary>
Public Class msgForm

    Private Shared m_vb6FormDefInstance As msgForm
    Private Shared m_InitializingDefInstance As Boolean

    Public Shared Property DefInstance() As msgForm
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New msgForm()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As msgForm)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    Private Sub msgForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) \ 2
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) \ 2
        Me.Refresh()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo errHand
        ' Hiding first keeps the form off the confirmation box, and DoEvents lets that repaint
        ' happen before the modal prompt.
        Me.Visible = False
        Application.DoEvents()

        If MessageBox.Show("Are you sure you want to Cancel?", "Cancel Confirmation", _
                               MessageBoxButtons.YesNo, _
                               MessageBoxIcon.Question, _
                               MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            gb_CancelPressed = True
            Application.DoEvents()
        Else
            Me.Visible = True
            Application.DoEvents()
        End If


        Exit Sub
errHand:
        MsgBox(Err.Description)
        Cursor.Current = Cursors.Default
    End Sub
End Class
