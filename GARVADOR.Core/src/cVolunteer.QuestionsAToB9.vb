' Holds a block of yes/no answers and a person identifier for a volunteer record, each exposed as
' a property over a private backing field. Every setter follows the same path. It compares the
' incoming value with the stored one, and only on a real change does it store the value, record it
' in m_UpdateHash under the property's name, and raise that property's Changed event. m_UpdateHash
' is shared by all the setters here. After a series of edits it holds one entry per changed
' property, each with its latest value. Getters only read the field and never touch the hash.
Imports fenvibex.DataTools

Partial Public Class cVolunteer
    Implements IDatabaseObject


#Region " Public Events "
    ''' <summary>
    ''' Change notifications that follow the same "&lt;name&gt;Changed" naming pattern as the events
    ''' the setters below raise. Each is a plain EventHandler, so a handler receives the sender and
    ''' no old or new value.
    ''' </summary>
    Public Event f2specifyChanged As System.EventHandler
    Public Event questionf3Changed As System.EventHandler
    Public Event f3specifyChanged As System.EventHandler
    Public Event questionf4Changed As System.EventHandler
    Public Event f4specifyChanged As System.EventHandler
    Public Event questionf5Changed As System.EventHandler
    Public Event f5specifyChanged As System.EventHandler
    Public Event questionf6Changed As System.EventHandler
    Public Event f6specifyChanged As System.EventHandler
    Public Event questiong1Changed As System.EventHandler
    Public Event questiong2Changed As System.EventHandler
    Public Event questiong3Changed As System.EventHandler
    Public Event questiong4Changed As System.EventHandler
    Public Event questiong5Changed As System.EventHandler
    Public Event questiong6Changed As System.EventHandler
    Public Event questiong7Changed As System.EventHandler
    Public Event questiong8Changed As System.EventHandler
    Public Event rNewChanged As System.EventHandler
    Public Event rchangeChanged As System.EventHandler

#End Region

    ''' <summary>
    ''' Integer identifier. Assigning the value it already holds, for example 42 over 42, does
    ''' nothing, so neither the hash nor subscribers see a change.
    ''' </summary>
    Public Property PersonID() As Integer
        Get
            Return m_iPersonID
        End Get
        Set(ByVal Value As Integer)
            ' This inequality guard keeps m_UpdateHash limited to values that actually changed.
            ' Without it, every assignment, even a repeat, would be recorded and would raise an
            ' event.
            If m_iPersonID <> Value Then
                m_iPersonID = Value
                ' Checking for the key first means a later change updates the existing entry
                ' instead of adding the same key again. With 0, then 42, then 7, the hash ends up
                ' holding only PersonID = 7.
                If m_UpdateHash.ContainsKey("PersonID") Then
                    m_UpdateHash("PersonID") = m_iPersonID
                Else
                    m_UpdateHash.Add("PersonID", m_iPersonID)
                End If

                ' The event is raised only after both the field and the hash are updated, so a
                ' handler that reads PersonID or inspects the recorded changes sees the new value.
                RaiseEvent PersonIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' QuestionA1 through QuestionA10 are identical Boolean wrappers that differ only in their
    ''' backing field, hash key and event.
    ''' </summary>
    Public Property QuestionA1() As Boolean
        Get
            Return m_bQuestionA1
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA1 <> Value Then
                m_bQuestionA1 = Value
                ' Tracing false to true and back: the first set stores True under "QuestionA1" and
                ' the second overwrites it with False. The entry is not removed, so the key stays
                ' in the hash even though the answer has returned to where it started.
                If m_UpdateHash.ContainsKey("QuestionA1") Then
                    m_UpdateHash("QuestionA1") = m_bQuestionA1
                Else
                    m_UpdateHash.Add("QuestionA1", m_bQuestionA1)
                End If

                ' A new EventArgs is created for each raise and carries no data, so subscribers
                ' must read QuestionA1 to learn the new answer.
                RaiseEvent QuestionA1Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property QuestionA2() As Boolean
        Get
            Return m_bQuestionA2
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA2 <> Value Then
                m_bQuestionA2 = Value
                If m_UpdateHash.ContainsKey("QuestionA2") Then
                    m_UpdateHash("QuestionA2") = m_bQuestionA2
                Else
                    m_UpdateHash.Add("QuestionA2", m_bQuestionA2)
                End If

                RaiseEvent QuestionA2Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property QuestionA3() As Boolean
        Get
            Return m_bQuestionA3
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA3 <> Value Then
                m_bQuestionA3 = Value
                If m_UpdateHash.ContainsKey("QuestionA3") Then
                    m_UpdateHash("QuestionA3") = m_bQuestionA3
                Else
                    m_UpdateHash.Add("QuestionA3", m_bQuestionA3)
                End If

                RaiseEvent QuestionA3Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property QuestionA4() As Boolean
        Get
            Return m_bQuestionA4
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA4 <> Value Then
                m_bQuestionA4 = Value
                ' The key is a string literal separate from the property name. Renaming the
                ' property leaves the recorded key as "QuestionA4" unless this string is edited as
                ' well.
                If m_UpdateHash.ContainsKey("QuestionA4") Then
                    m_UpdateHash("QuestionA4") = m_bQuestionA4
                Else
                    m_UpdateHash.Add("QuestionA4", m_bQuestionA4)
                End If

                RaiseEvent QuestionA4Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property QuestionA5() As Boolean
        Get
            Return m_bQuestionA5
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA5 <> Value Then
                m_bQuestionA5 = Value
                If m_UpdateHash.ContainsKey("QuestionA5") Then
                    m_UpdateHash("QuestionA5") = m_bQuestionA5
                Else
                    m_UpdateHash.Add("QuestionA5", m_bQuestionA5)
                End If

                RaiseEvent QuestionA5Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property QuestionA6() As Boolean
        Get
            Return m_bQuestionA6
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA6 <> Value Then
                ' The field is assigned before the hash is touched, so the value written into
                ' m_UpdateHash is always the one just stored.
                m_bQuestionA6 = Value
                If m_UpdateHash.ContainsKey("QuestionA6") Then
                    m_UpdateHash("QuestionA6") = m_bQuestionA6
                Else
                    m_UpdateHash.Add("QuestionA6", m_bQuestionA6)
                End If

                RaiseEvent QuestionA6Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property QuestionA7() As Boolean
        Get
            Return m_bQuestionA7
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA7 <> Value Then
                m_bQuestionA7 = Value
                If m_UpdateHash.ContainsKey("QuestionA7") Then
                    m_UpdateHash("QuestionA7") = m_bQuestionA7
                Else
                    m_UpdateHash.Add("QuestionA7", m_bQuestionA7)
                End If

                RaiseEvent QuestionA7Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property QuestionA8() As Boolean
        Get
            Return m_bQuestionA8
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA8 <> Value Then
                m_bQuestionA8 = Value
                If m_UpdateHash.ContainsKey("QuestionA8") Then
                    m_UpdateHash("QuestionA8") = m_bQuestionA8
                Else
                    m_UpdateHash.Add("QuestionA8", m_bQuestionA8)
                End If

                RaiseEvent QuestionA8Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property QuestionA9() As Boolean
        Get
            Return m_bQuestionA9
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA9 <> Value Then
                m_bQuestionA9 = Value
                If m_UpdateHash.ContainsKey("QuestionA9") Then
                    m_UpdateHash("QuestionA9") = m_bQuestionA9
                Else
                    m_UpdateHash.Add("QuestionA9", m_bQuestionA9)
                End If

                RaiseEvent QuestionA9Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Last of the A series. Setting several answers in a row raises one event per changed answer,
    ''' in the order they are assigned, with no single combined notification.
    ''' </summary>
    Public Property QuestionA10() As Boolean
        Get
            Return m_bQuestionA10
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionA10 <> Value Then
                m_bQuestionA10 = Value
                If m_UpdateHash.ContainsKey("QuestionA10") Then
                    m_UpdateHash("QuestionA10") = m_bQuestionA10
                Else
                    m_UpdateHash.Add("QuestionA10", m_bQuestionA10)
                End If

                RaiseEvent QuestionA10Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property QuestionB1() As Boolean
        Get
            Return m_bQuestionB1
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionB1 <> Value Then
                m_bQuestionB1 = Value
                If m_UpdateHash.ContainsKey("QuestionB1") Then
                    m_UpdateHash("QuestionB1") = m_bQuestionB1
                Else
                    m_UpdateHash.Add("QuestionB1", m_bQuestionB1)
                End If

                RaiseEvent QuestionB1Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    ''' <summary>
    ''' The B answers use the same pattern, but their property names and hash keys mix casing, such
    ''' as "questionB2", "Questionb3" and "questionb4". Each key copies its property's spelling
    ''' exactly, so anything matching keys to properties has to use that same spelling.
    ''' </summary>
    Public Property questionB2() As Boolean
        Get
            Return m_bquestionB2
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionB2 <> Value Then
                m_bquestionB2 = Value
                If m_UpdateHash.ContainsKey("questionB2") Then
                    m_UpdateHash("questionB2") = m_bquestionB2
                Else
                    m_UpdateHash.Add("questionB2", m_bquestionB2)
                End If

                RaiseEvent questionB2Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property Questionb3() As Boolean
        Get
            Return m_bQuestionb3
        End Get
        Set(ByVal Value As Boolean)
            If m_bQuestionb3 <> Value Then
                m_bQuestionb3 = Value
                ' Here the key "Questionb3" has a capital Q and a lowercase b, matching this
                ' property rather than the lowercase "questionB2" above it.
                If m_UpdateHash.ContainsKey("Questionb3") Then
                    m_UpdateHash("Questionb3") = m_bQuestionb3
                Else
                    m_UpdateHash.Add("Questionb3", m_bQuestionb3)
                End If

                RaiseEvent Questionb3Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property questionb4() As Boolean
        Get
            Return m_bquestionb4
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionb4 <> Value Then
                m_bquestionb4 = Value
                If m_UpdateHash.ContainsKey("questionb4") Then
                    m_UpdateHash("questionb4") = m_bquestionb4
                Else
                    m_UpdateHash.Add("questionb4", m_bquestionb4)
                End If

                RaiseEvent questionb4Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property questionb5() As Boolean
        Get
            Return m_bquestionb5
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionb5 <> Value Then
                m_bquestionb5 = Value
                If m_UpdateHash.ContainsKey("questionb5") Then
                    m_UpdateHash("questionb5") = m_bquestionb5
                Else
                    m_UpdateHash.Add("questionb5", m_bquestionb5)
                End If

                RaiseEvent questionb5Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property questionb6() As Boolean
        Get
            Return m_bquestionb6
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionb6 <> Value Then
                m_bquestionb6 = Value
                If m_UpdateHash.ContainsKey("questionb6") Then
                    m_UpdateHash("questionb6") = m_bquestionb6
                Else
                    m_UpdateHash.Add("questionb6", m_bquestionb6)
                End If

                RaiseEvent questionb6Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property questionb7() As Boolean
        Get
            Return m_bquestionb7
        End Get
        Set(ByVal Value As Boolean)
            ' A Boolean compared with <> has only two outcomes here. Each assignment either flips
            ' the answer, records it and notifies subscribers, or leaves the field, the hash and
            ' subscribers untouched.
            If m_bquestionb7 <> Value Then
                m_bquestionb7 = Value
                If m_UpdateHash.ContainsKey("questionb7") Then
                    m_UpdateHash("questionb7") = m_bquestionb7
                Else
                    m_UpdateHash.Add("questionb7", m_bquestionb7)
                End If

                RaiseEvent questionb7Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    Public Property questionb8() As Boolean
        Get
            Return m_bquestionb8
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionb8 <> Value Then
                m_bquestionb8 = Value
                If m_UpdateHash.ContainsKey("questionb8") Then
                    m_UpdateHash("questionb8") = m_bquestionb8
                Else
                    m_UpdateHash.Add("questionb8", m_bquestionb8)
                End If

                RaiseEvent questionb8Changed(Me, New EventArgs)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Last property in this part. Like the others, it records only on change, so a questionb9 that
    ''' is never set to a different value never appears in m_UpdateHash.
    ''' </summary>
    Public Property questionb9() As Boolean
        Get
            Return m_bquestionb9
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionb9 <> Value Then
                m_bquestionb9 = Value
                If m_UpdateHash.ContainsKey("questionb9") Then
                    m_UpdateHash("questionb9") = m_bquestionb9
                Else
                    m_UpdateHash.Add("questionb9", m_bquestionb9)
                End If

                ' The event is raised from inside the change guard, so subscribers hear about
                ' questionb9 only when its stored answer actually flips.
                RaiseEvent questionb9Changed(Me, New EventArgs)
            End If
        End Set

    End Property

End Class
