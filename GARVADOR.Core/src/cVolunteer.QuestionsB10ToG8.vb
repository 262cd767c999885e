' Exposes a series of Boolean answer flags, several String companion fields, two more Boolean
' flags, and read-only ID and status values, each backed by a private field declared elsewhere in
' the partial class. Every writable property follows the same path: its setter compares the
' incoming value with its field and, only on a real difference, stores the value, writes it into
' m_UpdateHash under a key equal to the property's name, and raises that property's own Changed
' event. m_UpdateHash is the state all setters share, and HasChanges reads its Count. HID and
' IsNew only read their fields and take no part in change tracking.
Imports fenvibex.DataTools

Partial Public Class cVolunteer
    Implements IDatabaseObject

    #Region "Properties"
    ''' <summary>
    ''' The getter returns the backing field. The setter does nothing when the value equals the
    ''' field; otherwise it stores the value, records it, and raises the event. Every later writable
    ''' property repeats these steps, differing only in its field, its key string and its event.
    ''' </summary>
    Public Property questionb10() As Boolean
        Get
            Return m_bquestionb10
        End Get
        Set(ByVal Value As Boolean)
            ' The equality guard stops repeated assignments of the same value from adding an entry
            ' or firing the event. For example, if the field is True and True is assigned again,
            ' nothing is recorded, no event fires, and HasChanges keeps whatever value it had.
            If m_bquestionb10 <> Value Then
                ' The field is assigned before the hash write because the hash receives the field
                ' rather than Value. Swapping the two lines would record the old value under the
                ' key.
                m_bquestionb10 = Value

                ' This branch keeps one entry per key. A second change to the same property
                ' overwrites the existing entry instead of calling Add for a key that is already
                ' present.
                If m_UpdateHash.ContainsKey("questionb10") Then
                    m_UpdateHash("questionb10") = m_bquestionb10
                Else
                    ' Add runs only on the first recorded change of this property, so Count grows
                    ' by one per distinct changed property, not per assignment.
                    m_UpdateHash.Add("questionb10", m_bquestionb10)
                End If

                ' The event is raised last, after both the field and the hash are updated, so
                ' handlers that read the property or HasChanges see the new state. Handlers run
                ' synchronously, and an exception thrown by one propagates out of the setter with
                ' the change already recorded.
                RaiseEvent questionb10Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Worked example: the field is False and True is assigned, so an entry is added and Count
    ''' becomes 1. Assigning False then overwrites the same key with False and Count stays 1.
    ''' HasChanges therefore stays True even though the value is back where it started, and two
    ''' events were raised.
    ''' </summary>
    Public Property questionb11() As Boolean
        Get
            Return m_bquestionb11
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionb11 <> Value Then
                m_bquestionb11 = Value

                ' The key string literal is the only link between this entry and the property.
                ' Keys are matched exactly, so a different spelling here would create a second,
                ' separate key.
                If m_UpdateHash.ContainsKey("questionb11") Then
                    m_UpdateHash("questionb11") = m_bquestionb11
                Else
                    m_UpdateHash.Add("questionb11", m_bquestionb11)
                End If

                RaiseEvent questionb11Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' While the field holds False, assigning False records nothing. A property that is never set
    ''' to a value different from its field never appears in m_UpdateHash.
    ''' </summary>
    Public Property questionc1() As Boolean
        Get
            Return m_bquestionc1
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionc1 <> Value Then
                m_bquestionc1 = Value

                If m_UpdateHash.ContainsKey("questionc1") Then
                    m_UpdateHash("questionc1") = m_bquestionc1
                Else
                    m_UpdateHash.Add("questionc1", m_bquestionc1)
                End If

                ' Each property raises its own event and this file has no shared change event, so
                ' a listener must subscribe separately to each property it cares about.
                RaiseEvent questionc1Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questionc2() As Boolean
        Get
            Return m_bquestionc2
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionc2 <> Value Then
                m_bquestionc2 = Value

                If m_UpdateHash.ContainsKey("questionc2") Then
                    m_UpdateHash("questionc2") = m_bquestionc2
                Else
                    m_UpdateHash.Add("questionc2", m_bquestionc2)
                End If

                ' A fresh System.EventArgs carries no data. Handlers learn the new value only by
                ' reading the property from the sender.
                RaiseEvent questionc2Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' m_UpdateHash is dereferenced on every real change, so it must exist before any setter
    ''' receives a differing value. If it is Nothing, a NullReferenceException is thrown after the
    ''' field already holds the new value.
    ''' </summary>
    Public Property questionc3() As Boolean
        Get
            Return m_bquestionc3
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionc3 <> Value Then
                m_bquestionc3 = Value

                If m_UpdateHash.ContainsKey("questionc3") Then
                    m_UpdateHash("questionc3") = m_bquestionc3
                Else
                    m_UpdateHash.Add("questionc3", m_bquestionc3)
                End If

                ' The sender passed is Me, so one handler attached to several instances can tell
                ' which instance changed.
                RaiseEvent questionc3Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questionc4() As Boolean
        Get
            Return m_bquestionc4
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionc4 <> Value Then
                m_bquestionc4 = Value

                If m_UpdateHash.ContainsKey("questionc4") Then
                    m_UpdateHash("questionc4") = m_bquestionc4
                Else
                    m_UpdateHash.Add("questionc4", m_bquestionc4)
                End If

                ' RaiseEvent with no attached handlers does nothing, so the field and hash update
                ' the same way whether or not anyone listens.
                RaiseEvent questionc4Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reading a property has no side effect, so only assignments through setters mark anything as
    ''' changed.
    ''' </summary>
    Public Property questionc5() As Boolean
        Get
            Return m_bquestionc5
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionc5 <> Value Then
                m_bquestionc5 = Value

                If m_UpdateHash.ContainsKey("questionc5") Then
                    m_UpdateHash("questionc5") = m_bquestionc5
                Else
                    m_UpdateHash.Add("questionc5", m_bquestionc5)
                End If

                ' A handler that assigns this property again re-enters the setter. The same value
                ' is a no-op because the field already holds it, while a different value records
                ' again and raises a nested event before the outer RaiseEvent returns.
                RaiseEvent questionc5Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questionc6() As Boolean
        Get
            Return m_bquestionc6
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionc6 <> Value Then
                m_bquestionc6 = Value

                If m_UpdateHash.ContainsKey("questionc6") Then
                    m_UpdateHash("questionc6") = m_bquestionc6
                Else
                    m_UpdateHash.Add("questionc6", m_bquestionc6)
                End If

                RaiseEvent questionc6Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' These properties share no state with one another except m_UpdateHash. Setting one never
    ''' alters another's field or entry.
    ''' </summary>
    Public Property questiond1() As Boolean
        Get
            Return m_bquestiond1
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiond1 <> Value Then
                m_bquestiond1 = Value

                If m_UpdateHash.ContainsKey("questiond1") Then
                    m_UpdateHash("questiond1") = m_bquestiond1
                Else
                    m_UpdateHash.Add("questiond1", m_bquestiond1)
                End If

                RaiseEvent questiond1Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiond2() As Boolean
        Get
            Return m_bquestiond2
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiond2 <> Value Then
                m_bquestiond2 = Value

                If m_UpdateHash.ContainsKey("questiond2") Then
                    m_UpdateHash("questiond2") = m_bquestiond2
                Else
                    m_UpdateHash.Add("questiond2", m_bquestiond2)
                End If

                RaiseEvent questiond2Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' On every change the entry value under "questiond3" is overwritten with the latest value. The
    ''' hash holds no history of earlier values.
    ''' </summary>
    Public Property questiond3() As Boolean
        Get
            Return m_bquestiond3
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiond3 <> Value Then
                m_bquestiond3 = Value

                If m_UpdateHash.ContainsKey("questiond3") Then
                    m_UpdateHash("questiond3") = m_bquestiond3
                Else
                    m_UpdateHash.Add("questiond3", m_bquestiond3)
                End If

                RaiseEvent questiond3Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiond4() As Boolean
        Get
            Return m_bquestiond4
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiond4 <> Value Then
                m_bquestiond4 = Value

                If m_UpdateHash.ContainsKey("questiond4") Then
                    m_UpdateHash("questiond4") = m_bquestiond4
                Else
                    m_UpdateHash.Add("questiond4", m_bquestiond4)
                End If

                RaiseEvent questiond4Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiond5() As Boolean
        Get
            Return m_bquestiond5
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiond5 <> Value Then
                m_bquestiond5 = Value

                If m_UpdateHash.ContainsKey("questiond5") Then
                    m_UpdateHash("questiond5") = m_bquestiond5
                Else
                    m_UpdateHash.Add("questiond5", m_bquestiond5)
                End If

                RaiseEvent questiond5Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiond6() As Boolean
        Get
            Return m_bquestiond6
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiond6 <> Value Then
                m_bquestiond6 = Value

                If m_UpdateHash.ContainsKey("questiond6") Then
                    m_UpdateHash("questiond6") = m_bquestiond6
                Else
                    m_UpdateHash.Add("questiond6", m_bquestiond6)
                End If

                RaiseEvent questiond6Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Booleans compare with a plain value comparison, so only a True-to-False or False-to-True
    ''' flip counts. Each flip produces exactly one entry update and one event.
    ''' </summary>
    Public Property questione1() As Boolean
        Get
            Return m_bquestione1
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione1 <> Value Then
                m_bquestione1 = Value

                If m_UpdateHash.ContainsKey("questione1") Then
                    m_UpdateHash("questione1") = m_bquestione1
                Else
                    m_UpdateHash.Add("questione1", m_bquestione1)
                End If

                RaiseEvent questione1Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione2() As Boolean
        Get
            Return m_bquestione2
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione2 <> Value Then
                m_bquestione2 = Value

                If m_UpdateHash.ContainsKey("questione2") Then
                    m_UpdateHash("questione2") = m_bquestione2
                Else
                    m_UpdateHash.Add("questione2", m_bquestione2)
                End If

                RaiseEvent questione2Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione3() As Boolean
        Get
            Return m_bquestione3
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione3 <> Value Then
                m_bquestione3 = Value

                If m_UpdateHash.ContainsKey("questione3") Then
                    m_UpdateHash("questione3") = m_bquestione3
                Else
                    m_UpdateHash.Add("questione3", m_bquestione3)
                End If

                RaiseEvent questione3Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Else-branch Add and the indexer assignment store the same field value. Either path
    ''' leaves the key mapped to the current value of m_bquestione4.
    ''' </summary>
    Public Property questione4() As Boolean
        Get
            Return m_bquestione4
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione4 <> Value Then
                m_bquestione4 = Value

                If m_UpdateHash.ContainsKey("questione4") Then
                    m_UpdateHash("questione4") = m_bquestione4
                Else
                    m_UpdateHash.Add("questione4", m_bquestione4)
                End If

                RaiseEvent questione4Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione6() As Boolean
        Get
            Return m_bquestione6
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione6 <> Value Then
                m_bquestione6 = Value

                If m_UpdateHash.ContainsKey("questione6") Then
                    m_UpdateHash("questione6") = m_bquestione6
                Else
                    m_UpdateHash.Add("questione6", m_bquestione6)
                End If

                RaiseEvent questione6Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione7() As Boolean
        Get
            Return m_bquestione7
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione7 <> Value Then
                m_bquestione7 = Value

                If m_UpdateHash.ContainsKey("questione7") Then
                    m_UpdateHash("questione7") = m_bquestione7
                Else
                    m_UpdateHash.Add("questione7", m_bquestione7)
                End If

                RaiseEvent questione7Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione8() As Boolean
        Get
            Return m_bquestione8
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione8 <> Value Then
                m_bquestione8 = Value

                If m_UpdateHash.ContainsKey("questione8") Then
                    m_UpdateHash("questione8") = m_bquestione8
                Else
                    m_UpdateHash.Add("questione8", m_bquestione8)
                End If

                RaiseEvent questione8Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning several of these properties in sequence raises their events in the order of
    ''' assignment, one per actual change, each after its own entry is written.
    ''' </summary>
    Public Property questione9() As Boolean
        Get
            Return m_bquestione9
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione9 <> Value Then
                m_bquestione9 = Value

                If m_UpdateHash.ContainsKey("questione9") Then
                    m_UpdateHash("questione9") = m_bquestione9
                Else
                    m_UpdateHash.Add("questione9", m_bquestione9)
                End If

                RaiseEvent questione9Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione10() As Boolean
        Get
            Return m_bquestione10
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione10 <> Value Then
                m_bquestione10 = Value

                If m_UpdateHash.ContainsKey("questione10") Then
                    m_UpdateHash("questione10") = m_bquestione10
                Else
                    m_UpdateHash.Add("questione10", m_bquestione10)
                End If

                RaiseEvent questione10Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione11() As Boolean
        Get
            Return m_bquestione11
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione11 <> Value Then
                m_bquestione11 = Value

                If m_UpdateHash.ContainsKey("questione11") Then
                    m_UpdateHash("questione11") = m_bquestione11
                Else
                    m_UpdateHash.Add("questione11", m_bquestione11)
                End If

                RaiseEvent questione11Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione12() As Boolean
        Get
            Return m_bquestione12
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione12 <> Value Then
                m_bquestione12 = Value

                If m_UpdateHash.ContainsKey("questione12") Then
                    m_UpdateHash("questione12") = m_bquestione12
                Else
                    m_UpdateHash.Add("questione12", m_bquestione12)
                End If

                RaiseEvent questione12Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione13() As Boolean
        Get
            Return m_bquestione13
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione13 <> Value Then
                m_bquestione13 = Value

                If m_UpdateHash.ContainsKey("questione13") Then
                    m_UpdateHash("questione13") = m_bquestione13
                Else
                    m_UpdateHash.Add("questione13", m_bquestione13)
                End If

                RaiseEvent questione13Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione14() As Boolean
        Get
            Return m_bquestione14
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione14 <> Value Then
                m_bquestione14 = Value

                If m_UpdateHash.ContainsKey("questione14") Then
                    m_UpdateHash("questione14") = m_bquestione14
                Else
                    m_UpdateHash.Add("questione14", m_bquestione14)
                End If

                RaiseEvent questione14Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questione15() As Boolean
        Get
            Return m_bquestione15
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestione15 <> Value Then
                m_bquestione15 = Value

                If m_UpdateHash.ContainsKey("questione15") Then
                    m_UpdateHash("questione15") = m_bquestione15
                Else
                    m_UpdateHash.Add("questione15", m_bquestione15)
                End If

                RaiseEvent questione15Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' questionf1 and f1specify are tracked under separate keys. Changing both adds two entries and
    ''' raises two distinct events, in whatever order the caller assigns them.
    ''' </summary>
    Public Property questionf1() As Boolean
        Get
            Return m_bquestionf1
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionf1 <> Value Then
                m_bquestionf1 = Value

                If m_UpdateHash.ContainsKey("questionf1") Then
                    m_UpdateHash("questionf1") = m_bquestionf1
                Else
                    m_UpdateHash.Add("questionf1", m_bquestionf1)
                End If

                RaiseEvent questionf1Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The String setter uses Visual Basic's string &lt;&gt; operator, which treats Nothing and ""
    ''' as equal. Changing Nothing to "" or back therefore records nothing and raises no event, and
    ''' case sensitivity follows the project's Option Compare setting.
    ''' </summary>
    Public Property f1specify() As String
        Get
            Return m_sf1specify
        End Get
        Set(ByVal Value As String)
            ' Example: the field is Nothing and "x" is assigned, so "x" is recorded. Assigning ""
            ' afterward overwrites the same key with "" and Count does not change.
            If m_sf1specify <> Value Then
                m_sf1specify = Value

                If m_UpdateHash.ContainsKey("f1specify") Then
                    ' Strings are immutable, so the recorded entry can change only through this
                    ' overwrite when the property is assigned again.
                    m_UpdateHash("f1specify") = m_sf1specify
                Else
                    m_UpdateHash.Add("f1specify", m_sf1specify)
                End If

                RaiseEvent f1specifyChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questionf2() As Boolean
        Get
            Return m_bquestionf2
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionf2 <> Value Then
                m_bquestionf2 = Value

                If m_UpdateHash.ContainsKey("questionf2") Then
                    m_UpdateHash("questionf2") = m_bquestionf2
                Else
                    m_UpdateHash.Add("questionf2", m_bquestionf2)
                End If

                RaiseEvent questionf2Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' f2specify is paired with questionf2 only by name. The setter never consults questionf2, so
    ''' text can be recorded while the flag is False, and vice versa.
    ''' </summary>
    Public Property f2specify() As String
        Get
            Return m_sf2specify
        End Get
        Set(ByVal Value As String)
            ' The same guard applies as for f1specify: a change between Nothing and "" is not a
            ' difference, so no key is added for it.
            If m_sf2specify <> Value Then
                m_sf2specify = Value

                If m_UpdateHash.ContainsKey("f2specify") Then
                    m_UpdateHash("f2specify") = m_sf2specify
                Else
                    m_UpdateHash.Add("f2specify", m_sf2specify)
                End If

                RaiseEvent f2specifyChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questionf3() As Boolean
        Get
            Return m_bquestionf3
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionf3 <> Value Then
                m_bquestionf3 = Value

                If m_UpdateHash.ContainsKey("questionf3") Then
                    m_UpdateHash("questionf3") = m_bquestionf3
                Else
                    m_UpdateHash.Add("questionf3", m_bquestionf3)
                End If

                RaiseEvent questionf3Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property f3specify() As String
        Get
            Return m_sf3specify
        End Get
        Set(ByVal Value As String)
            If m_sf3specify <> Value Then
                m_sf3specify = Value

                If m_UpdateHash.ContainsKey("f3specify") Then
                    m_UpdateHash("f3specify") = m_sf3specify
                Else
                    m_UpdateHash.Add("f3specify", m_sf3specify)
                End If

                RaiseEvent f3specifyChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' questionf4 and f4specify can each be changed independently. Setting only the text adds only
    ''' the "f4specify" key.
    ''' </summary>
    Public Property questionf4() As Boolean
        Get
            Return m_bquestionf4
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionf4 <> Value Then
                m_bquestionf4 = Value

                If m_UpdateHash.ContainsKey("questionf4") Then
                    m_UpdateHash("questionf4") = m_bquestionf4
                Else
                    m_UpdateHash.Add("questionf4", m_bquestionf4)
                End If

                RaiseEvent questionf4Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property f4specify() As String
        Get
            Return m_sf4specify
        End Get
        Set(ByVal Value As String)
            If m_sf4specify <> Value Then
                m_sf4specify = Value

                If m_UpdateHash.ContainsKey("f4specify") Then
                    m_UpdateHash("f4specify") = m_sf4specify
                Else
                    m_UpdateHash.Add("f4specify", m_sf4specify)
                End If

                RaiseEvent f4specifyChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questionf5() As Boolean
        Get
            Return m_bquestionf5
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionf5 <> Value Then
                m_bquestionf5 = Value

                If m_UpdateHash.ContainsKey("questionf5") Then
                    m_UpdateHash("questionf5") = m_bquestionf5
                Else
                    m_UpdateHash.Add("questionf5", m_bquestionf5)
                End If

                RaiseEvent questionf5Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property f5specify() As String
        Get
            Return m_sf5specify
        End Get
        Set(ByVal Value As String)
            If m_sf5specify <> Value Then
                m_sf5specify = Value

                If m_UpdateHash.ContainsKey("f5specify") Then
                    m_UpdateHash("f5specify") = m_sf5specify
                Else
                    m_UpdateHash.Add("f5specify", m_sf5specify)
                End If

                RaiseEvent f5specifyChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questionf6() As Boolean
        Get
            Return m_bquestionf6
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestionf6 <> Value Then
                m_bquestionf6 = Value

                If m_UpdateHash.ContainsKey("questionf6") Then
                    m_UpdateHash("questionf6") = m_bquestionf6
                Else
                    m_UpdateHash.Add("questionf6", m_bquestionf6)
                End If

                RaiseEvent questionf6Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property f6specify() As String
        Get
            Return m_sf6specify
        End Get
        Set(ByVal Value As String)
            If m_sf6specify <> Value Then
                m_sf6specify = Value

                If m_UpdateHash.ContainsKey("f6specify") Then
                    m_UpdateHash("f6specify") = m_sf6specify
                Else
                    m_UpdateHash.Add("f6specify", m_sf6specify)
                End If

                RaiseEvent f6specifyChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assignment order across properties is not kept. m_UpdateHash stores only the latest value
    ''' per key, so a consumer cannot tell which property changed first or how many times each one
    ''' changed.
    ''' </summary>
    Public Property questiong1() As Boolean
        Get
            Return m_bquestiong1
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong1 <> Value Then
                m_bquestiong1 = Value

                If m_UpdateHash.ContainsKey("questiong1") Then
                    m_UpdateHash("questiong1") = m_bquestiong1
                Else
                    m_UpdateHash.Add("questiong1", m_bquestiong1)
                End If

                RaiseEvent questiong1Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiong2() As Boolean
        Get
            Return m_bquestiong2
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong2 <> Value Then
                m_bquestiong2 = Value

                If m_UpdateHash.ContainsKey("questiong2") Then
                    m_UpdateHash("questiong2") = m_bquestiong2
                Else
                    m_UpdateHash.Add("questiong2", m_bquestiong2)
                End If

                RaiseEvent questiong2Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiong3() As Boolean
        Get
            Return m_bquestiong3
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong3 <> Value Then
                m_bquestiong3 = Value

                If m_UpdateHash.ContainsKey("questiong3") Then
                    m_UpdateHash("questiong3") = m_bquestiong3
                Else
                    m_UpdateHash.Add("questiong3", m_bquestiong3)
                End If

                RaiseEvent questiong3Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiong4() As Boolean
        Get
            Return m_bquestiong4
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong4 <> Value Then
                m_bquestiong4 = Value

                If m_UpdateHash.ContainsKey("questiong4") Then
                    m_UpdateHash("questiong4") = m_bquestiong4
                Else
                    m_UpdateHash.Add("questiong4", m_bquestiong4)
                End If

                RaiseEvent questiong4Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiong5() As Boolean
        Get
            Return m_bquestiong5
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong5 <> Value Then
                m_bquestiong5 = Value

                If m_UpdateHash.ContainsKey("questiong5") Then
                    m_UpdateHash("questiong5") = m_bquestiong5
                Else
                    m_UpdateHash.Add("questiong5", m_bquestiong5)
                End If

                RaiseEvent questiong5Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiong6() As Boolean
        Get
            Return m_bquestiong6
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong6 <> Value Then
                m_bquestiong6 = Value

                If m_UpdateHash.ContainsKey("questiong6") Then
                    m_UpdateHash("questiong6") = m_bquestiong6
                Else
                    m_UpdateHash.Add("questiong6", m_bquestiong6)
                End If

                RaiseEvent questiong6Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public Property questiong7() As Boolean
        Get
            Return m_bquestiong7
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong7 <> Value Then
                m_bquestiong7 = Value

                If m_UpdateHash.ContainsKey("questiong7") Then
                    m_UpdateHash("questiong7") = m_bquestiong7
                Else
                    m_UpdateHash.Add("questiong7", m_bquestiong7)
                End If

                RaiseEvent questiong7Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the others, this setter writes under a key that is identical to its property name,
    ''' including its lowercase spelling.
    ''' </summary>
    Public Property questiong8() As Boolean
        Get
            Return m_bquestiong8
        End Get
        Set(ByVal Value As Boolean)
            If m_bquestiong8 <> Value Then
                m_bquestiong8 = Value

                If m_UpdateHash.ContainsKey("questiong8") Then
                    m_UpdateHash("questiong8") = m_bquestiong8
                Else
                    m_UpdateHash.Add("questiong8", m_bquestiong8)
                End If

                RaiseEvent questiong8Changed(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' HID has no setter, so it never enters m_UpdateHash through this code. A change to m_iHID
    ''' does not affect HasChanges and raises no event.
    ''' </summary>
    Public ReadOnly Property HID() As Integer
        Get
            Return m_iHID
        End Get
    End Property

    ''' <summary>
    ''' rNew is tracked exactly like the answer flags. It is independent of IsNew: this setter never
    ''' touches m_bIsNew, and IsNew never reads m_brNew.
    ''' </summary>
    Public Property rNew() As Boolean
        Get
            Return m_brNew
        End Get
        Set(ByVal Value As Boolean)
            If m_brNew <> Value Then
                m_brNew = Value

                If m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash("rNew") = m_brNew
                Else
                    m_UpdateHash.Add("rNew", m_brNew)
                End If

                RaiseEvent rNewChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' rchange is recorded in m_UpdateHash like every other writable property, so assigning it a
    ''' different value by itself makes HasChanges True.
    ''' </summary>
    Public Property rchange() As Boolean
        Get
            Return m_brchange
        End Get
        Set(ByVal Value As Boolean)
            If m_brchange <> Value Then
                m_brchange = Value

                If m_UpdateHash.ContainsKey("rchange") Then
                    m_UpdateHash("rchange") = m_brchange
                Else
                    m_UpdateHash.Add("rchange", m_brchange)
                End If

                RaiseEvent rchangeChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property


    ''' <summary>
    ''' IsNew returns m_bIsNew, which has no setter here and is not derived from m_UpdateHash. A
    ''' record can report IsNew with no recorded changes, or recorded changes without IsNew.
    ''' </summary>
    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' HasChanges is computed on every read from the hash's Count, with no cached flag. For
    ''' example, after questionc1 and f1specify each change once, Count is 2 and the result is True;
    ''' before any change, Count is 0 and the result is False.
    ''' </summary>
    Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' The test counts keys and does not compare values with any stored originals. An entry
            ' whose value was set back to where it started still counts, since nothing here
            ' removes entries.
            Return (m_UpdateHash.Count <> 0)
        End Get
    End Property

    #End Region

End Class
