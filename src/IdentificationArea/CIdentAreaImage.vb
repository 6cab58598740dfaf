Imports System.ComponentModel
Imports MIDETRA.DTM.GUI.Interface.Remoting

Namespace IdentificationArea
    ''' <summary>
    ''' Holds an image and a URL for the identification area, raising ImageChanged or URLChanged
    ''' when either changes.
    ''' </summary>
    <TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class CIdentAreaImage
        Inherits System.ComponentModel.Component

        Friend Event URLChanged()
        Friend Event ImageChanged()

        Public Sub New(ByVal Container As System.ComponentModel.IContainer)
            ' Runs the parameterless constructor first, so components exists before the container
            ' adopts this component. A Nothing container throws.
            MyClass.New()

            'Erforderlich für die Unterstützung des Windows Form-Designers
            Container.Add(Me)
        End Sub

        Public Sub New()
            MyBase.New()

            'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            'Fügen Sie eine beliebige Initialisierung nach dem InitializeComponent()-Aufruf hinzu.
        End Sub

        'Component überschreibt den Löschvorgang und bereinigt die Komponentenliste.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                ' Disposes the image held at that moment, so this component owns whatever was
                ' assigned last. Replacing Image does not dispose the previous one.
                If Not (Me.m_Image Is Nothing) Then
                    Me.m_Image.Dispose()
                End If
                Me.m_Image = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Erforderlich für den Windows Form-Designer
        Private components As System.ComponentModel.IContainer

        'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
        'Das Bearbeiten der Prozedur ist mit dem Windows Form-Designer möglich.  
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container

        End Sub

        Private m_Image As System.Drawing.Image = Nothing

        Public Property Image() As System.Drawing.Image
            Get
                Return Me.m_Image
            End Get
            Set(ByVal Value As System.Drawing.Image)
                ' Compares by reference, so a different Image object always raises ImageChanged,
                ' even if its content is identical.
                If Not Object.ReferenceEquals(Me.m_Image, Value) Then
                    Me.m_Image = Value
                    RaiseEvent ImageChanged()
                End If
            End Set
        End Property

        Private m_URL As String = ""
        <DefaultValue("")> _
        Public Property URL() As String
            Get
                Return Me.m_URL
            End Get
            Set(ByVal Value As String)
                If StrComp(Me.m_URL, Value) <> 0 Then
                    Me.m_URL = Value
                    RaiseEvent URLChanged()
                End If
            End Set
        End Property
    End Class

End Namespace
