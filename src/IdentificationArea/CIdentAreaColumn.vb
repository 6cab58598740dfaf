' Stores the width and text alignment of one identification-area column. A Friend event is raised
' only when a setter receives a value that differs from the stored one, so an owner in the same
' assembly, such as CIdentAreaInformation, can react. Assigning the current value raises nothing.
Imports System.ComponentModel

Namespace IdentificationArea
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class CIdentAreaColumn

        Friend Event WidthChanged()
        Friend Event TextAlignChanged()

#Region "Common properties of line"

        ''' <summary>
        ''' There is no range check, so a width of zero or a negative width is stored and reported
        ''' like any other value.
        ''' </summary>
        Private m_Width As Integer = 100
        <DefaultValue(100)> _
        Public Property Width() As Integer
            Get
                Return Me.m_Width
            End Get
            Set(ByVal Value As Integer)
                If Me.m_Width <> Value Then
                    Me.m_Width = Value
                    RaiseEvent WidthChanged()
                End If
            End Set
        End Property

        Private m_TextAlign As HorizontalContentAlignment = HorizontalContentAlignment.MiddleLeft
        <DefaultValue(GetType(HorizontalContentAlignment), "MiddleLeft")> _
        Public Property TextAlign() As HorizontalContentAlignment
            Get
                Return Me.m_TextAlign
            End Get
            Set(ByVal Value As HorizontalContentAlignment)
                If Me.m_TextAlign <> Value Then
                    Me.m_TextAlign = Value
                    RaiseEvent TextAlignChanged()
                End If
            End Set
        End Property
#End Region

    End Class

End Namespace
