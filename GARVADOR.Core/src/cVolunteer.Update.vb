' Persistence and display members for a volunteer record kept in the [Volunteer] table and keyed
' by HID. ToString renders every field as one line of text, and Update hashes that text after a
' successful write to record the saved state. Update writes only the columns queued in
' m_UpdateHash as a single UPDATE statement, and can first reload the row to detect changes made
' elsewhere. Clear resets the in-memory record to defaults, and Delete removes the row by HID;
' both leave the object marked as new.
Imports System.Text
Imports fenvibex.DataTools

Partial Public Class cVolunteer
	Implements IDatabaseObject


    ''' <summary>
    ''' Builds a "Name: value" line for each field, headed by the type name. After a successful
    ''' Update this text is hashed into m_OriginalHashCode, so adding, removing or reformatting a
    ''' line here changes that stored hash.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString

        Dim s As StringBuilder, vbcrlf As String

        ' The environment's line break is used, so the text and its hash can differ between
        ' platforms.
        vbcrlf = System.Environment.NewLine
        s = New StringBuilder("GARVADOR.Core::cVolunteer" & vbcrlf)

        s.Append("PersonID: " & CStr(PersonID) & vbcrlf)
        s.Append("QuestionA1: " & CStr(QuestionA1) & vbcrlf)
        s.Append("QuestionA2: " & CStr(QuestionA2) & vbcrlf)
        s.Append("QuestionA3: " & CStr(QuestionA3) & vbcrlf)
        s.Append("QuestionA4: " & CStr(QuestionA4) & vbcrlf)
        s.Append("QuestionA5: " & CStr(QuestionA5) & vbcrlf)
        s.Append("QuestionA6: " & CStr(QuestionA6) & vbcrlf)
        s.Append("QuestionA7: " & CStr(QuestionA7) & vbcrlf)
        s.Append("QuestionA8: " & CStr(QuestionA8) & vbcrlf)
        s.Append("QuestionA9: " & CStr(QuestionA9) & vbcrlf)
        s.Append("QuestionA10: " & CStr(QuestionA10) & vbcrlf)
        s.Append("QuestionB1: " & CStr(QuestionB1) & vbcrlf)
        s.Append("questionB2: " & CStr(questionB2) & vbcrlf)
        s.Append("Questionb3: " & CStr(Questionb3) & vbcrlf)
        s.Append("questionb4: " & CStr(questionb4) & vbcrlf)
        s.Append("questionb5: " & CStr(questionb5) & vbcrlf)
        s.Append("questionb6: " & CStr(questionb6) & vbcrlf)
        s.Append("questionb7: " & CStr(questionb7) & vbcrlf)
        s.Append("questionb8: " & CStr(questionb8) & vbcrlf)
        s.Append("questionb9: " & CStr(questionb9) & vbcrlf)
        s.Append("questionb10: " & CStr(questionb10) & vbcrlf)
        s.Append("questionb11: " & CStr(questionb11) & vbcrlf)
        s.Append("questionc1: " & CStr(questionc1) & vbcrlf)
        s.Append("questionc2: " & CStr(questionc2) & vbcrlf)
        s.Append("questionc3: " & CStr(questionc3) & vbcrlf)
        s.Append("questionc4: " & CStr(questionc4) & vbcrlf)
        s.Append("questionc5: " & CStr(questionc5) & vbcrlf)
        s.Append("questionc6: " & CStr(questionc6) & vbcrlf)
        s.Append("questiond1: " & CStr(questiond1) & vbcrlf)
        s.Append("questiond2: " & CStr(questiond2) & vbcrlf)
        s.Append("questiond3: " & CStr(questiond3) & vbcrlf)
        s.Append("questiond4: " & CStr(questiond4) & vbcrlf)
        s.Append("questiond5: " & CStr(questiond5) & vbcrlf)
        s.Append("questiond6: " & CStr(questiond6) & vbcrlf)
        s.Append("questione1: " & CStr(questione1) & vbcrlf)
        s.Append("questione2: " & CStr(questione2) & vbcrlf)
        s.Append("questione3: " & CStr(questione3) & vbcrlf)
        s.Append("questione4: " & CStr(questione4) & vbcrlf)
        s.Append("questione6: " & CStr(questione6) & vbcrlf)
        s.Append("questione7: " & CStr(questione7) & vbcrlf)
        s.Append("questione8: " & CStr(questione8) & vbcrlf)
        s.Append("questione9: " & CStr(questione9) & vbcrlf)
        s.Append("questione10: " & CStr(questione10) & vbcrlf)
        s.Append("questione11: " & CStr(questione11) & vbcrlf)
        s.Append("questione12: " & CStr(questione12) & vbcrlf)
        s.Append("questione13: " & CStr(questione13) & vbcrlf)
        s.Append("questione14: " & CStr(questione14) & vbcrlf)
        s.Append("questione15: " & CStr(questione15) & vbcrlf)
        s.Append("questionf1: " & CStr(questionf1) & vbcrlf)
        ' The specify fields are strings and are appended without CStr.
        s.Append("f1specify: " & f1specify & vbcrlf)
        s.Append("questionf2: " & CStr(questionf2) & vbcrlf)
        s.Append("f2specify: " & f2specify & vbcrlf)
        s.Append("questionf3: " & CStr(questionf3) & vbcrlf)
        s.Append("f3specify: " & f3specify & vbcrlf)
        s.Append("questionf4: " & CStr(questionf4) & vbcrlf)
        s.Append("f4specify: " & f4specify & vbcrlf)
        s.Append("questionf5: " & CStr(questionf5) & vbcrlf)
        s.Append("f5specify: " & f5specify & vbcrlf)
        s.Append("questionf6: " & CStr(questionf6) & vbcrlf)
        s.Append("f6specify: " & f6specify & vbcrlf)
        s.Append("questiong1: " & CStr(questiong1) & vbcrlf)
        s.Append("questiong2: " & CStr(questiong2) & vbcrlf)
        s.Append("questiong3: " & CStr(questiong3) & vbcrlf)
        s.Append("questiong4: " & CStr(questiong4) & vbcrlf)
        s.Append("questiong5: " & CStr(questiong5) & vbcrlf)
        s.Append("questiong6: " & CStr(questiong6) & vbcrlf)
        s.Append("questiong7: " & CStr(questiong7) & vbcrlf)
        s.Append("questiong8: " & CStr(questiong8) & vbcrlf)
        s.Append("HID: " & CStr(HID) & vbcrlf)
        s.Append("rNew: " & CStr(rNew) & vbcrlf)
        s.Append("rchange: " & CStr(rchange) & vbcrlf)

        Return s.ToString

    End Function

    ''' <summary>
    ''' Puts every field back to its default (False, 0 or an empty string) and empties the
    ''' pending-change queue without touching the database. Zeroing m_OriginalHashCode drops the
    ''' saved-state baseline that Update compares against.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear

        'Data
        If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()
        m_OriginalHashCode = 0
        m_iPersonID = 0
        m_bQuestionA1 = False
        m_bQuestionA2 = False
        m_bQuestionA3 = False
        m_bQuestionA4 = False
        m_bQuestionA5 = False
        m_bQuestionA6 = False
        m_bQuestionA7 = False
        m_bQuestionA8 = False
        m_bQuestionA9 = False
        m_bQuestionA10 = False
        m_bQuestionB1 = False
        m_bquestionB2 = False
        m_bQuestionb3 = False
        m_bquestionb4 = False
        m_bquestionb5 = False
        m_bquestionb6 = False
        m_bquestionb7 = False
        m_bquestionb8 = False
        m_bquestionb9 = False
        m_bquestionb10 = False
        m_bquestionb11 = False
        m_bquestionc1 = False
        m_bquestionc2 = False
        m_bquestionc3 = False
        m_bquestionc4 = False
        m_bquestionc5 = False
        m_bquestionc6 = False
        m_bquestiond1 = False
        m_bquestiond2 = False
        m_bquestiond3 = False
        m_bquestiond4 = False
        m_bquestiond5 = False
        m_bquestiond6 = False
        m_bquestione1 = False
        m_bquestione2 = False
        m_bquestione3 = False
        m_bquestione4 = False
        m_bquestione6 = False
        m_bquestione7 = False
        m_bquestione8 = False
        m_bquestione9 = False
        m_bquestione10 = False
        m_bquestione11 = False
        m_bquestione12 = False
        m_bquestione13 = False
        m_bquestione14 = False
        m_bquestione15 = False
        m_bquestionf1 = False
        m_sf1specify = ""
        m_bquestionf2 = False
        m_sf2specify = ""
        m_bquestionf3 = False
        m_sf3specify = ""
        m_bquestionf4 = False
        m_sf4specify = ""
        m_bquestionf5 = False
        m_sf5specify = ""
        m_bquestionf6 = False
        m_sf6specify = ""
        m_bquestiong1 = False
        m_bquestiong2 = False
        m_bquestiong3 = False
        m_bquestiong4 = False
        m_bquestiong5 = False
        m_bquestiong6 = False
        m_bquestiong7 = False
        m_bquestiong8 = False
        m_iHID = 0
        m_brNew = False
        m_brchange = False
        ' After Clear the object counts as unsaved, just as it does after Delete.
        m_bIsNew = True

    End Sub

    ''' <summary>
    ''' Returns False and does nothing when HasChanges is false. Otherwise it builds one UPDATE from
    ''' the queued columns, runs it and returns True. Any failure leaves the queue and baseline as
    ''' they were and surfaces to the caller as an exception.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

        Dim rtn As Boolean = False

        If Me.HasChanges Then

            ' Optimistic concurrency check: a fresh copy loaded by HID must hash the same as the
            ' baseline taken when this object was last saved, or the write is refused.
            If CheckForDifferences Then

                Dim tmp As New cVolunteer(m_oDataClient, m_bIsReplica)
                tmp.Load(Me.HID)
                If tmp.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException
                End If

            End If

            Try

                ' On a replica, a record not flagged rNew gets rchange set before the enumerator
                ' is taken, so the change is part of the state being written.
                If m_bIsReplica AndAlso m_brNew = False Then
                    rchange = True
                End If

                Dim cmdString As String
                Dim e As System.Collections.IDictionaryEnumerator = m_UpdateHash.GetEnumerator

                cmdString = "UPDATE [Volunteer] SET "

                ' Each queued entry becomes one "column = value, " fragment. Non-string numbers go
                ' in literally, dates go through the data client's formatter, and everything else
                ' is quoted with CDataClientBase.Quote.
                While e.MoveNext

                    If Not TypeOf e.Value Is String AndAlso IsNumeric(e.Value) Then

                        cmdString = cmdString & e.Key & " = " & e.Value & ", "

                    ElseIf Not TypeOf e.Value Is String AndAlso IsDate(e.Value) Then

                        ' An unset date (Nothing or Date.MinValue) is written as SQL null rather
                        ' than as a formatted date.
                        If e.Value = Nothing OrElse e.Value = Date.MinValue Then

                            cmdString = cmdString & e.Key & " = null, "

                        Else

                            cmdString = cmdString & e.Key & " = " & m_oDataClient.FormatDate(e.Value) & ", "

                        End If

                    ElseIf (e.Key = "Notes" AndAlso e.Value = "") OrElse TryCast(e.Value, String) = String.Empty Then

                        ' An empty string, or an empty Notes value, is stored as null rather than
                        ' as ''.
                        cmdString = cmdString & e.Key & " = null, "

                    Else

                        cmdString = cmdString & e.Key & " = " & CDataClientBase.Quote(e.Value) & ", "

                    End If

                End While

                ' Strips the trailing ", " left by the last fragment. For example "UPDATE
                ' [Volunteer] SET f1specify = <quoted>, " becomes "... = <quoted>", and with
                ' m_iHID = 42 the WHERE clause makes it "... WHERE HID=42".
                cmdString = cmdString.Remove(cmdString.Length - 2, 2)
                cmdString = cmdString & " WHERE HID=" & m_iHID

                Call m_oDataClient.ExecuteNonQuery(cmdString)

                ' These steps run only after ExecuteNonQuery returns, so a failed write keeps the
                ' queued columns for a retry. The new baseline is the hash of ToString's text,
                ' which later concurrency checks compare against.
                m_UpdateHash.Clear()
                m_OriginalHashCode = Me.ToString.GetHashCode

                m_bIsNew = False

                rtn = True

            Catch ex As Exception

                ' Rethrows to the caller, so rtn is never returned as False for a failed write.
                Throw ex

            End Try

        End If

        Return rtn

    End Function

    ''' <summary>
    ''' Deletes the row whose HID matches m_iHID and marks the object as new. Field values stay in
    ''' memory, so the same data can be written again. A database error propagates to the caller as
    ''' an exception.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete

        Dim rtn As Boolean = False

        Try

            Dim cmdString As String

            ' HID is an integer field concatenated directly into the statement, so no quoting is
            ' applied.
            cmdString = "DELETE FROM [Volunteer] WHERE HID = " & m_iHID

            Call m_oDataClient.ExecuteNonQuery(cmdString)

            ' Only the new flag changes here; the field values and the pending-change queue are
            ' left as they were.
            m_bIsNew = True

            rtn = True

        Catch ex As Exception

            Throw ex

        End Try

        Return rtn

    End Function

End Class
