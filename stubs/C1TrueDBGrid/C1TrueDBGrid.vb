' Stand-in for ComponentOne's C1TrueDBGrid, which no package registry serves. It is a plain grid
' (a caption over a DataGridView) with only the members that SQLChecker's form sets or calls.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Namespace C1.Win.C1TrueDBGrid

    Public Enum MarqueeEnum
        DottedCellBorder
    End Enum

    Public Enum LineStyleEnum
        [Single]
    End Enum

    Public Class Style
    End Class

    Public Class GridLines
        Public Property Color As Color
        Public Property Style As LineStyleEnum
    End Class

    Public Class PrintPreviewInfo
        Public Property Location As Point
        Public Property Size As Size
        Public Property ZoomFactor As Double
    End Class

    Public Class PrintInfo
        Public Property PageSettings As PageSettings
        Public Property ShowOptionsDialog As Boolean
    End Class

    ''' <summary>The display of one column of the bound table.</summary>
    Public Class C1DisplayColumn
        Private ReadOnly Grid As DataGridView
        Private ReadOnly Index As Integer

        Friend Sub New(ByVal grid As DataGridView, ByVal index As Integer)
            Me.Grid = grid
            Me.Index = index
        End Sub

        ' A column index past the bound table's columns throws ArgumentOutOfRangeException.
        Public Property Width As Integer
            Get
                Return Grid.Columns(Index).Width
            End Get
            Set(ByVal value As Integer)
                Grid.Columns(Index).Width = value
            End Set
        End Property
    End Class

    Public Class Split
        Private ReadOnly Grid As DataGridView

        Friend Sub New(ByVal grid As DataGridView)
            Me.Grid = grid
        End Sub

        Public ReadOnly Property DisplayColumns(ByVal index As Integer) As C1DisplayColumn
            Get
                Return New C1DisplayColumn(Grid, index)
            End Get
        End Property
    End Class

    Public Class C1TrueDBGrid
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly Grid As New DataGridView
        Private ReadOnly CaptionLabel As New Label

        Public Sub New()
            Grid.Dock = DockStyle.Fill
            Grid.AllowUserToAddRows = False
            ' Its own binding context lets the columns be made as soon as a source is bound, even
            ' before the form is shown.
            Grid.BindingContext = New BindingContext
            CaptionLabel.Dock = DockStyle.Top
            CaptionLabel.TextAlign = ContentAlignment.MiddleCenter
            Controls.Add(Grid)
            Controls.Add(CaptionLabel)
            ' The pointer enters the inner controls, so their MouseEnter is the grid's own.
            AddHandler Grid.MouseEnter, Sub(sender, e) OnMouseEnter(e)
            AddHandler CaptionLabel.MouseEnter, Sub(sender, e) OnMouseEnter(e)
            ' The grid always has exactly one split, which wraps the inner DataGridView. In
            ' C1TrueDBGrid, Splits is a collection of splits that can grow.
            Splits = {New Split(Grid)}
        End Sub

        Public Property DataSource As Object
            Get
                Return Grid.DataSource
            End Get
            Set(ByVal value As Object)
                Grid.DataSource = value
            End Set
        End Property

        Public ReadOnly Property Splits As Split()

        Public Property Caption As String
            Get
                Return CaptionLabel.Text
            End Get
            Set(ByVal value As String)
                CaptionLabel.Text = value
            End Set
        End Property

        Public Property CaptionHeight As Integer
            Get
                Return CaptionLabel.Height
            End Get
            Set(ByVal value As Integer)
                CaptionLabel.Height = value
            End Set
        End Property

        Public Property AllowUpdate As Boolean
            Get
                Return Not Grid.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                Grid.ReadOnly = Not value
            End Set
        End Property

        ''' <summary>
        ''' Alternate rows get a fixed WhiteSmoke back colour here, and the getter only checks for
        ''' that colour. In C1TrueDBGrid, the alternating colours come from EvenRowStyle and
        ''' OddRowStyle.
        ''' </summary>
        Public Property AlternatingRows As Boolean
            Get
                Return Grid.AlternatingRowsDefaultCellStyle.BackColor = Color.WhiteSmoke
            End Get
            Set(ByVal value As Boolean)
                Grid.AlternatingRowsDefaultCellStyle.BackColor = If(value, Color.WhiteSmoke, Color.Empty)
            End Set
        End Property

        Public Property RecordSelectorWidth As Integer
            Get
                Return Grid.RowHeadersWidth
            End Get
            Set(ByVal value As Integer)
                Grid.RowHeadersWidth = Math.Max(value, 4)
            End Set
        End Property

        ''' <summary>
        ''' These style, colour, image and print properties are only stored here. Nothing reads
        ''' them, so they change neither the look nor the printing, unlike in C1TrueDBGrid.
        ''' </summary>
        Public Property CaptionStyle As Style
        Public Property EditorStyle As Style
        Public Property EvenRowStyle As Style
        Public Property FilterBarStyle As Style
        Public Property FooterStyle As Style
        Public Property GroupStyle As Style
        Public Property HeadingStyle As Style
        Public Property HighLightRowStyle As Style
        Public Property InactiveStyle As Style
        Public Property OddRowStyle As Style
        Public Property RecordSelectorStyle As Style
        Public Property SelectedStyle As Style
        Public Property Style As Style
        Public Property CollapseColor As Color
        Public Property ExpandColor As Color
        Public Property RowSubDividerColor As Color
        ' Kept only: Mono's grid draws no text in a row this low.
        Public Property RowHeight As Integer
        Public Property GroupByCaption As String
        Public Property MarqueeStyle As MarqueeEnum
        Public Property PropBag As String
        Public ReadOnly Property Images As New List(Of Image)
        Public ReadOnly Property PreviewInfo As New PrintPreviewInfo
        Public ReadOnly Property PrintInfo As New PrintInfo
        Public ReadOnly Property RowDivider As New GridLines

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
