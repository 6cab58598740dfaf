' Groups three identification lines, one column and a margin, and turns the parameterless change
' events of those parts into indexed events of its own. Each line and the column is created once,
' held WithEvents and exposed through a read-only property, so callers edit the parts in place
' rather than replace them. The handlers at the end of the class re-raise each part's change with
' its number: 1 to 3 for lines and 1 for the column. Listeners therefore need to subscribe only to
' this object.
Imports System.ComponentModel

Namespace IdentificationArea
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class CIdentAreaInformation

        Friend Event MarginChanged()
        ''' <summary>
        ''' The lineIndex argument is one-based, so 1, 2 or 3 correspond to Line1 to Line3.
        ''' </summary>
        Friend Event LabelChanged(ByVal lineIndex As Integer)
        Friend Event TextChanged(ByVal lineIndex As Integer)
        Friend Event ToolTipTextChanged(ByVal lineIndex As Integer)
        Friend Event ColumnTextAlignChanged(ByVal columnIndex As Integer)
        Friend Event ColumnWidthChanged(ByVal columnIndex As Integer)

        Public Sub New()
        End Sub

#Region "Common properties of line"

        'Line1
        Private WithEvents m_Line1 As New CIdentAreaLine
        Private WithEvents m_Line2 As New CIdentAreaLine
        Private WithEvents m_Line3 As New CIdentAreaLine

        ''' <summary>
        ''' Margin starts at zero, which matches its DefaultValue attribute. Like column width, it
        ''' is stored without a range check.
        ''' </summary>
        Private m_Margin As Integer
        <DefaultValue(0)> _
        Public Property Margin() As Integer
            Get
                Return Me.m_Margin
            End Get
            Set(ByVal Value As Integer)
                If Me.m_Margin <> Value Then
                    Me.m_Margin = Value
                    RaiseEvent MarginChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The property is read-only and marked Content, so the designer writes out the column's
        ''' Width and TextAlign rather than creating a new column. This keeps the WithEvents wiring
        ''' to this instance intact.
        ''' </summary>
        Private WithEvents m_Column1 As New CIdentAreaColumn
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Column1() As CIdentAreaColumn
            Get
                Return Me.m_Column1
            End Get
        End Property

        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Line1() As CIdentAreaLine
            Get
                Return Me.m_Line1
            End Get
        End Property

        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Line2() As CIdentAreaLine
            Get
                Return Me.m_Line2
            End Get
        End Property

        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Line3() As CIdentAreaLine
            Get
                Return Me.m_Line3
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Each handler maps one source to a fixed index. For example, a change to Line2.Text
        ''' reaches m_Line2_TextChanged and is re-raised as TextChanged(2). Adding a line needs its
        ''' own WithEvents field, a read-only property and three handlers like these.
        ''' </summary>
        Private Sub m_Line1_LabelChanged() Handles m_Line1.LabelChanged
            RaiseEvent LabelChanged(1)
        End Sub

        Private Sub m_Line1_TextChanged() Handles m_Line1.TextChanged
            RaiseEvent TextChanged(1)
        End Sub

        Private Sub m_Line1_ToolTipTextChanged() Handles m_Line1.ToolTipTextChanged
            RaiseEvent ToolTipTextChanged(1)
        End Sub

        Private Sub m_Line2_LabelChanged() Handles m_Line2.LabelChanged
            RaiseEvent LabelChanged(2)
        End Sub

        Private Sub m_Line2_TextChanged() Handles m_Line2.TextChanged
            RaiseEvent TextChanged(2)
        End Sub

        Private Sub m_Line2_ToolTipTextChanged() Handles m_Line2.ToolTipTextChanged
            RaiseEvent ToolTipTextChanged(2)
        End Sub

        Private Sub m_Line3_LabelChanged() Handles m_Line3.LabelChanged
            RaiseEvent LabelChanged(3)
        End Sub

        Private Sub m_Line3_TextChanged() Handles m_Line3.TextChanged
            RaiseEvent TextChanged(3)
        End Sub

        Private Sub m_Line3_ToolTipTextChanged() Handles m_Line3.ToolTipTextChanged
            RaiseEvent ToolTipTextChanged(3)
        End Sub

        Private Sub m_Column1_TextAlignChanged() Handles m_Column1.TextAlignChanged
            RaiseEvent ColumnTextAlignChanged(1)
        End Sub

        Private Sub m_Column1_WidthChanged() Handles m_Column1.WidthChanged
            RaiseEvent ColumnWidthChanged(1)
        End Sub
    End Class

End Namespace
