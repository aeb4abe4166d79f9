' Stand-in for DevExpress WinForms (DevExpress.XtraEditors), a commercial library that no registry
' serves: only the types and members src/ uses, on Windows Forms' own controls.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid

Namespace Global.DevExpress.XtraEditors
    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button
    End Class

    ''' <summary>
    ''' A label that sizes itself to its text, which may run to many lines, in the font of its
    ''' Appearance when that is in use.
    ''' </summary>
    Public Class LabelControl
        Inherits Label

        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub New()
            AutoSize = True
        End Sub

        Public Overrides Property Font As Font
            Get
                If Appearance.Options.UseFont Then
                    Return Appearance.Font
                End If
                Return MyBase.Font
            End Get
            Set(value As Font)
                MyBase.Font = value
            End Set
        End Property
    End Class

    Public Enum FormatCondition
        None
        Equal
    End Enum

    Public Class FormatConditionRuleValue
        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property Condition As FormatCondition
        Public Property Value1 As Object
    End Class

    ''' <summary>
    ''' The buttons of a navigator bar. The editing buttons edit nothing: no column src/ shows can
    ''' be written back.
    ''' </summary>
    Public Class NavigatorButtons
        Private ReadOnly Bar As Control
        Public ReadOnly First As New Button With {.Text = "|<"}
        Public ReadOnly Prev As New Button With {.Text = "<"}
        Public ReadOnly [Next] As New Button With {.Text = ">"}
        Public ReadOnly Last As New Button With {.Text = ">|"}
        Public ReadOnly Append As New Button With {.Text = "+"}
        Public ReadOnly Remove As New Button With {.Text = "-"}
        Public ReadOnly Edit As New Button With {.Text = "Edit"}
        Public ReadOnly EndEdit As New Button With {.Text = "OK"}
        Public ReadOnly CancelEdit As New Button With {.Text = "X"}

        Friend Sub New(bar As Control)
            Me.Bar = bar
            For Each NavigatorButton As Button In {First, Prev, [Next], Last, Append, Remove, Edit, EndEdit, CancelEdit}
                NavigatorButton.Size = New Size(36, 22)
                bar.Controls.Add(NavigatorButton)
            Next
        End Sub

        Public Sub BeginUpdate()
            Bar.SuspendLayout()
        End Sub

        Public Sub EndUpdate()
            Bar.ResumeLayout()
        End Sub
    End Class

    ''' <summary>
    ''' The navigator bar of a grid: First, Previous, Next and Last move its view's focused row.
    ''' </summary>
    Public Class ControlNavigator
        Inherits FlowLayoutPanel

        Public ReadOnly Property Buttons As NavigatorButtons
        Friend View As GridView

        Public Sub New()
            Height = 28
            Buttons = New NavigatorButtons(Me)
            AddHandler Buttons.First.Click, Sub() View.FocusedRowHandle = 0
            AddHandler Buttons.Prev.Click, Sub() View.FocusedRowHandle -= 1
            AddHandler Buttons.Next.Click, Sub() View.FocusedRowHandle += 1
            AddHandler Buttons.Last.Click, Sub() View.FocusedRowHandle = View.Grid.RowCount - 1
        End Sub
    End Class
End Namespace

Namespace Global.DevExpress.XtraEditors.Repository
    ''' <summary>
    ''' As a column's ColumnEdit, a double-clicked cell of that column opens its whole text in a
    ''' popup memo.
    ''' </summary>
    Public Class RepositoryItemMemoExEdit
        Public Property [ReadOnly] As Boolean
        Public Property ScrollBars As ScrollBars
        Public Property PopupFormSize As Size
        Public Property PopupFormMinSize As Size

        Friend Sub ShowPopup(owner As Control, text As String, location As Point)
            Dim Popup As New Form()
            Dim Memo As New TextBox()
            Memo.Multiline = True
            Memo.ReadOnly = [ReadOnly]
            Memo.ScrollBars = ScrollBars
            Memo.Dock = DockStyle.Fill
            Memo.Text = text
            Popup.Controls.Add(Memo)
            Popup.FormBorderStyle = FormBorderStyle.SizableToolWindow
            Popup.ShowInTaskbar = False
            Popup.StartPosition = FormStartPosition.Manual
            Popup.Location = location
            Popup.Size = PopupFormSize
            Popup.MinimumSize = PopupFormMinSize
            ' Like a drop-down, the popup closes when it loses the focus.
            AddHandler Popup.Deactivate, Sub() Popup.Close()
            Popup.Show(owner.FindForm())
        End Sub
    End Class
End Namespace
