' An ordered list of CToolBarButton that keeps each button's Index equal to its list position. It
' turns additions, insertions, removals and button property changes into Friend events for
' listeners in the same assembly. The collection is also its own enumerator: GetEnumerator clears
' the cursor and returns Me, and MoveNext advances by following the current button's Index.
' Buttons report their own changes by calling ChangeButton.
Namespace ToolBar

    Public Class CToolBarButtonCollection
        Inherits System.Collections.CollectionBase
        Implements System.Collections.IEnumerator

        ''' <summary>
        ''' The cursor is shared by the indexers, Add and enumeration, so reading an item during a
        ''' For Each moves the enumeration position.
        ''' </summary>
        Private m_curItem As CToolBarButton

        'constructor
        Public Sub New()
        End Sub

        Friend Event ButtonAdded(ByVal aButton As CToolBarButton)
        Friend Event ButtonChanged(ByVal aButton As CToolBarButton, ByVal aChangedEvent As CToolBarButton.ButtonChangedEvents)
        Friend Event ButtonRemoved(ByVal aIndex As Integer)
        Friend Event ButtonInserted(ByVal aButton As CToolBarButton)

        Default Public ReadOnly Property Item(ByVal aIndex As Integer) As CToolBarButton
            Get
                m_curItem = CType(List.Item(aIndex), CToolBarButton)
                Return m_curItem
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal aKey As String) As CToolBarButton
            Get
                For Each button As CToolBarButton In Me.List
                    ' String.Equals is an ordinal, case-sensitive match, and the first button with
                    ' that key wins. A key cleared to Nothing matches only Nothing.
                    If String.Equals(button.Key, aKey) Then
                        m_curItem = button
                        Return m_curItem
                    End If
                Next
                ' Reached when no button has the key. The exception carries the key as its actual
                ' value, with the default message.
                Throw New System.ArgumentOutOfRangeException("aKey", CType(aKey, Object), New System.ArgumentOutOfRangeException().Message)
            End Get
        End Property

        Public Function Add(ByVal aButton As CToolBarButton) As Integer
            Dim result As Integer = Me.List.Add(aButton)
            ' ButtonAdded fires before Index is assigned. For example, adding to a two-button list
            ' stores the button at 2, raises ButtonAdded while Index is still -1, then sets Index
            ' to 2, which raises IndexChanged.
            RaiseEvent ButtonAdded(aButton)
            aButton.Index = result
            m_curItem = aButton
            Return result
        End Function

        Public Sub Remove(ByVal aValue As CToolBarButton)
            ' Removal uses the button's stored Index, not its identity, so that Index must be
            ' current.
            RemoveAt(aValue.Index)
        End Sub

        Public Sub RemoveAt(ByVal aButtonIndex As Integer)
            List.RemoveAt(aButtonIndex)
            Dim i As Integer
            ' Example: removing position 1 from A0, B1, C2 leaves A and C, and the loop moves C
            ' from 2 to 1. The removed button keeps its old Index.
            For i = aButtonIndex To Me.List.Count - 1
                Dim button As CToolBarButton = CType(List.Item(i), CToolBarButton)
                button.Index -= 1
            Next i
            RaiseEvent ButtonRemoved(aButtonIndex)
        End Sub

        Public Sub Insert(ByVal aButtonIndex As Integer, ByVal aButton As CToolBarButton)
            ' Index is set before the button is in the list. Inserting at 1 into A0, B1 gives A,
            ' N, B, and the loop then moves B from 1 to 2.
            aButton.Index = aButtonIndex
            List.Insert(aButtonIndex, aButton)
            Dim i As Integer
            For i = aButtonIndex + 1 To Me.List.Count - 1
                Dim button As CToolBarButton = CType(List.Item(i), CToolBarButton)
                button.Index += 1
            Next i
            RaiseEvent ButtonInserted(aButton)
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator
            m_curItem = Nothing
            Return CType(Me, System.Collections.IEnumerator)
        End Function

        Public Sub ChangeButton(ByVal button As CToolBarButton, ByVal changedEvent As CToolBarButton.ButtonChangedEvents)
            RaiseEvent ButtonChanged(button, changedEvent)
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return m_curItem
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' With no current item, enumeration starts at position 0. After the last button the
            ' cursor resets to Nothing, so a further MoveNext restarts from the first button.
            If m_curItem Is Nothing Then
                If Me.List.Count = 0 Then Return False
                m_curItem = CType(List.Item(0), CToolBarButton)
                Return True
            ElseIf m_curItem.Index < Me.List.Count - 1 Then
                m_curItem = CType(List.Item(m_curItem.Index + 1), CToolBarButton)
                Return True
            Else
                m_curItem = Nothing
                Return False
            End If
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            m_curItem = Nothing
        End Sub
    End Class
End Namespace
