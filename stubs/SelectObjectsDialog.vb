' Stand-in for the maker's list dialog Toolbox.SelectObjectsDialog, which can't be had here: a form with a
' caption, one list column, and OK and Cancel buttons.
Namespace Toolbox

    Public Class SelectObjectsDialog

        Public ReadOnly MyForm As New Form With {.StartPosition = FormStartPosition.CenterParent, .Size = New Size(300, 450)}
        Public ReadOnly MyListView As New ListView With {.View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill}
        Private ReadOnly Caption As New Label With {.Dock = DockStyle.Top}

        Public Sub New()
            Dim ok As New Button With {.Text = "OK", .DialogResult = Windows.Forms.DialogResult.OK}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = Windows.Forms.DialogResult.Cancel}
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
            buttons.Controls.AddRange({cancel, ok})
            MyForm.Controls.AddRange({MyListView, Caption, buttons})
            MyForm.AcceptButton = ok
            MyForm.CancelButton = cancel
        End Sub

        Public Property MultiSelect As Boolean
            Get
                Return MyListView.MultiSelect
            End Get
            Set(value As Boolean)
                MyListView.MultiSelect = value
            End Set
        End Property

        ''' <summary>
        ''' Fills the one column, whose width is the given share of the list's.
        ''' </summary>
        Public Sub PopulateItems(items As IEnumerable(Of String), header As String, caption As String, widthFraction As Double)
            MyListView.Columns.Add(header, CInt(MyForm.ClientSize.Width * widthFraction))
            Me.Caption.Text = caption
            For Each item In items
                MyListView.Items.Add(item)
            Next
        End Sub

        Public Property Title As String
            Get
                Return MyForm.Text
            End Get
            Set(value As String)
                MyForm.Text = value
            End Set
        End Property

        ''' <summary>
        ''' The selected row's text; setting it selects the row with that text.
        ''' </summary>
        Public Property SelectItem As String
            Get
                Return If(MyListView.SelectedItems.Count = 0, Nothing, MyListView.SelectedItems(0).Text)
            End Get
            Set(value As String)
                For Each item As ListViewItem In MyListView.Items
                    item.Selected = item.Text = value
                Next
            End Set
        End Property

        Public ReadOnly Property DialogResult As DialogResult
            Get
                Return MyForm.DialogResult
            End Get
        End Property

    End Class

End Namespace
