' Stores the label, text and tooltip text of one identification line and raises a separate Friend
' event whenever one of them changes. Each setter compares the old and new strings with StrComp,
' using the file's Option Compare setting, and only a nonzero result stores the new value and
' raises the event.
Imports System.ComponentModel

Namespace IdentificationArea
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class CIdentAreaLine

        Friend Event LabelChanged()
        Friend Event TextChanged()
        Friend Event ToolTipTextChanged()

        ''' <summary>
        ''' These constants feed both the field initializers and the DefaultValue attributes, so the
        ''' designer's idea of a default always matches the real starting value.
        ''' </summary>
        Private Const DEFAULT_LABEL As String = "Label"
        Private Const DEFAULT_TEXT As String = "Text"
        Private Const DEFAULT_TOOLTIPTEXT As String = ""

        Private m_Label As String = DEFAULT_LABEL
        Private m_Text As String = DEFAULT_TEXT
        Private m_ToolTipText As String = ""

#Region "Common properties of line"

        <DefaultValue(DEFAULT_LABEL)> _
        Public Property Label() As String
            Get
                Return Me.m_Label
            End Get
            Set(ByVal Value As String)
                ' StrComp treats Nothing like an empty string. For example, assigning Nothing
                ' while ToolTipText is empty raises no event and leaves the stored empty string
                ' unchanged.
                If StrComp(Me.m_Label, Value) <> 0 Then
                    Me.m_Label = Value
                    RaiseEvent LabelChanged()
                End If
            End Set
        End Property

        <DefaultValue(DEFAULT_TEXT)> _
        Public Property Text() As String
            Get
                Return Me.m_Text
            End Get
            Set(ByVal Value As String)
                If StrComp(Me.m_Text, Value) <> 0 Then
                    Me.m_Text = Value
                    RaiseEvent TextChanged()
                End If
            End Set
        End Property

        <DefaultValue(DEFAULT_TOOLTIPTEXT)> _
        Public Property ToolTipText() As String
            Get
                Return Me.m_ToolTipText
            End Get
            Set(ByVal Value As String)
                If StrComp(Me.m_ToolTipText, Value) <> 0 Then
                    Me.m_ToolTipText = Value
                    RaiseEvent ToolTipTextChanged()
                End If
            End Set
        End Property
#End Region
    End Class

End Namespace
